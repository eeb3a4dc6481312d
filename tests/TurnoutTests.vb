Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class TurnoutTests
    ''' <summary>
    ''' The sets a model needs, made through their own forms: a shift on all day every day, a
    ''' station set of both stations, a resource set of one pump at each and the historic callouts
    ''' as an appliance request set.
    ''' </summary>
    Public Shared Sub MakeSets(mm As Talbenor.SIS.GisLink.Library.MapModeller)
        Dim shift As New FormShift("", "")
        TestHost.ShowAndDrive(shift, Sub()
                                         shift.TextBoxShiftName.Text = "Always"
                                         For Each day In {"Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"}
                                             shift.DataGridViewShiftElements.Rows.Add(day, "00:00:00", "23:59:59", 100, 1)
                                         Next
                                         shift.ButtonCreate.PerformClick()
                                     End Sub)
        Dim stations As New frmBasesSets(mm, "", "")
        TestHost.ShowAndDrive(stations, Sub()
                                            stations.txtTableName.Text = "Both"
                                            stations.cmdSelectAll.PerformClick()
                                            stations.cmdCreateBasesSet.PerformClick()
                                        End Sub)
        MakeResourceSet(mm, "Pumps", Function(station) "Always")
        ' Pumps go to every incident type: a general-purpose class.
        Dim mapping As New FormVehicleIncidentMapping(mm)
        TestHost.ShowAndDrive(mapping, Sub()
                                           mapping.DataGridViewElements.Rows.Add("Pump", "*")
                                           mapping.ButtonSave.PerformClick()
                                       End Sub)
        Dim requests As New frmApplianceRequestSets(mm)
        TestHost.ShowAndDrive(requests, Sub()
                                            requests.txtTableName.Text = "March"
                                            requests.RadioButtonHistoric.Checked = True
                                            requests.cmdCreateARsSet.PerformClick()
                                        End Sub)
    End Sub

    ''' <summary>A resource set of one pump at each station, on the shift the function gives it.</summary>
    Public Shared Sub MakeResourceSet(mm As Talbenor.SIS.GisLink.Library.MapModeller, name As String, shiftAt As Func(Of String, String))
        Dim resources As New frmResourceSets(mm, "", "")
        TestHost.ShowAndDrive(resources, Sub()
                                             resources.txtTableName.Text = name
                                             For Each station In {"S1", "S2"}
                                                 Dim row = resources.dg.Rows(resources.dg.Rows.Add())
                                                 row.Cells("Vehicle").Value = "Pump"
                                                 row.Cells("Shift").Value = shiftAt(station)
                                                 row.Cells("Station").Value = station
                                                 row.Cells("Number").Value = 1
                                             Next
                                             resources.cmdCreateRSSet.PerformClick()
                                         End Sub)
    End Sub

    ''' <summary>Options...: incidents go to the nearest station in a straight line.</summary>
    Public Shared Sub NearestStation(f As Form)
        Dim options = TryCast(f, frmPredictionOptions)
        If options Is Nothing Then Return
        options.rbNearestStation.Checked = True
        options.cmdClose.PerformClick()
    End Sub

    ''' <summary>Runs the turnout model of the March callouts against the Pumps and Both sets.</summary>
    Public Shared Sub RunModel(mm As Talbenor.SIS.GisLink.Library.MapModeller, name As String, Optional resources As String = "Pumps",
                               Optional options As Action(Of Form) = Nothing)
        Dim form As New frmModelling(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.cbARTables.SelectedItem = "March"
                                        form.cbRSTables.SelectedItem = resources
                                        form.cbStationTables.SelectedItem = "Both"
                                        form.txtRSName.Text = name
                                        form.cmdOptions.PerformClick()
                                        form.cmdModelTurnout.PerformClick()
                                    End Sub, If(options, AddressOf NearestStation))
    End Sub

    <Fact>
    Public Sub TurnoutModelSendsTheNearestFreeAppliance()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        MakeSets(mm)
        TestHost.Messages.Clear()
        RunModel(mm, "Run1")
        Assert.Equal("Model complete. Output is 'Run1'", TestHost.Messages.Last())
        ' Resource 1 is the pump at S1 (1000, 1000), resource 2 the pump at S2 (5000, 5000).
        Dim order = TestHost.Query("SELECT IncidentNo, VehicleId FROM tblMO_Run1 ORDER BY IncidentNo, InAttendance")
        Assert.Equal({"201001|1", "201001|2", "201002|2", "201002|1", "201003|1"}, order.Select(Function(r) r(0) & "|" & r(1)))
        ' The nearer pump is on scene as it is mobilised; the other travels the straight line.
        Dim incident1 = TestHost.Query("SELECT Mobilised, InAttendance FROM tblMO_Run1 WHERE IncidentNo = 201001 ORDER BY InAttendance")
        Assert.Equal(CDbl(incident1(0)(0)), CDbl(incident1(0)(1)), 9)
        Assert.True(CDbl(incident1(1)(1)) > CDbl(incident1(1)(0)))
        Assert.Equal(1, TestHost.Query("SELECT * FROM tblTurnoutModels WHERE tblMO_table = 'tblMO_Run1'").Count)
    End Sub

    <Fact>
    Public Sub AnApplianceOffShiftIsPassedOver()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        MakeSets(mm)
        ' S2's pump works Tuesday evenings only.
        Dim shift As New FormShift("", "")
        TestHost.ShowAndDrive(shift, Sub()
                                         shift.TextBoxShiftName.Text = "Evenings"
                                         shift.DataGridViewShiftElements.Rows.Add("Tuesday", "18:00:00", "23:59:59", 100, 1)
                                         shift.ButtonCreate.PerformClick()
                                     End Sub)
        MakeResourceSet(mm, "EveningS2", Function(station) If(station = "S1", "Always", "Evenings"))
        RunModel(mm, "Evening", "EveningS2")
        ' Incident 1002 at S2 on Tuesday afternoon asks for two: only S1's pump (resource 1) is on
        ' shift, so it answers both requests, the second once it is free again.
        Dim calls = TestHost.Query("SELECT VehicleId, Mobilised, Released FROM tblMO_Evening WHERE IncidentNo = 201002 ORDER BY Mobilised")
        Assert.Equal({"1", "1"}, calls.Select(Function(r) CStr(r(0))))
        Assert.True(CDbl(calls(1)(1)) >= CDbl(calls(0)(2)))
    End Sub

    <Fact>
    Public Sub AModelWithoutItsChoicesIsRefused()
        Dim mm = TestHost.Start()
        Dim form As New frmModelling(mm)
        TestHost.ShowAndDrive(form, Sub() form.cmdModelTurnout.PerformClick())
        Assert.Equal({"No Appliance Request Table has been selected"}, TestHost.Messages)
    End Sub
End Class
