Imports System.IO
Imports Talbenor.WorkloadModeller

Public Class ExportTests
    Private Shared Function Export(mm As Talbenor.SIS.GisLink.Library.MapModeller, extension As String,
                                   Optional attendance As Boolean = False, Optional allCallouts As Boolean = False) As String
        Dim output = TestHost.NewFile(extension)
        Dim form As New FormExport(mm)
        ' FileDialogAnswer(output) is given as the dialog handler, so the save dialog that
        ' ButtonExport opens is answered with the path made above. The returned path is the one
        ' TestHost.LocalPath gives for that file.
        TestHost.ShowAndDrive(form, Sub()
                                        ' Both export radio buttons are set from the one flag, so
                                        ' the choice does not depend on the form's defaults.
                                        form.RadioButtonExportCallouts.Checked = Not attendance
                                        form.RadioButtonExportAttendanceAnalysis.Checked = attendance
                                        ' The target choice is set even for callout exports.
                                        ' TheTargetChoiceIsKeptForTheNextExport below shows that
                                        ' it carries over to later forms.
                                        form.RadioButtonIncidentCategories.Checked = True
                                        If allCallouts Then form.RadioButtonAllCallouts.Checked = True
                                        form.cbTable.SelectedItem = "Historic Data"
                                        form.ButtonExport.PerformClick()
                                    End Sub, TestHost.FileDialogAnswer(output))
        Return TestHost.LocalPath(output)
    End Function

    <Fact>
    Public Sub CalloutsExportToCsvAndWorkbookOneRowEach()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' Six lines are the header and five callouts, one fewer than the six imported. This
        ' matches the five-row callout view of the filtered data in MoreSetUpTests.
        Dim lines = File.ReadAllLines(Export(mm, ".csv"))
        Assert.Equal(6, lines.Length)
        Assert.StartsWith("IncidentNo,VehicleId,Assigned,Mobilised,InAttendance,Released,AssignedDate", lines(0))
        ' The rescue callout is picked by its content, not its position, so the test holds
        ' whatever order the rows are written in. As the expected line shows, text fields are
        ' quoted and numbers and dates are not.
        Dim rescue = lines.Single(Function(l) l.Contains("S2R1"))
        Assert.StartsWith("201002,""S2R1"",03/03/2020 14:30:00,03/03/2020 14:32:00,03/03/2020 14:45:00,03/03/2020 14:59:00,03/03/2020", rescue)
        Assert.EndsWith(",""Rescue"",""S2"",5000,5000", rescue)
        ' The workbook gets the same six rows. Cell (2, 2) is the VehicleId column of the first
        ' data row, after the header row.
        Dim sheet = New ClosedXML.Excel.XLWorkbook(Export(mm, ".xlsx")).Worksheet(1)
        Assert.Equal(6, sheet.RangeUsed().RowCount())
        Assert.Equal("S1P1", sheet.Cell(2, 2).GetString())
        Assert.Equal("Export complete", TestHost.Messages.Last())
        ' A double quote in a value is doubled, so the columns stay in line.
        Globals.ExecuteSql("UPDATE tblVehicleClasses SET VehicleClass = 'Rescue ""R""' WHERE VehicleClass = 'Rescue'")
        Assert.EndsWith(",""Rescue """"R"""""",""S2"",5000,5000", File.ReadAllLines(Export(mm, ".csv")).Single(Function(l) l.Contains("S2R1")))
    End Sub

    <Fact>
    Public Sub AnAllCalloutExportStoppedByItsTargetsPutsTheFiltersBack()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        AttendanceTests.SetTargets()
        ' Category 1, named Fire in the message below, gets a Relative target for its first
        ' vehicle, and the export refuses that.
        Globals.ExecuteSql("UPDATE tblIncidentResponseTimes SET TargetType = 'Relative' WHERE IncidentCategoryPk = 1 AND VehicleArrivalPosition = 1")
        ' The vehicle filter is switched on beforehand, so the check afterwards shows it is back
        ' at Yes once the refused export has stopped.
        TestHost.Document.SetProfile("WorkloadModeller::Filters::ApplyFilterVehicle$", "Yes")
        Export(mm, ".csv", True, True)
        Assert.Equal("Target for vehicle 1 in Fire cannot be Relative", TestHost.Messages.Last())
        Assert.Equal("Yes", TestHost.Document.GetProfile("WorkloadModeller::Filters::ApplyFilterVehicle$", ""))
    End Sub

    <Fact>
    Public Sub AResponseOnItsTargetPassesAndOneWithoutATargetIsNotBenchmarked()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        AttendanceTests.SetTargets()
        ' The road incident's first appliance arrived in exactly 8 minutes: its target is now 8.
        Globals.ExecuteSql("UPDATE tblIncidentResponseTimes SET ResponseTime = 8 WHERE IncidentCategoryPk = 2 AND VehicleArrivalPosition = 1")
        ' Fields are split on commas and stripped of quotes. This works because no value in this
        ' data contains a comma.
        Dim lines = File.ReadAllLines(Export(mm, ".csv", True)).Select(Function(l) l.Split(","c).Select(Function(f) f.Trim(""""c)).ToArray()).ToList()
        ' Columns are found by header name, so the assertions still hold if the export's column
        ' order changes.
        Dim column = Function(name As String) Array.IndexOf(lines(0), name)
        ' Each callout becomes "incident vehicle benchmark" and the list is sorted. For example,
        ' the rescue is "201002 S2R1 NA" because it is the second appliance at a road incident.
        Dim benchmarks = lines.Skip(1).Select(Function(f) f(column("IncidentNo")) & " " & f(column("VehicleId")) & " " & f(column("Benchmark"))).OrderBy(Function(l) l)
        ' Road incidents have no target for a second appliance.
        Assert.Equal({"201001 S1P1 PASS", "201001 S2P1 FAIL", "201002 S2P1 PASS", "201002 S2R1 NA", "201003 S1P1 PASS"}, benchmarks)
        Dim results = AttendanceTests.Analyse(mm)
        ' The attendance analysis agrees: its Road row carries the 8-minute target and 100.0,
        ' because an arrival exactly on the target counts as a pass.
        Assert.Equal("Brigade|Road|1|8|1|1|100.0", String.Join("|", results.Rows(2).Take(7)))
    End Sub

    <Fact>
    Public Sub TheTargetChoiceIsKeptForTheNextExport()
        Dim mm = TestHost.Start()
        Dim form As New FormExport(mm)
        ' No export is run. The second FormExport still shows the choice, so it is kept without
        ' any export being made.
        TestHost.ShowAndDrive(form, Sub() form.RadioButtonIncidentCategories.Checked = True)
        Dim again As New FormExport(mm)
        Dim kept As Boolean
        TestHost.ShowAndDrive(again, Sub() kept = again.RadioButtonIncidentCategories.Checked)
        Assert.True(kept)
    End Sub
End Class
