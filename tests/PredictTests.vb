Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class PredictTests
    <Fact>
    Public Sub PredictionWritesAppliancesPerStationAndHour()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' MakeSets supplies the named sets picked below: March, Pumps and Both.
        TurnoutTests.MakeSets(mm)
        TestHost.Messages.Clear()
        Dim output = TestHost.NewFile(".xlsx")
        Dim form As New frmPredictStations(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.cbARTables.SelectedItem = "March"
                                        form.cbRSTables.SelectedItem = "Pumps"
                                        form.cbStationTables.SelectedItem = "Both"
                                        form.chkCreateViews.Checked = True
                                        ' Focus is moved into the prefix box and out again around
                                        ' the typing, which raises its Enter and Leave events as a
                                        ' user's typing would.
                                        form.txtViewPrefix.Focus()
                                        form.txtViewPrefix.Text = "Pred"
                                        form.cbARTables.Focus()
                                        form.cmdOptions.PerformClick()
                                        form.cmdModelLocations.PerformClick()
                                    End Sub, Sub(f)
                                                 ' Each dialog goes to both handlers in turn, first
                                                 ' NearestStation and then the save-file answer.
                                                 TurnoutTests.NearestStation(f)
                                                 TestHost.FileDialogAnswer(output)(f)
                                             End Sub)
        Assert.StartsWith("Model complete.", TestHost.Messages.Last())
        Dim book = New ClosedXML.Excel.XLWorkbook(TestHost.LocalPath(output))
        ' The fourth sheet is Tuesday - Pump, the first day and class with a sheet checked by
        ' name.
        Assert.Equal("Tuesday - Pump", book.Worksheet(4).Name)
        ' Incident 1001 at 08:00 on Tuesday asks for two pumps: one from each station.
        Dim tuesday = book.Worksheet("Tuesday - Pump")
        Assert.Equal("Hour|S1|S2|Total|Requests|Unresourced", String.Join("|", Enumerable.Range(1, 6).Select(Function(c) tuesday.Cell(1, c).GetString())))
        ' Row 1 is the header and row 2 is hour 0, so hour 8 is row 10. It shows one pump from
        ' each station, two in total against two requests, none unresourced.
        Assert.Equal("8|1|1|2|2|0", String.Join("|", Enumerable.Range(1, 6).Select(Function(c) tuesday.Cell(10, c).GetFormattedString())))
        ' Views are named from the prefix, the day and a two-digit hour: Pred, Tuesday and 08.
        Assert.Equal(1, TestHost.Query("SELECT name FROM sqlite_master WHERE type = 'view' AND name = 'Pred_Tuesday08'").Count)
    End Sub
End Class
