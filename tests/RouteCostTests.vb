Imports System.Windows.Forms
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.WorkloadModeller

Public Class RouteCostTests
    ''' <summary>A small road network on the map: two links through nodes near both stations and the incidents.</summary>
    Private Shared Sub AddNetwork(document As MapDocument)
        Dim ds = document.NewDataset("AInternalDts")
        ' Inserted at index Overlays.Count, so it goes after any overlay already in the document.
        document.InsertOverlay("Roads", document.Overlays.Count, ds)
        Dim points = {New Double() {1000, 1000}, New Double() {1200, 900}, New Double() {5000, 5000}, New Double() {4800, 5100}}
        For Each p In points
            Dim node As New MapItem With {.ItemClass = "Node"}
            ' Each node is a single vertex with zero height.
            node.Geometry.Add(New List(Of Double()) From {New Double() {p(0), p(1), 0}})
            ds.Add(node)
        Next
        For i = 1 To points.Length - 1
            Dim link As New MapItem With {.ItemClass = "Link"}
            link.Geometry.Add(New List(Of Double()) From {New Double() {points(i - 1)(0), points(i - 1)(1), 0}, New Double() {points(i)(0), points(i)(1), 0}})
            ds.Add(link)
        Next
    End Sub

    ''' <summary>A new route-cost database with one expression, "Distance", used by every class, calculated.</summary>
    Public Shared Function MakeCostDatabase(mm As MapModeller) As String
        AddNetwork(TestHost.Document)
        ' The GUID name gives each call its own database, so two tests never read or change the
        ' same cost file.
        Dim costs = IO.Path.Combine(TestHost.WorkFolder, Guid.NewGuid().ToString("N") & ".sqlite")
        Dim form As New frmStoredCostsCreateDb(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        ' The tabs are selected before their buttons, in the order
                                        ' create, expression, mapping, calculate, as a user goes
                                        ' through them.
                                        form.ButtonCreateDatabase.PerformClick()
                                        form.TabControl1.SelectedTab = form.TabPageRoutingFormula
                                        form.ButtonAddFormula.PerformClick()
                                        form.TabControl1.SelectedTab = form.TabPageVehicleMapping
                                        form.ButtonAddVcMapping.PerformClick()
                                        form.TabControl1.SelectedTab = form.TabPageCalculate
                                        form.ButtonCalculate.PerformClick()
                                    End Sub, Sub(f)
                                                 ' The one handler answers every dialog of the run
                                                 ' and tells them apart by type. The file dialog gets
                                                 ' the database path, and the expression and mapping
                                                 ' forms are filled in and confirmed.
                                                 If f.GetType().Name = "DialogForm" Then TestHost.FileDialogAnswer(costs)(f)
                                                 Dim formula = TryCast(f, frmStoredCostsFormula)
                                                 If formula IsNot Nothing Then
                                                     formula.TextBoxFormulaName.Text = "Distance"
                                                     ' _length# is divided by 1000, so a length in metres
                                                     ' becomes kilometres in the stored cost.
                                                     formula.TextBoxFormula.Text = "_length# / 1000"
                                                     formula.ButtonOk.PerformClick()
                                                 End If
                                                 Dim mapping = TryCast(f, frmStoredCostsVehicleClass)
                                                 If mapping IsNot Nothing Then
                                                     mapping.ComboBoxVehicleClass.SelectedItem = "*"
                                                     mapping.ComboBoxFormula.SelectedItem = "Distance"
                                                     mapping.ButtonOk.PerformClick()
                                                 End If
                                             End Sub)
        Return costs
    End Function

    <Fact>
    Public Sub RouteCostsAreStoredForEachStationAndIncident()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        TestHost.Messages.Clear()
        Dim costs = MakeCostDatabase(mm)
        Assert.Equal("Route Cost calculation is complete", TestHost.Messages.Last())
        Dim rows As New List(Of String)
        ' ORDER BY 1, 2 sorts by the first two columns, station then incident, so the rows come in
        ' the order of the expected list.
        Using cn As New SQLite.SQLiteConnection("Data Source=" & costs), cmd As New SQLite.SQLiteCommand("SELECT * FROM tblRouteCosts ORDER BY 1, 2", cn)
            cn.Open()
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Costs are rounded to two places. (1000, 1000) to (5000, 5000) is the square
                    ' root of 2 × 4000², about 5657 m, so 5.66. (1000, 1000) to (1200, 900) gives
                    ' about 224 m, so 0.22, and (1200, 900) to (5000, 5000) about 5590 m, so 5.59.
                    rows.Add($"{r(0)}|{r(1)}|{r(2)}|{Math.Round(CDbl(r(3)), 2)}")
                End While
            End Using
        End Using
        ' Reopened, the database shows its expression again.
        Dim again As New frmStoredCostsCreateDb(mm)
        Dim shown As New List(Of String)
        TestHost.ShowAndDrive(again, Sub()
                                         ' Opening an existing database asks for its file, which
                                         ' the handler passed below answers with costs.
                                         again.ButtonOpenExisting.PerformClick()
                                         again.TabControl1.SelectedTab = again.TabPageRoutingFormula
                                         For Each item As ListViewItem In again.ListViewFormula.Items
                                             ' Each row of the list is joined from its sub-items,
                                             ' so the name and the expression text are checked
                                             ' together.
                                             shown.Add(String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(i) i.Text)))
                                         Next
                                     End Sub, TestHost.FileDialogAnswer(costs))
        Assert.Contains("Distance|_length# / 1000", shown)
        ' One cost per station and incident for the one expression: the straight-line length in kilometres.
        Assert.Equal({"S1|201001|1|0", "S1|201002|1|5.66", "S1|201003|1|0.22", "S1|201005|1|5.59",
                      "S2|201001|1|5.66", "S2|201002|1|0", "S2|201003|1|5.59", "S2|201005|1|0.22"}, rows)
    End Sub

    <Fact>
    Public Sub ACalculationContinuesFromTheStationsNotYetDone()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        Dim costs = MakeCostDatabase(mm)
        ' As if the run had stopped after station S1: S2's costs and progress are gone.
        Using cn As New SQLite.SQLiteConnection("Data Source=" & costs), cmd As New SQLite.SQLiteCommand(
            "DELETE FROM tblRouteCosts WHERE FromId = 'S2'; DELETE FROM tblCalcProgress WHERE FromId = 'S2'; UPDATE tblRouteCosts SET RouteCost = -1 WHERE FromId = 'S1'", cn)
            cn.Open()
            ' S1's costs are set to -1 so that any recalculation of S1 would show. The deleted
            ' progress rows leave S2 as the station still to do.
            cmd.ExecuteNonQuery()
        End Using
        Dim form As New frmStoredCostsCreateDb(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.ButtonOpenExisting.PerformClick()
                                        form.TabControl1.SelectedTab = form.TabPageCalculate
                                        ' Continue is chosen instead of a full calculation, and
                                        ' this is what must leave S1's -1 costs alone.
                                        form.RadioButtonContinue.Checked = True
                                        form.ButtonCalculate.PerformClick()
                                    End Sub, TestHost.FileDialogAnswer(costs))
        Dim byStation As New Dictionary(Of String, List(Of Double))
        Using cn As New SQLite.SQLiteConnection("Data Source=" & costs), cmd As New SQLite.SQLiteCommand("SELECT FromId, RouteCost FROM tblRouteCosts", cn)
            cn.Open()
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Costs are grouped by station, so each station is checked on its own.
                    If Not byStation.ContainsKey(CStr(r(0))) Then byStation(CStr(r(0))) = New List(Of Double)
                    byStation(CStr(r(0))).Add(CDbl(r(1)))
                End While
            End Using
        End Using
        ' S1 was done and is left alone; S2 is calculated again.
        Assert.Equal({-1.0, -1.0, -1.0, -1.0}, byStation("S1"))
        ' S2 gets back all four of its incidents, one of them at cost 0, the incident at its own
        ' node.
        Assert.Equal(4, byStation("S2").Count)
        Assert.Contains(0.0, byStation("S2"))
    End Sub

    <Fact>
    Public Sub AnExpressionWithoutANameIsRefused()
        Dim mm = TestHost.Start()
        ' The expression form is given a frmStoredCostsCreateDb owner that is itself never shown.
        Dim form As New frmStoredCostsFormula(New frmStoredCostsCreateDb(mm))
        TestHost.ShowAndDrive(form, Sub()
                                        form.TextBoxFormula.Text = "_length#"
                                        form.ButtonOk.PerformClick()
                                    End Sub)
        ' The list holds exactly one message, the refusal, so nothing else was reported or saved
        ' with it.
        Assert.Equal({"Both the expression and its name must be entered"}, TestHost.Messages)
    End Sub
End Class

Public Class PreCalculatedTurnoutTests
    <Fact>
    Public Sub TheTurnoutModelUsesTheStoredCostsOfEachVehicleClass()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' The cost database is built before MakeSets, and its path reaches the model only through
        ' the options dialog.
        Dim costs = RouteCostTests.MakeCostDatabase(mm)
        TurnoutTests.MakeSets(mm)
        TestHost.Messages.Clear()
        ' Only frmPredictionOptions is handled. It switches to the pre-calculated network, names
        ' the database and closes.
        TurnoutTests.RunModel(mm, "Stored", options:=Sub(f)
                                                          Dim options = TryCast(f, frmPredictionOptions)
                                                          If options Is Nothing Then Return
                                                          options.rbPreCalcNetwork.Checked = True
                                                          options.txtPrecalcDatabase.Text = costs
                                                          options.cmdClose.PerformClick()
                                                      End Sub)
        Assert.Equal("Model complete. Output is 'Stored'", TestHost.Messages.Last())
        ' The far pump's journey to incident 1001 takes the stored cost of its class's expression: 5.66 minutes.
        Dim far = TestHost.Query("SELECT Mobilised, InAttendance FROM tblMO_Stored WHERE IncidentNo = 201001 AND VehicleId = '2'").Single()
        ' The journey is InAttendance minus Mobilised, turned from days to minutes by multiplying
        ' by 1440. It is compared to three places with the stored cost, the square root of 2 ×
        ' 4000² over 1000, about 5.657, so the kilometre figure is used as minutes unchanged.
        Assert.Equal(Math.Sqrt(2 * 4000 ^ 2) / 1000, (CDbl(far(1)) - CDbl(far(0))) * 1440, 3)
    End Sub
End Class
