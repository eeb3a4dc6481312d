Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class SetUpTests
    ''' <summary>Selects the set of that name in the manager's list, as a click on it would.</summary>
    Private Shared Sub SelectSet(manager As frmManageModellingSet, name As String)
        For Each item As ListViewItem In manager.lv.Items
            item.Selected = item.Text = name
        Next
    End Sub

    ''' <summary>Answers a FormCopySet dialog with the new name and a comment.</summary>
    Private Shared Function CopyAs(name As String) As Action(Of Form)
        Return Sub(f)
                   Dim copy = TryCast(f, FormCopySet)
                   If copy Is Nothing Then Return
                   copy.TextBoxName.Text = name
                   copy.TextBoxComment.Text = "Bob's set"
                   copy.ButtonOK.PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Lists the database's tables whose names start with prefix, sorted by name, from SQLite's
    ''' sqlite_master catalogue.
    ''' </summary>
    Private Shared Function Tables(prefix As String) As String()
        Return TestHost.Query($"SELECT name FROM sqlite_master WHERE type = 'table' AND name LIKE '{prefix}%' ORDER BY name").Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub StationSetIsMadeCopiedAndDeleted()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        Dim manager As New frmManageModellingSet(mm, ModellingSet.Stations)
        ' Create opens a frmBasesSets, which the dialog handler fills as "Both" with all stations.
        ' Extra copies the selected set through a FormCopySet, and Delete then removes the
        ' original.
        TestHost.ShowAndDrive(manager, Sub()
                                           manager.cmdCreateTable.PerformClick()
                                           SelectSet(manager, "Both")
                                           manager.cmdExtra.PerformClick()
                                           ' Selecting Both again before Delete makes the
                                           ' original, not the copy, the set that is deleted,
                                           ' whatever the copy left selected.
                                           SelectSet(manager, "Both")
                                           manager.cmdDeleteTable.PerformClick()
                                       End Sub,
                              Sub(f)
                                  ' Each dialog goes through both parts of this handler. The
                                  ' frmBasesSets part builds the set and closes its form, and
                                  ' CopyAs does nothing unless the form is a FormCopySet.
                                  Dim sets = TryCast(f, frmBasesSets)
                                  If sets IsNot Nothing Then
                                      sets.txtTableName.Text = "Both"
                                      sets.cmdSelectAll.PerformClick()
                                      sets.cmdCreateBasesSet.PerformClick()
                                      sets.Close()
                                  End If
                                  CopyAs("Copied")(f)
                              End Sub)
        Assert.Contains("Station Set created", TestHost.Messages)
        ' The original table is gone and only the copy remains. It holds both stations and is
        ' listed alone in tblStationSetTables.
        Assert.Equal({"tblSST_Copied"}, Tables("tblSST_"))
        Assert.Equal({"S1", "S2"}, TestHost.Query("SELECT BaseId FROM tblSST_Copied ORDER BY BaseId").Select(Function(r) CStr(r(0))))
        Assert.Equal({"tblSST_Copied"}, TestHost.Query("SELECT TableName FROM tblStationSetTables").Select(Function(r) CStr(r(0))))
    End Sub
    <Fact>
    Public Sub ResourceSetAndShiftAreCopiedAndTheOriginalsDeleted()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' MakeSets supplies the "Pumps" resource set and the "Always" shift that each pass copies
        ' and then deletes.
        TurnoutTests.MakeSets(mm)
        For Each kind In {ModellingSet.Appliances, ModellingSet.Shifts}
            Dim original = If(kind = ModellingSet.Appliances, "Pumps", "Always")
            ' The manager and original are declared inside the loop, so each pass's handlers see
            ' that pass's values.
            Dim manager As New frmManageModellingSet(mm, kind)
            TestHost.ShowAndDrive(manager, Sub()
                                               SelectSet(manager, original)
                                               manager.cmdExtra.PerformClick()
                                               SelectSet(manager, original)
                                               manager.cmdDeleteTable.PerformClick()
                                           End Sub, CopyAs(original & "Copy"))
        Next
        Assert.Equal({"tblRST_PumpsCopy"}, Tables("tblRST_"))
        Assert.Equal({"S1", "S2"}, TestHost.Query("SELECT BaseId FROM tblRST_PumpsCopy ORDER BY BaseId").Select(Function(r) CStr(r(0))))
        ' The shift list is expected to keep "# Dual Staffing #" beside the copy; only "Always" is
        ' removed.
        Assert.Equal({"# Dual Staffing #", "AlwaysCopy"}, TestHost.Query("SELECT ShiftName FROM tblShiftSystems ORDER BY ShiftName").Select(Function(r) CStr(r(0))))
        ' Seven elements: MakeSets gave the shift one row per weekday, and the copy carries all of
        ' them.
        Assert.Equal(7, TestHost.Query("SELECT * FROM tblShiftSystemElements e JOIN tblShiftSystems s ON e.ShiftId = s.ShiftId WHERE ShiftName = 'AlwaysCopy'").Count)
        ' The comment is stored as it was typed.
        Assert.Equal("Bob's set", TestHost.Query("SELECT Comment FROM tblResourceSetTables WHERE TableName = 'tblRST_PumpsCopy'").Single()(0))
        Assert.Equal("Bob's set", TestHost.Query("SELECT ShiftComment FROM tblShiftSystems WHERE ShiftName = 'AlwaysCopy'").Single()(0))
    End Sub
    <Fact>
    Public Sub SetNamesThatAreEmptyOrTakenAreRefused()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' Cleared after the import so that the three saves below leave exactly three messages.
        TestHost.Messages.Clear()
        ' An empty name is refused, the first "Both" is created, and the repeat finds the table
        ' already there. Each pass uses a new form.
        For Each name In {"", "Both", "Both"}
            Dim sets As New frmBasesSets(mm, "", "")
            TestHost.ShowAndDrive(sets, Sub()
                                            sets.txtTableName.Text = name
                                            sets.cmdSelectAll.PerformClick()
                                            sets.cmdCreateBasesSet.PerformClick()
                                        End Sub)
        Next
        Assert.Equal({"No table name specified", "Stations Set created (2 stations)", "Table already exists"}, TestHost.Messages)
    End Sub
    <Fact>
    Public Sub ApplianceRequestSetTakesTheFilteredCalloutsOfOneStationAndDay()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        Dim filters As New frmSetFilters(mm)
        ' Filters to one station and to the day from 3 March up to 4 March. FilterTests.Choose
        ' answers the dialog opened by the station-filter button with S2.
        TestHost.ShowAndDrive(filters, Sub()
                                           filters.chkStation.Checked = True
                                           filters.cmdSetFilterStation.PerformClick()
                                           filters.dtpOnAfter.Value = New Date(2020, 3, 3)
                                           filters.chkDateOnAfter.Checked = True
                                           filters.dtpBefore.Value = New Date(2020, 3, 4)
                                           filters.chkDateBefore.Checked = True
                                       End Sub, FilterTests.Choose("S2"))
        Dim requests As New frmApplianceRequestSets(mm)
        ' With Historic chosen, the request set is built from the callouts left by the filters set
        ' above.
        TestHost.ShowAndDrive(requests, Sub()
                                            requests.txtTableName.Text = "South"
                                            requests.RadioButtonHistoric.Checked = True
                                            requests.cmdCreateARsSet.PerformClick()
                                        End Sub)
        ' Incident 1002 is the only one S2 owns on 3 March: its pump and rescue callouts.
        Assert.Equal({"201002|S2P1", "201002|S2R1"},
                     TestHost.Query("SELECT IncidentNo, HistoricVehicleId FROM tblART_South ORDER BY HistoricVehicleId").Select(Function(r) r(0) & "|" & r(1)))
        ' One registry row is written for the new tblART_South table.
        Assert.Equal(1, TestHost.Query("SELECT * FROM tblApplianceRequestTables WHERE TableName = 'tblART_South'").Count)
    End Sub
End Class

Public Class ShiftTests
    <Fact>
    Public Sub ShiftSystemWithDayAndNightElementsIsStoredAndADuplicateRefused()
        ' Only a fresh database is needed here; Start also empties Messages.
        Dim mm = TestHost.Start()
        ' The same name is saved twice, each time through a new form. The first save shows no
        ' message and the second is refused, so Messages ends with that single refusal.
        For Each name In {"Days", "Days"}
            Dim form As New FormShift("", "")
            TestHost.ShowAndDrive(form, Sub()
                                            form.TextBoxShiftName.Text = name
                                            form.DataGridViewShiftElements.Rows.Add("Monday", "07:00:00", "19:00:00", 100, 2)
                                            form.DataGridViewShiftElements.Rows.Add("Monday", "19:00:00", "23:59:59", 50, 5)
                                            form.ButtonCreate.PerformClick()
                                        End Sub)
        Next
        Assert.Equal({"Days already exists"}, TestHost.Messages)
        ' ORDER BY pk returns the elements in the order the grid rows were added.
        Dim elements = TestHost.Query("SELECT ShiftElementDayOfWeek, ShiftElementStart, ShiftElementEnd, ShiftElementAvailability, ShiftElementReactionTime " &
                                      "FROM tblShiftSystems s JOIN tblShiftSystemElements e ON s.ShiftId = e.ShiftId WHERE ShiftName = 'Days' ORDER BY pk")
        Assert.Equal(2, elements.Count)
        Assert.Equal("Monday", elements(0)(0))
        ' Times are stored as fractions of a day. 07:00:00 is 7/24, about 0.291667, compared to
        ' six decimal places; 19:00:00 is 19/24, about 0.791667.
        Assert.Equal(7 / 24, CDbl(elements(0)(1)), 6)
        Assert.Equal(19 / 24, CDbl(elements(0)(2)), 6)
        ' Query returns integer columns as Int64, so the second element's availability of 50 is
        ' compared as 50L.
        Assert.Equal(50L, elements(1)(3))
    End Sub
End Class
