Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class UtilisationTests
    ''' <summary>
    ''' Builds a fresh host with the base test data, plus the extra data set named by data when it
    ''' is not empty. It then runs the form with the caller's options, the Historic Data table and
    ''' Calculate, saves to a new .xlsx path and returns that file opened with ClosedXML. The path
    ''' is also handed back through output.
    ''' </summary>
    Private Shared Function Analyse(choose As Action(Of frmUnitUtilisation), Optional ByRef output As String = Nothing,
                                    Optional data As String = "") As ClosedXML.Excel.XLWorkbook
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        If data <> "" Then ImportTests.ImportTestData(mm, data)
        ' Clears the messages left by the imports, so that only those raised by the analysis
        ' remain.
        TestHost.Messages.Clear()
        output = TestHost.NewFile(".xlsx")
        Dim answer = output
        Dim form As New frmUnitUtilisation(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        ' The caller's options are set first, so they are in place
                                        ' before the table is chosen and Calculate is clicked.
                                        choose(form)
                                        form.cbTable.SelectedItem = "Historic Data"
                                        form.cmdCalculate.PerformClick()
                                    End Sub, TestHost.FileDialogAnswer(answer))
        Return New ClosedXML.Excel.XLWorkbook(TestHost.LocalPath(output))
    End Function

    <Fact>
    Public Sub WeekdayGraphsAverageTheBusyAppliancesHourByHour()
        Dim book = Analyse(Sub(f) f.RadioButtonWeekdayGraphs.Checked = True)
        ' Tuesday 3 March: two appliances busy in the 08:00 hour (incident 1001) and two at 14:00 (1002).
        Dim tuesday = book.Worksheet("Tuesday")
        ' Each hour sits on row hour + 2, below a header row, so 08:00 is row 10 and 14:00 is row
        ' 16.
        Assert.Equal(2.0, tuesday.Cell(10, 2).GetDouble())
        ' The 09:00 row is zero, so the 08:00 appliances are not carried into the next hour.
        Assert.Equal(0.0, tuesday.Cell(11, 2).GetDouble())
        Assert.Equal(2.0, tuesday.Cell(16, 2).GetDouble())
        ' Wednesday 4 March 02:15 to the incident's stop at 03:00.
        Assert.Equal(1.0, book.Worksheet("Wednesday").Cell(4, 2).GetDouble())
        ' The composite sheet averages the seven days with formulas.
        Assert.StartsWith("AVERAGE(", book.Worksheet("Composite").Cell(10, 2).FormulaA1.ToUpper())
        ' Only Tuesday has appliances busy at 08:00, so the average over the seven day sheets is 2
        ' / 7, about 0.285714, checked to six decimal places.
        Assert.Equal(2 / 7, book.Worksheet("Composite").Cell(10, 2).GetDouble(), 6)
    End Sub

    <Fact>
    Public Sub StationChartsCountBusyAppliancesPerStationAndOpenForCompare()
        Dim output As String = Nothing
        Dim book = Analyse(Sub(f) f.RadioButtonStationCharts.Checked = True, output)
        Dim tuesday = book.Worksheet("Tuesday")
        ' After the Hour column, each station gets a column: S1 in column 2 and S2 in column 3.
        Assert.Equal({"Hour", "S1", "S2"}, Enumerable.Range(1, 3).Select(Function(c) tuesday.Cell(1, c).GetString()))
        Assert.Equal(1.0, tuesday.Cell(10, 2).GetDouble())
        Assert.Equal(1.0, tuesday.Cell(10, 3).GetDouble())
        Assert.Equal(2.0, tuesday.Cell(16, 3).GetDouble())
        Dim workbook As New wmWorkbook
        ' openWorkbook returns the type it detects and also stores it in workbookType.
        Assert.Equal(wmWorkbookType.UtilisationByStation, workbook.openWorkbook(output))
        Assert.Equal(wmWorkbookType.UtilisationByStation, workbook.workbookType)
    End Sub

    <Fact>
    Public Sub BusyTimeRunsOverMidnightAndOverlapsAdd()
        ' With the other callouts, two pumps of S1 at one more fire on Tuesday: 23:30 to 00:40, and
        ' 23:45 to 00:10. The days counted run from the first incident's day up to, not including, the
        ' last one's: Tuesday and Wednesday.
        Dim book = Analyse(Sub(f) f.RadioButtonStationCharts.Checked = True, data:="late-")
        ' Row 25 is the 23:00 hour. Wednesday's row 2 is 00:00, when both pumps are still busy,
        ' and row 3 is 01:00, when neither is.
        Assert.Equal(2.0, book.Worksheet("Tuesday").Cell(25, 2).GetDouble())
        Assert.Equal(2.0, book.Worksheet("Wednesday").Cell(2, 2).GetDouble())
        Assert.Equal(0.0, book.Worksheet("Wednesday").Cell(3, 2).GetDouble())
        ' Column 3 is S2 and row 13 is the 11:00 hour.
        Assert.Equal(0.0, book.Worksheet("Thursday").Cell(13, 3).GetDouble())
    End Sub

    <Fact>
    Public Sub DayChartListsTheCalloutsOfTheDay()
        Dim book = Analyse(Sub(f)
                               f.RadioButtonDayChart.Checked = True
                               f.DateTimePickerDayChart.Value = New Date(2020, 3, 3)
                           End Sub)
        Dim data = book.Worksheet("Data")
        ' Rows 2 to 5 hold the day's four callouts, with the appliance in column 2.
        Assert.Equal({"S1P1", "S2P1", "S2P1", "S2R1"}, Enumerable.Range(2, 4).Select(Function(r) data.Cell(r, 2).GetString()))
        ' Times are held as fractions of a day: column 4's 08:00 is 8 / 24, and column 5's 50
        ' minutes is 50 / 1440.
        Assert.Equal(8 / 24, data.Cell(2, 4).Value.GetTimeSpan().TotalDays, 6)
        Assert.Equal(50 / 1440, data.Cell(2, 5).Value.GetTimeSpan().TotalDays, 6)
    End Sub
End Class
