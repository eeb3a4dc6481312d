Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

''' <summary>
''' One test builds a two-step batch in FormBatch: a turnout model, then an attendance analysis. It
''' saves the batch to XML, closes it, reopens it and runs it. A single dialog callback answers
''' every form that appears during the run. File dialogs take their paths from a queue in the order
''' they appear: the workbook first, then the batch file for the save and again for the open. The
''' attendance step reads the table that the turnout step writes, so the two operations must stay in
''' this order.
''' </summary>
Public Class BatchTests
    <Fact>
    Public Sub BatchOfAModelAndItsAttendanceIsSavedReopenedAndRun()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        TurnoutTests.MakeSets(mm)
        AttendanceTests.SetTargets()
        ' The setup helpers may leave messages behind. Clearing them means the final assertion
        ' sees the batch run's own last message.
        TestHost.Messages.Clear()
        Dim batchFile = TestHost.NewFile(".xml")
        Dim workbook = TestHost.NewFile(".xlsx")
        Dim files As New Queue(Of String)({workbook, batchFile, batchFile})
        Dim handled As New HashSet(Of Form)
        Dim rowsReopened As Integer
        Dim form As New FormBatch(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.ComboBoxOperation.SelectedItem = "TURNOUT"
                                        form.ButtonAddOperation.PerformClick()
                                        form.ComboBoxOperation.SelectedItem = "ATTENDANCE"
                                        form.ButtonAddOperation.PerformClick()
                                        form.SaveAsToolStripMenuItem.PerformClick()
                                        form.CloseToolStripMenuItem.PerformClick()
                                        form.OpenToolStripMenuItem.PerformClick()
                                        ' The count is read after the close and reopen, so 2 shows
                                        ' that both operations survived the round trip through the
                                        ' XML file.
                                        rowsReopened = form.DataGridViewOperations.RowCount
                                        form.RunBatchToolStripMenuItem.PerformClick()
                                    End Sub,
                              Sub(f)
                                  If f.GetType().Name = "DialogForm" Then TestHost.FileDialogAnswer(files.Dequeue())(f)
                                  TurnoutTests.NearestStation(f)
                                  Dim model = TryCast(f, frmModelling)
                                  If model IsNot Nothing Then
                                      ' These settings are applied each time the modelling form
                                      ' appears during the run. The name Batch1 becomes the output
                                      ' table tblMO_Batch1, which is queried below. cmdOptions is
                                      ' clicked before the turnout model is run.
                                      model.cbARTables.SelectedItem = "March"
                                      model.cbRSTables.SelectedItem = "Pumps"
                                      model.cbStationTables.SelectedItem = "Both"
                                      model.txtRSName.Text = "Batch1"
                                      model.cmdOptions.PerformClick()
                                      model.cmdModelTurnout.PerformClick()
                                  End If
                                  Dim attendance = TryCast(f, frmAttendance)
                                  If attendance IsNot Nothing Then
                                      attendance.rbIncidentType.Checked = True
                                      ' The attendance step analyses the Batch1 table written by
                                      ' the model step, not "Historic Data".
                                      attendance.cbTable.SelectedItem = "Batch1"
                                      attendance.cmdCalculate.PerformClick()
                                  End If
                              End Sub)
        Assert.Equal(2, rowsReopened)
        Assert.Equal("Batch complete", TestHost.Messages.Last())
        ' The model ran as it does alone, and the attendance of its table went to the workbook.
        Assert.Equal({"201001|1", "201001|2", "201002|2", "201002|1", "201003|1"},
                     TestHost.Query("SELECT IncidentNo, VehicleId FROM tblMO_Batch1 ORDER BY IncidentNo, InAttendance").Select(Function(r) r(0) & "|" & r(1)))
        Dim results = New ClosedXML.Excel.XLWorkbook(TestHost.LocalPath(workbook)).Worksheet("Results")
        ' These first six columns match the first row of the standalone incident-category results:
        ' 2 first fire appliances, both within 8 minutes.
        Assert.Equal("Brigade|Fire|1|8|2|2", String.Join("|", Enumerable.Range(1, 6).Select(Function(c) results.Cell(2, c).GetFormattedString())))
    End Sub
End Class

''' <summary>
''' Opening well-formed XML with an unexpected root element leaves the operations grid empty and
''' gives exactly one message, which contains "error in XML document". The count starts at -1, so
''' the assertion of 0 shows that the grid was actually read.
''' </summary>
Public Class BatchFileTests
    <Fact>
    Public Sub AFileThatIsNoBatchIsReported()
        Dim mm = TestHost.Start()
        Dim notBatch = TestHost.NewFile(".xml")
        IO.File.WriteAllText(TestHost.LocalPath(notBatch), "<Something/>")
        Dim rows As Integer = -1
        Dim form As New FormBatch(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.OpenToolStripMenuItem.PerformClick()
                                        rows = form.DataGridViewOperations.RowCount
                                    End Sub, TestHost.FileDialogAnswer(notBatch))
        Assert.Equal(0, rows)
        Assert.Contains("error in XML document", TestHost.Messages.Single())
    End Sub
End Class
