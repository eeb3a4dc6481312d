Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

''' <summary>
''' These tests drive the attendance analysis form against the imported test data. They check
''' results in two places: the list view rows that ResultsReader captures, and the sheets of the
''' workbook it exports. Each test runs Start, then ImportTestData, then any target or category
''' setup, and only then Analyse, because the form reads those tables when Calculate is clicked. The
''' comparison tests feed two workbooks made by Analyse into FormCompareWorkbooks. Queued
''' file-dialog answers supply the paths.
''' </summary>
Public Class AttendanceTests
    ''' <summary>Incident categories with targets: fires 8 minutes for the first appliance and 10 for the second, road 10.</summary>
    Public Shared Sub SetTargets()
        Globals.ExecuteSql("INSERT INTO tblIncidentCategories (IncidentCategoryPk, IncidentCategoryType, SortOrder) VALUES (1, 'Fire', 1)")
        Globals.ExecuteSql("INSERT INTO tblIncidentCategories (IncidentCategoryPk, IncidentCategoryType, SortOrder) VALUES (2, 'Road', 2)")
        Globals.ExecuteSql("UPDATE tblIncidentTypeOriginal SET IncidentCategory = 1 WHERE IncidentType = 'FIRE'")
        Globals.ExecuteSql("UPDATE tblIncidentTypeOriginal SET IncidentCategory = 2 WHERE IncidentType = 'RTC'")
        Globals.ExecuteSql("INSERT INTO tblIncidentResponseTimes VALUES (1, 1, 8, 'Absolute')")
        Globals.ExecuteSql("INSERT INTO tblIncidentResponseTimes VALUES (1, 2, 10, 'Absolute')")
        Globals.ExecuteSql("INSERT INTO tblIncidentResponseTimes VALUES (2, 1, 10, 'Absolute')")
    End Sub

    ''' <summary>
    ''' With every flag left False, this runs the incident-type analysis on "Historic Data". The
    ''' dialog callback fills Rows and Workbook while the form is shown, so both are ready once
    ''' ShowAndDrive returns.
    ''' </summary>
    Public Shared Function Analyse(mm As Talbenor.SIS.GisLink.Library.MapModeller, Optional stations As Boolean = False,
                                   Optional coalesced As Boolean = False, Optional lifeRisk As Boolean = False,
                                   Optional standard As Boolean = False) As ResultsReader
        Dim results As New ResultsReader
        Dim form As New frmAttendance(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        ' Incident type is the fallback mode. When at most one of
                                        ' lifeRisk and standard is set, exactly one of the three
                                        ' mode buttons ends up checked.
                                        form.rbIncidentType.Checked = Not (lifeRisk OrElse standard)
                                        form.rbLifeRisk.Checked = lifeRisk
                                        form.rbStandard.Checked = standard
                                        form.CheckBoxStation.Checked = stations
                                        form.RadioButtonIncidentTargets.Checked = coalesced
                                        form.cbTable.SelectedItem = "Historic Data"
                                        form.cmdCalculate.PerformClick()
                                    End Sub, AddressOf results.OnDialog)
        Return results
    End Function

    Private Shared Function Row(sheet As ClosedXML.Excel.IXLWorksheet, r As Integer, columns As Integer) As String
        ' Joins the formatted text of columns 1 to columns in row r with "|", so a whole row is
        ' checked in one assertion. Empty cells give empty segments, as in "Brigade|Total|||5".
        Return String.Join("|", Enumerable.Range(1, columns).Select(Function(c) sheet.Cell(r, c).GetFormattedString()))
    End Function

    <Fact>
    Public Sub IncidentCategoryTargetsGiveCountsInTargetAndMeans()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        SetTargets()
        Dim results = Analyse(mm, True)
        ' Fire: first appliances in 6 and 6 minutes (target 8), the second in 12 (target 10); road: 8 (target 10).
        Dim sheet = results.Sheet("Results")
        ' The columns are area, category, arrival position, target, attendances, attendances in
        ' target and percent. Two first fire appliances, both within 8 minutes, give 2 of 2, which
        ' is 100.
        Assert.Equal("Brigade|Fire|1|8|2|2|100", Row(sheet, 2, 7))
        Assert.Equal("Brigade|Fire|2|10|1|0|0", Row(sheet, 3, 7))
        Assert.Equal("Brigade|Road|1|10|1|1|100", Row(sheet, 4, 7))
        ' Column 8 holds the mean as a time value. A day has 1440 minutes, so 6 minutes is 6/1440
        ' days, compared here to 6 decimal places.
        Assert.Equal(6 / 1440, sheet.Cell(2, 8).Value.GetTimeSpan().TotalDays, 6)
        Assert.Equal(12 / 1440, sheet.Cell(3, 8).Value.GetTimeSpan().TotalDays, 6)
        ' By station: S2's pump was second at incident 1001 and first at 1002.
        Dim stationRows = results.Rows.Where(Function(r) r(0) = "S2").Select(Function(r) String.Join("|", r.Take(6)))
        Assert.Contains("S2|Fire|2|10|1|0", stationRows)
        Assert.Contains("S2|Road|1|10|1|1", stationRows)
        ' Cell A1 of the Title sheet names the analysis mode. The other tests use it the same way.
        Assert.Equal("Analysis of attendance by Incident Category targets", results.Sheet("Title").Cell(1, 1).GetString())
    End Sub

    <Fact>
    Public Sub StandardAnalysisCountsAttendancesAndLagsByWholeMinutes()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' Pumps only, so the analysis doesn't ask whether to go on with more than one vehicle class.
        Globals.ExecuteSql("DELETE FROM tblIncidentApplianceAssociation WHERE VehicleId = 'S2R1'")
        Dim results = Analyse(mm, standard:=True)
        ' First appliances in 6, 8 and 6 minutes, a second one in 12 after a lag of 6 (incident
        ' 1005's owning station is not in tblBases, so the filtered view leaves it out).
        Assert.Equal(13, results.Rows.Count)
        ' Row m is the bucket "m-<m+1", so rows 0 to 12 give 13 rows. The columns are first
        ' appliances, second appliances and lags. The expected strings show each column filled
        ' with 0 up to its own last non-empty minute and left blank after it: 8 for the first, 12
        ' for the second and 6 for the lag.
        Assert.Equal({"5-<6|0|0|0", "6-<7|2|0|1", "7-<8|0|0|", "8-<9|1|0|", "12-<13||1|"},
                     {5, 6, 7, 8, 12}.Select(Function(m) String.Join("|", results.Rows(m))))
    End Sub

    <Fact>
    Public Sub CoalescedTargetsCountTheIncidentsMeetingAllTheirTargets()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        SetTargets()
        Dim results = Analyse(mm, coalesced:=True)
        ' Fire 1001 misses its second-appliance target (12 > 10), fire 1003 needs one pump and meets it.
        Assert.Equal({"Brigade|Fire|2|1|50.0", "Brigade|Road|1|1|100.0", "Brigade|no target|0"},
                     results.Rows.Select(Function(r) String.Join("|", r)))
        Assert.Equal("Analysis of attendance by coalesced Incident Category targets", results.Sheet("Title").Cell(1, 1).GetString())
    End Sub

    <Fact>
    Public Sub LifeRiskTargetsAreAbsoluteOrRelativeToTheFirstAppliance()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        Globals.ExecuteSql("INSERT INTO tblLifeRiskCategories (Category, SortOrder) VALUES ('High', 1)")
        ' Only incidents 201001 and 201003 get the High category. The other incidents fall into
        ' the "Not a life risk" row.
        Globals.ExecuteSql("UPDATE tblIncidents SET LifeRiskCategory = 'High' WHERE IncidentNo IN (201001, 201003)")
        Globals.ExecuteSql("INSERT INTO tblLifeRiskResponseTimes VALUES ('High', 1, 7, 'Absolute')")
        Globals.ExecuteSql("INSERT INTO tblLifeRiskResponseTimes VALUES ('High', 2, 2, 'Relative')")
        Globals.SetBackwardCompatibilityFlags()
        Dim results = Analyse(mm, lifeRisk:=True)
        ' First pumps in 6 minutes meet 7; at 1001 the second came 6 minutes after the first, not within 2.
        Assert.Equal({"Brigade|High|1|7|2|2|100.0|06:00", "Brigade|High|2|R2|1|0|0.0|06:00", "Brigade|Not a life risk|||2"},
                     results.Rows.Select(Function(r) String.Join("|", r.Take(8))))
    End Sub

    <Fact>
    Public Sub AWorkbookThatIsNotAnAnalysisCannotBeCompared()
        Dim mm = TestHost.Start(False)
        Dim path = TestHost.NewFile(".xlsx")
        Dim book As New ClosedXML.Excel.XLWorkbook()
        ' The workbook opens normally, but its only sheet holds plain text. The compare form
        ' therefore reports, in its base-case label, that the file is not an analysis.
        book.Worksheets.Add("Data").Cell(1, 1).Value = "Not an analysis"
        book.SaveAs(TestHost.LocalPath(path))
        Dim form As New FormCompareWorkbooks(mm)
        Dim caption As String = Nothing
        TestHost.ShowAndDrive(form, Sub()
                                        form.ButtonBrowseBaseCase.PerformClick()
                                        caption = form.LabelBaseCase.Text
                                    End Sub, TestHost.FileDialogAnswer(path))
        Assert.Equal("( Workbook compare not supported )", caption)
    End Sub

    <Fact>
    Public Sub ComparisonOfTwoAnalysesWritesTheDifferences()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        SetTargets()
        Dim baseCase = Analyse(mm).Workbook
        ' The base case has already been written to its own workbook. Raising the second fire
        ' appliance's target to 15 makes the scenario differ only in that row.
        Globals.ExecuteSql("UPDATE tblIncidentResponseTimes SET ResponseTime = 15 WHERE IncidentCategoryPk = 1 AND VehicleArrivalPosition = 2")
        Dim scenario = Analyse(mm).Workbook
        Dim output = TestHost.NewFile(".xlsx")
        ' The answers are taken in the order the dialogs appear: base case, scenario, then the
        ' output file at compare. A fourth file dialog would call Dequeue on an empty queue, which
        ' throws and fails the test.
        Dim answers As New Queue(Of String)({baseCase, scenario, output})
        Dim form As New FormCompareWorkbooks(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.ButtonBrowseBaseCase.PerformClick()
                                        form.ButtonBrowseScenario.PerformClick()
                                        form.ButtonAddScenario.PerformClick()
                                        form.ButtonCompare.PerformClick()
                                    End Sub, Sub(f) If f.GetType().Name = "DialogForm" Then TestHost.FileDialogAnswer(answers.Dequeue())(f))
        ' The first message is skipped. Exactly one message must follow it, and it must be the
        ' completion notice.
        Assert.Equal("Comparison completed", String.Join("|", TestHost.Messages.Skip(1)))
        Dim brigade = New ClosedXML.Excel.XLWorkbook(TestHost.LocalPath(output)).Worksheet("Brigade")
        ' The second fire appliance now meets its 15 minute target; the totals are Excel's sums.
        Assert.Equal("Brigade|Fire|2|10|1|0|0.00%|12:00|15|1|0|1|1|100.00%", Row(brigade, 5, 14))
        ' Over all targets, the base case meets 3 of 4, which is 75.00%, and the scenario meets 4
        ' of 4.
        Assert.Equal("Brigade|All targets|||4|3|75.00%|08:00||4|0|4|1|100.00%", Row(brigade, 7, 14))
        Assert.Equal("Brigade|Total|||5|||||5|0|||", Row(brigade, 9, 14))
    End Sub
End Class
