Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class MoreSetUpTests
    <Fact>
    Public Sub NewStationIsPlacedOnTheMapAndStored()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' The user clicks the map at (3000, 3500).
        TestHost.Document.PositionAnswers.Enqueue({3000.0, 3500.0})
        Dim manager As New frmManageModellingSet(mm, ModellingSet.Stations)
        ' cmdExtra3 opens FormNewStation. The handler ignores any other form, then fills in the
        ' station and saves it.
        TestHost.ShowAndDrive(manager, Sub() manager.cmdExtra3.PerformClick(),
                              Sub(f)
                                  Dim station = TryCast(f, FormNewStation)
                                  If station Is Nothing Then Return
                                  station.TextBoxId.Text = "S3"
                                  station.TextBoxName.Text = "East"
                                  station.TextBoxMaxAppliances.Text = "2"
                                  station.cmdSave.PerformClick()
                              End Sub)
        Dim stored = TestHost.Query("SELECT BaseName, Easting, Northing, MaxAppliances FROM tblBases WHERE BaseId = 'S3'").Single()
        ' Every stored field is compared as text: the name, the easting and northing from the
        ' click, and the MaxAppliances typed in.
        Assert.Equal("East|3000|3500|2", String.Join("|", stored))
    End Sub

    ''' <summary>Makes a named period of one element through FormNamedPeriod.</summary>
    Public Shared Sub MakePeriod(name As String, start As String, finish As String, days As String())
        Dim form As New FormNamedPeriod()
        TestHost.ShowAndDrive(form, Sub()
                                        form.TextBoxName.Text = name
                                        ' Rows.Add returns the index of the new row, and that
                                        ' index is used to fetch the row.
                                        Dim row = form.DataGridViewElements.Rows(form.DataGridViewElements.Rows.Add())
                                        row.Cells("startTime").Value = start
                                        row.Cells("endTime").Value = finish
                                        For Each d In {"chkMonday", "chkTuesday", "chkWednesday", "chkThursday", "chkFriday", "chkSaturday", "chkSunday"}
                                            ' Each day column is ticked when its checkbox name is
                                            ' in days and cleared otherwise.
                                            row.Cells(d).Value = days.Contains(d)
                                        Next
                                        form.ButtonCreate.PerformClick()
                                    End Sub)
    End Sub

    <Fact>
    Public Sub NamedPeriodIsStoredWithItsDaysAndTimes()
        Dim mm = TestHost.Start()
        MakePeriod("WeekdayDay", "08:00:00", "18:00:00", {"chkMonday", "chkTuesday", "chkWednesday", "chkThursday", "chkFriday"})
        Dim element = TestHost.Query("SELECT Days, StartTime, EndTime FROM tblNamedPeriods p JOIN tblNamedPeriodElements e ON p.entPK = e.entPK WHERE entName = 'WeekdayDay'").Single()
        ' The five weekday ticks are stored as the one string MTWhF. The times are stored as
        ' fractions of a day, so 08:00 is 8/24, about 0.3333.
        Assert.Equal("MTWhF", element(0))
        Assert.Equal(8 / 24, CDbl(element(1)), 6)
        Assert.Equal(18 / 24, CDbl(element(2)), 6)
    End Sub

    <Fact>
    Public Sub ViewNamesMakeTablesAndOverlaysOfTheFilteredData()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        TestHost.Messages.Clear()
        Dim form As New frmViewName(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.chkIncidents.Checked = True
                                        form.txtViewName.Text = "Fires"
                                        form.chkCallouts.Checked = True
                                        form.txtCalloutsViewName.Text = "FireCallouts"
                                        form.chkAddOverlay.Checked = True
                                        form.cmdSave.PerformClick()
                                    End Sub)
        ' Incident 1005 is left out by the owning-station join of the filtered views.
        Assert.Equal(3, TestHost.Query("SELECT * FROM Fires").Count)
        Assert.Equal(5, TestHost.Query("SELECT * FROM FireCallouts").Count)
        ' Each view also gets an overlay of the same name, holding one item per row of the view.
        Assert.Equal(3, TestHost.Document.Overlays.Single(Function(o) o.Name = "Fires").Dataset.Items.Count)
        Assert.Equal(5, TestHost.Document.Overlays.Single(Function(o) o.Name = "FireCallouts").Dataset.Items.Count)
    End Sub

    <Fact>
    Public Sub SetUpOpensTheChosenSetManager()
        Dim mm = TestHost.Start()
        Dim opened As New List(Of String)
        Dim form As New FormSelectModellingSet(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.RadioButtonShifts.Checked = True
                                        form.ButtonSelect.PerformClick()
                                    End Sub, Sub(f)
                                                 ' Each form that opens is recorded by its title and
                                                 ' closed at once. Exactly one opening, Manage
                                                 ' Shifts, is expected from the Shifts choice.
                                                 opened.Add(f.Text)
                                                 f.Close()
                                             End Sub)
        Assert.Equal({"Manage Shifts"}, opened)
    End Sub
End Class
