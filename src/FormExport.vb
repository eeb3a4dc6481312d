Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Public Class FormExport

    Dim _sis As GisLink.Library.MapModeller
    Dim _overlays As List(Of Overlay) = Nothing

    Public Sub New(ByVal sis As GisLink.Library.MapModeller)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _sis = sis

    End Sub

    Private Sub FormExport_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        If DatabaseOpen(_sis) = False Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            ' Exit Sub follows Close so the rest of Load does not run on a form that is closing.
            Me.Close()
            Exit Sub
        End If
        If CheckSwdOpen(_sis, False) = False Then
            MsgBox("No SIS Workspace Definition", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        'set label / button text to let user know that function will export to batch
        'and to select the table to base the batch export on
        Dim ModelSeed As String = ""
        ' In batch modes the button saves to the batch instead of exporting. BatchEdit also takes
        ' its model and output file name from the batch profile.
        If gvRunMode = RunMode.BatchSetup Then
            ButtonExport.Text = "Save to batch"
            Me.Text = "Add Export to batch"
            ModelSeed = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::LastModel$", "")
        ElseIf gvRunMode = RunMode.BatchEdit Then
            ButtonExport.Text = "Save to batch"
            Me.Text = "Edit Export in batch"
            ModelSeed = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ModelName$", "")
            LabelExcelFileName.Text = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")
        ElseIf gvRunMode = RunMode.User Then
            ModelSeed = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::LastModel$", "")
        End If

        PopulateIaaTableList(_sis, cbTable, ModelSeed)

        'populate list of overlays 
        'If any of the overlays ae based on the subscriber address dataset 
        '   display a warning to user that process may be slow and why
        populateDataGridComboOverlays(DataGridView1)

        ' Export type
        If _sis.GetProfileStr("WorkloadModeller::Export::Type$", "Callout") = "Callout" Then
            RadioButtonExportCallouts.Checked = True
        Else
            RadioButtonExportAttendanceAnalysis.Checked = True
        End If

        If _sis.GetProfileStr("WorkloadModeller::Export::Attendance$", "LifeRisk") = "LifeRisk" Then
            RadioButtonLifeRisk.Checked = True
        Else
            RadioButtonIncidentCategories.Checked = True
        End If

        ' Export scope
        If _sis.GetProfileStr("WorkloadModeller::Export::Scope$", "All") = "All" Then
            RadioButtonAllCallouts.Checked = True
        Else
            RadioButtonUseFilters.Checked = True
        End If

    End Sub

    Private Sub ButtonClose_Click(sender As System.Object, e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub populateDataGridComboOverlays(ByVal dg As DataGridView)

        Const kvOverlayStatusLoaded As Integer = 1

        _overlays = New List(Of Overlay)
        ' Only overlays that have a dataset and are loaded are offered as containers.
        For i As Integer = 0 To _sis.GetInt(4, 0, "_nOverlay&") - 1
            Dim overlay As New Overlay(_sis, i)
            If overlay.DatasetNo > 0 AndAlso overlay.Status >= kvOverlayStatusLoaded Then
                _overlays.Add(overlay)
            End If
        Next

        With CType(dg.Columns("Overlay"), DataGridViewComboBoxColumn)
            .DataPropertyName = "Overlay"
            .DisplayMember = "Name"
            ' ValueMember "ThisObject" makes each cell value the Overlay object itself, which
            ' later code reads back directly from Cells(0).Value.
            .ValueMember = "ThisObject"
            .DataSource = _overlays
        End With

        ' Get contents of previously saved Spatial container data
        ' and if spatial container already set up, insert to datagrid
        Try
            ' The key must stay spelled exactly as in SaveSpatialContainerSelection, or saved
            ' choices are never restored. Rows are split on vbCr and fields on vbTab as overlay
            ' name, then column description. A row with no tab makes arr(1) throw, and the Catch
            ' then silently skips restoring any later rows.
            Dim arrRows() As String = _sis.GetProfileStr("WorkloadModeller::Export::SpaiialContainers$", "").Split(Constants.vbCr)

            For Each row As String In arrRows
                Dim arr() As String = row.Split(Constants.vbTab)
                For Each overlay As Overlay In _overlays
                    If overlay.Name = arr(0) Then
                        For Each column In overlay.SchemaColumns
                            If column.Description = arr(1) Then
                                DataGridView1.Rows.Add()
                                ' Rows.Add inserts above the grid's new-row placeholder, which
                                ' RowCount also counts, so the row just added sits at RowCount -
                                ' 2.
                                Dim idx As Integer = DataGridView1.RowCount - 2
                                DataGridView1.Rows(idx).Cells(0).Value = overlay
                                DataGridView1.Rows(idx).Cells(1).Value = column
                            End If
                        Next
                    End If
                Next
            Next

        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    Private Sub DataGridView1_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged

        ' Handle only non-header cell value changes to column 1 (Overlay)
        If e.ColumnIndex = 0 And e.RowIndex <> -1 Then

            ' Delete any value which might be present in column 2
            ' but by which time will no longer be valid due to chage in column 1 value
            Try
                ' Column 1 is cleared before its DataSource changes, because a combo cell whose
                ' value is not in its new item list raises DataError.
                DataGridView1.Rows(e.RowIndex).Cells(1).Value = Nothing

                ' Now populate column 2 with the values valid for selected overlay in column 1
                Dim dgCboCell As DataGridViewComboBoxCell = CType(DataGridView1.Rows(e.RowIndex).Cells(1), DataGridViewComboBoxCell)
                dgCboCell.DisplayMember = "Description"
                dgCboCell.ValueMember = "ThisObject"

                ' If the overlay cell has been cleared, this line throws and the Catch leaves
                ' column 1 empty with no list.
                Dim overlay As Overlay = DataGridView1.Rows(e.RowIndex).Cells(0).Value
                dgCboCell.DataSource = overlay.SchemaColumns

            Catch ex As Exception
                ' Do nothing
            End Try

        End If

        ' The warning is checked again on every cell edit, not just on overlay changes.
        showSlowExportWarning()

    End Sub

    ''' <summary>
    ''' The saved LastModel is what Load passes as ModelSeed in Normal and BatchSetup modes.
    ''' </summary>
    Private Sub cbTable_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbTable.SelectedIndexChanged
        If cbTable.SelectedIndex = -1 Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LastModel$", "")
            ToolTip1.SetToolTip(cbTable, "")
        Else
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LastModel$", cbTable.SelectedItem.ToString)
            ToolTip1.SetToolTip(cbTable, getModelToolTip(cbTable.SelectedItem.ToString))
        End If
    End Sub

    Private Sub RadioButtonExportCallouts_CheckedChanged(sender As System.Object, e As System.EventArgs) _
        Handles RadioButtonExportCallouts.CheckedChanged, RadioButtonExportAttendanceAnalysis.CheckedChanged


        ' This handler runs for both buttons, the one being unchecked and the one being checked.
        ' Both runs write the same final state.
        If RadioButtonExportCallouts.Checked Then
            _sis.SetProfileStr("WorkloadModeller::Export::Type$", "Callout")
            PanelAttendanceOption.Enabled = False
        Else
            _sis.SetProfileStr("WorkloadModeller::Export::Type$", "Attendance")
            PanelAttendanceOption.Enabled = True
        End If

    End Sub

    Private Sub RadioButtonIncidentCategories_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonLifeRisk.CheckedChanged, RadioButtonIncidentCategories.CheckedChanged
        ' Saved under the key Load reads it back from.
        If RadioButtonIncidentCategories.Checked Then
            _sis.SetProfileStr("WorkloadModeller::Export::Attendance$", "IncidentCategory")
        Else
            _sis.SetProfileStr("WorkloadModeller::Export::Attendance$", "LifeRisk")
        End If
    End Sub

    Private Sub RadioButtonAllCallouts_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonAllCallouts.CheckedChanged
        ' This fires for the unchecked button as well, so one handler covers both scope choices.
        If RadioButtonAllCallouts.Checked Then
            _sis.SetProfileStr("WorkloadModeller::Export::Scope$", "All")
        Else
            _sis.SetProfileStr("WorkloadModeller::Export::Scope$", "Filter")
        End If
    End Sub

    Private Sub ButtonExport_Click(sender As System.Object, e As System.EventArgs) Handles ButtonExport.Click

        Dim iOverlay As Integer = -1
        ' In VB, Nothing = "" is True, so having no table selected also stops at the next check.
        Dim modelSeed As String = CType(cbTable.SelectedItem, String)

        If modelSeed = "" Then
            MsgBox("Please select table to analyse", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        'Save spatial container selections
        SaveSpatialContainerSelection()

        'If either of the filters is applied on ResultsTab
        '   get the applied filters from ResultsTab2 and apply them to the layerLinks
        'apply the callout filters to the map
        Dim filters As New Filters(_sis)

        'build list of file save types for display in file save dialogue
        Dim filterIdx As Integer = 1
        Dim shortName As String = ""
        ' The export counts as filtered only when the filter scope is chosen and at least one
        ' filter is on. That choice picks both the dialog title and the suggested file name.
        Dim suggestion As String = suggestedName(Not (RadioButtonAllCallouts.Checked Or filters.AllFiltersAreOff), shortName)

        Dim sfd As New SaveFileDialog
        sfd.Title = suggestion
        sfd.OverwritePrompt = True
        sfd.Filter = "CSV (Comma delimited)|*.csv|Excel Workbook|*.xlsx|Excel 97-2003 Workbook|*.xls"

        ' FilterIndex is 1-based, so 1 selects CSV.
        sfd.FilterIndex = filterIdx
        sfd.FileName = suggestion
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            LabelExcelFileName.Text = sfd.FileName
            'delete the file if it already exists
            If System.IO.File.Exists(LabelExcelFileName.Text) Then
                Try
                    ' The file has already been confirmed for overwrite. It is deleted so the
                    ' export starts from no file, and if the delete fails, for example because the
                    ' file is locked, the export stops.
                    System.IO.File.Delete(LabelExcelFileName.Text)
                Catch ex As Exception
                    MsgBox("Unable to delete existing file" & Constants.vbCrLf & ex.Message, MsgBoxStyle.Information, gvMsgBoxTitle)
                    Exit Sub
                End Try
            End If

            ' The display name maps to a table name. "Historic Data" becomes
            ' tblIncidentApplianceAssociation, and any other name, such as Plan A, becomes
            ' tblMO_Plan A.
            If UCase(modelSeed) = "HISTORIC DATA" Then
                modelSeed = "tblIncidentApplianceAssociation"
            Else
                'it's a model
                modelSeed = "tblMO_" & modelSeed
            End If
            ResultsTableSource = modelSeed

            'if the current source table is a model, one of the callouts at an activated milestone, appliance info can be pulled from an 'MR_' table
            'otherwise, just use the 'appliances' table for calculating shift presence of appliance at callout
            'also use appliances table if getting info for exporting shift presence of one of the callouts in the historic data table 
            Dim iaaModelTable As String = "tblAppliances"
            If UCase(Strings.Left(modelSeed, 6)) = "TBLMO_" Then
                ' This uses the display name, not modelSeed, so Plan A gives tblMR_Plan A rather
                ' than a doubled prefix.
                iaaModelTable = "tblMR_" & cbTable.SelectedItem
            End If

            Cursor.Current = Cursors.WaitCursor

            ' The current filters are switched off here for an all-callout export and are put back
            ' by SetFilters once the export ends.
            If RadioButtonAllCallouts.Checked Then
                filters.SetFiltersOff()
            End If

            If RadioButtonExportCallouts.Checked = True Then
                Dim viewName As String = CreateFilteredView(_sis, modelSeed, True, "")
                Dim viewPlusAppL As String = "tblTempExport" & GetViewNumber()
                Dim sql As String = Nothing
                If modelSeed = "tblIncidentApplianceAssociation" Then
                    'for historic data, don't need to join to appliances table because vehicle id already in IEA_ table
                    'and base associated with vehicle not shift system
                    sql = String.Format("SELECT {0}.*, tblIncidents.Easting, tblIncidents.Northing, " _
                    & "tblVehicleClasses.VehicleClass, tblApplianceBaseAssociation.BaseId " _
                    & "INTO {1} FROM ((({0} " _
                    & "INNER JOIN tblIncidents ON {0}.IncidentNo = tblIncidents.IncidentNo) " _
                    & "INNER JOIN tblAppliances ON {0}.VehicleId = tblAppliances.VehicleId) " _
                    & "INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk) " _
                    & "INNER JOIN tblApplianceBaseAssociation ON {0}.VehicleId = tblApplianceBaseAssociation.VehicleId;", viewName, viewPlusAppL)
                Else 'working with data from models 

                    ' don't use the table based on model - it's a 'MR_' table and something goes wrong in the join
                    '    so use tblAppliances which SHOULD have the base id and shift code right
                    'so join incidents to MA to MO to Mr to SS tables
                    sql = String.Format("SELECT {0}.*, tblIncidents.Easting, tblIncidents.Northing, " _
                                & "{1}.BaseId, tblVehicleClasses.VehicleClass, tblShiftSystems.ShiftName " _
                                & "INTO {2} FROM ((({0} " _
                                & "INNER JOIN tblIncidents ON {0}.IncidentNo = tblIncidents.IncidentNo) " _
                                & "INNER JOIN {1} ON {0}.VehicleId = {1}.VehicleId) " _
                                & "INNER JOIN tblShiftSystems ON {1}.ShiftId = tblShiftSystems.ShiftId) " _
                                & "INNER JOIN tblVehicleClasses ON {1}.VehicleClass = tblVehicleClasses.VehicleClassPk;", viewName, iaaModelTable, viewPlusAppL)
                End If
                Dim rows As Integer = 0
                ' If the SQL fails, iOverlay stays -1 and no file is written, but the view is
                ' still dropped.
                If ExecuteSql(sql, True, rows) Then
                    'load the results as an overlay
                    iOverlay = LoadViewPointsOverlay(_sis, viewPlusAppL, "export", False)
                    'save the result table as a dataset, layer and new overlay
                    ConvertOverlayToInternal(_sis, iOverlay, "export")
                    'delete the result table
                    ExecuteSql("DROP TABLE " & viewPlusAppL, True)
                End If
                'delete temporary view
                ExecuteSql("DROP VIEW " & viewName, True)

            Else

                Dim byIncCategory As Boolean = RadioButtonIncidentCategories.Checked

                Dim incClassMap As New ArrayList() 'list of base log and callout class
                'calls to standard
                Dim responseTargets As New List(Of ResponseTarget)() 'list of callout class, attendance pattern and target time

                'get information about incident class mapped to callout class via base log type
                If byIncCategory Then
                    If Not LoadResponseTimes(responseTargets, "INCIDENT") Then
                        filters.SetFilters()
                        Cursor.Current = Cursors.Default
                        Exit Sub
                    End If
                    LoadIncidentClassMapping(incClassMap)
                Else
                    If Not LoadResponseTimes(responseTargets, "LIFE") Then
                        filters.SetFilters()
                        Cursor.Current = Cursors.Default
                        Exit Sub
                    End If
                End If

                Dim viewName As String = CreateFilteredView(_sis, modelSeed, True, "")

                'create a table to hold the results for each callout
                Dim resTable As String = "tblLrCalc" & GetViewNumber()
                If CreateAttendanceResponseResultsTable(resTable) Then

                    'open query by running view query and calculating potential response and asigning it to appropriate life risk category
                    Dim calcSql As String = MakeSqlForAttendanceResponseAnalysis(viewName)
                    ' The shared connection is reused and is only opened when it is closed.
                    If gvAccessCn Is Nothing Then
                        gvAccessCn = New OleDb.OleDbConnection
                    End If
                    If gvAccessCn.State = ConnectionState.Closed Then
                        gvAccessCn.ConnectionString = AccessConString
                        gvAccessCn.Open()
                    End If
                    Dim calcCmd As New OleDbCommand(calcSql, gvAccessCn)

                    Dim calcRdr As System.Data.OleDb.OleDbDataReader
                    Try
                        calcRdr = calcCmd.ExecuteReader()
                    Catch ex As Exception
                        MsgBox("Error executing SQL: " & calcSql & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
                        ExecuteSql("DROP TABLE " & resTable, True)
                        ExecuteSql("DROP VIEW " & viewName, True)
                        filters.SetFilters()
                        Cursor.Current = Cursors.Default
                        Exit Sub
                    End Try
                    Dim prgfrm As New frmProcessing

                    prgfrm.StartPosition = FormStartPosition.CenterScreen
                    prgfrm.Text = "Calculating attendance"
                    ' The read loop fills 0 to 100 and the post-processing steps fill 102 to 110.
                    prgfrm.prgBar.Maximum = 110
                    prgfrm.Show()

                    Dim percentComplete As Integer = CInt(CountRecords(viewName)) \ 100
                    If percentComplete < 1 Then percentComplete = 1
                    Dim increment As Integer = 1
                    ' cr numbers the resources within an incident only while that incident's rows
                    ' arrive one after another. If the same IncidentNo shows up again later, its
                    ' count restarts at 1.
                    Dim cct As Long = -1 ' set to an invalid number so that fist incident change is picked up
                    Dim pct As Integer = 0
                    Dim cr As Integer = 0
                    Dim cancelled As Boolean = False
                    While calcRdr.Read
                        Dim thisIncident As Long = CType(calcRdr("IncidentNo"), Long)

                        If thisIncident <> cct Then
                            cr = 0 ' reset resource number to zero for new incident
                            cct = thisIncident
                        End If

                        cr += 1
                        Dim groupFound As Boolean = False
                        ' number of minutes between in attendance and assigned
                        Dim response As Double = Math.Round((calcRdr("InAttendance").tooadate - calcRdr("Assigned").tooadate) * 24 * 60, 6)
                        Dim iaaVehicleId As String = CType(calcRdr("VehicleId"), String)

                        'compare response to requires response for incident category to which base log time is mapped
                        If byIncCategory Then
                            Dim incType As String = GetIncidentCategory(incClassMap, CType(calcRdr("IncidentTypeOriginal"), String))
                            If incType <> "" Then
                                'look up the matching Response target
                                Dim result As ResponseTarget = Nothing
                                ' incType only decides whether a lookup happens; the lookup itself
                                ' is keyed on the original incident type.
                                If GetResponseTarget(responseTargets, CType(calcRdr("IncidentTypeOriginal"), String), cr, result) Then
                                    ' For a relative target, the response is timed from the
                                    ' arrival of the preceding absolute resource. If that arrival
                                    ' time can't be found, the time since assignment computed
                                    ' above is kept.
                                    If result.IsRelative Then
                                        Dim ResourceInAttendance As Date = Nothing
                                        If GetInAttendanceDateTime(viewName, thisIncident, result.PrecedingAbsolutePosition, ResourceInAttendance) Then
                                            response = Math.Round((calcRdr("InAttendance").tooadate - ResourceInAttendance.ToOADate) * 24 * 60, 6)
                                        End If
                                    End If

                                    If Not InsertLifeRiskResult(resTable, thisIncident, cr, result, response, iaaVehicleId, _
                                  CType(calcRdr("Assigned"), Date), _
                                  CType(calcRdr("AssignedDate"), Date), _
                                  CType(calcRdr("AssignedTime"), Date), _
                                  CType(calcRdr("AssignedDayOfWeek"), String), _
                                  CType(calcRdr("InAttendance"), Date)) Then
                                        ' An insert failure stops reading but does not set
                                        ' cancelled, so the rows already written still go through
                                        ' the remaining steps and are exported.
                                        Exit While
                                    End If
                                    groupFound = True
                                End If
                            End If

                        Else
                            'compare response to requires response for life risk category of callout 
                            Dim lrCat As String = ""
                            If Not IsDBNull(calcRdr("LifeRiskCategory")) Then
                                lrCat = CType(calcRdr("LifeRiskCategory"), String)
                            End If
                            If lrCat <> "" Then
                                'look up the matching Response target
                                Dim result As ResponseTarget = Nothing
                                If GetResponseTarget(responseTargets, lrCat, cr, result) Then
                                    If result.IsRelative Then
                                        Dim ResourceInAttendance As Date = Nothing
                                        If GetInAttendanceDateTime(viewName, thisIncident, result.PrecedingAbsolutePosition, ResourceInAttendance) Then
                                            response = Math.Round((calcRdr("InAttendance").tooadate - ResourceInAttendance.ToOADate) * 24 * 60, 6)
                                        End If
                                    End If
                                    If Not InsertLifeRiskResult(resTable, thisIncident, cr, result, response, iaaVehicleId, _
                                  CType(calcRdr("Assigned"), Date), _
                                  CType(calcRdr("AssignedDate"), Date), _
                                  CType(calcRdr("AssignedTime"), Date), _
                                  CType(calcRdr("AssignedDayOfWeek"), String), _
                                  CType(calcRdr("InAttendance"), Date)) Then
                                        Exit While
                                    End If
                                    groupFound = True
                                End If
                            End If

                        End If

                        ' Every callout row is written, even when no target group matches. In that
                        ' case the row carries an empty ResponseTarget.
                        If Not groupFound Then
                            'write life risk category = "" to the result table
                            ' This must be written with the priorStageAbsoluteTime ="" - the resource missed a relative response group
                            Dim noResult As New ResponseTarget
                            If Not InsertLifeRiskResult(resTable, thisIncident, cr, noResult, response, iaaVehicleId, _
                                  CType(calcRdr("Assigned"), Date), _
                                  CType(calcRdr("AssignedDate"), Date), _
                                  CType(calcRdr("AssignedTime"), Date), _
                                  CType(calcRdr("AssignedDayOfWeek"), String), _
                                  CType(calcRdr("InAttendance"), Date)) Then
                                Exit While
                            End If
                        End If
                        pct += 1
                        ' DoEvents lets a Cancel click be handled, but it is only checked once per
                        ' percentComplete rows.
                        If pct Mod percentComplete = 0 Then
                            If prgfrm.prgBar.Value <= 100 - increment Then prgfrm.prgBar.Value += increment
                            Application.DoEvents()
                            If prgfrm.CancelClicked Then
                                cancelled = True
                                Exit While
                            End If

                        End If

                    End While

                    If Not cancelled Then
                        'now add vehicles target base as extra columns
                        prgfrm.cmdCancel.Enabled = False
                        AddVehicleAndBaseInfo(resTable)
                        prgfrm.prgBar.Value = 102

                        'export the results to excel worksheet from a view of the results table which includes the spatial info
                        Dim viewName2 As String = "tblExport" & GetViewNumber()
                        ' Easting and Northing are joined in so the results can be loaded as
                        ' points. Result rows with no matching incident drop out of the view.
                        CreateViewOfQuery(viewName2, String.Format("SELECT C.*, I.Easting, I.Northing FROM {0} C INNER JOIN tblIncidents I ON C.IncidentNo = I.IncidentNo", resTable))
                        prgfrm.prgBar.Value = 104
                        iOverlay = LoadViewPointsOverlay(_sis, viewName2, "export", False)
                        prgfrm.prgBar.Value = 106
                        'save the result table as a dataset, layer and new overlay
                        ConvertOverlayToInternal(_sis, iOverlay, "export")
                        prgfrm.prgBar.Value = 108
                        'Add a spatial container column to the overlay based on the 
                        'measured performance relative to the relevant response target
                        AddBenchmarkColumn(iOverlay)
                        prgfrm.prgBar.Value = 110
                        ExecuteSql("DROP VIEW " & viewName2, True)
                    End If
                    ' The results table is dropped even after a cancel. iOverlay then stays -1, so
                    ' nothing is exported.
                    ExecuteSql("DROP TABLE " & resTable, True)

                    prgfrm.Close()
                    prgfrm.Dispose()
                End If
                'delete temporary view
                ExecuteSql("DROP VIEW " & viewName, True)
            End If
            If iOverlay <> -1 Then
                ' Container columns are added before the export so that they appear in the output
                ' file.
                addSpatialContainerColumns(iOverlay)
                exportOverlayToExcel(_sis, iOverlay, LabelExcelFileName.Text, True, shortName)
                ' The export overlay only exists for this export and is removed right after it is
                ' written.
                _sis.RemoveOverlay(iOverlay)
            End If
            filters.SetFilters()
            Cursor.Current = Cursors.Default
        End If

    End Sub

    Private Sub addSpatialContainerColumns(ByVal overlayNo As Integer)
        ' Add spatial container columns to output data set
        ' Can be one or multiple columns, as per contents of DataGridView1 content
        ' (has to allow retention of content entered in selected rows)
        For Each row As DataGridViewRow In DataGridView1.Rows

            Dim overlay As Overlay = row.Cells(0).Value
            Dim column As SchemaColumn = row.Cells(1).Value

            ' This also skips the grid's new-row placeholder, whose cells are Nothing.
            If Not IsNothing(overlay) And Not IsNothing(column) Then
                ' For example, overlay Stations with column formula Name$ gives
                ' FindContainer('Stations').Name$.
                Dim formula As String = String.Format("FindContainer('{0}').{1}", overlay.Name, column.Formula)
                ' The schema is round-tripped once per row. Inserting at index _nColumns& appends,
                ' so container columns come out in grid order.
                _sis.GetOverlaySchema(overlayNo, "TempSchema")
                _sis.LoadSchema("TempSchema")
                Dim columnCount As Integer = _sis.GetInt(11, 0, "_nColumns&")
                _sis.InsertSchemaColumn(formula, columnCount)
                _sis.SetStr(12, columnCount, "_description$", column.Description)
                _sis.StoreSchema("TempSchema")
                _sis.SetOverlaySchema(overlayNo, "TempSchema")
            End If
        Next
    End Sub


    Private Function suggestedName(ByVal filtered As Boolean, ByRef shortName As String) As String

        Dim retStr As String = Nothing 'suggested file name
        Select Case UCase(cbTable.SelectedItem)
            Case "HISTORIC DATA"
                If RadioButtonExportCallouts.Checked Then
                    If Not filtered Then
                        retStr = "Export all callouts in Historic Data"
                        shortName = "Historic"
                    Else
                        retStr = "Export filtered callouts in Historic Data"
                        shortName = "Historic"
                    End If
                Else
                    If Not filtered Then
                        retStr = "Export attendance all callouts Historic Data"
                        shortName = "Historic"
                    Else
                        retStr = "Export attendance filtered callouts Historic Data"
                        shortName = "Historic"
                    End If
                End If
            Case Else
                If RadioButtonExportCallouts.Checked Then
                    If Not filtered Then
                        retStr = "Export all callouts in " & cbTable.SelectedItem
                        shortName = cbTable.SelectedItem
                    Else
                        retStr = "Export filtered callouts in " & cbTable.SelectedItem
                        shortName = cbTable.SelectedItem
                    End If
                Else
                    If Not filtered Then
                        retStr = "Export attendance all callouts in " & cbTable.SelectedItem
                        shortName = cbTable.SelectedItem
                    Else
                        retStr = "Export attendance filtered callouts in " & cbTable.SelectedItem
                        shortName = cbTable.SelectedItem
                    End If
                End If
        End Select
        Return retStr

    End Function

    Private Sub AddBenchmarkColumn(ByVal overlayNo As Integer)

        _sis.GetOverlaySchema(overlayNo, "TempSchema")
        _sis.LoadSchema("TempSchema")
        Dim numColumns As Integer = _sis.GetInt(11, 0, "_nColumns&")
        ' Benchmark goes in at column index 6, or is appended when there are fewer columns. For
        ' example, with 4 columns it goes in at index 4, the end.
        Dim targetColumn As Integer = 6
        If targetColumn > numColumns Then targetColumn = numColumns
        _sis.InsertSchemaColumn("BENCHMARK$", targetColumn)
        _sis.SetStr(12, targetColumn, "_description$", "Benchmark")
        _sis.StoreSchema("TempSchema")
        _sis.SetOverlaySchema(overlayNo, "TempSchema")
        ' Scan the overlay into a list and set PASS, FAIL or NA for each item
        If _sis.ScanOverlay("benchmark", overlayNo, "", "") > 0 Then
            ' An ActualResponse equal to TargetTime counts as PASS. For example, 8 against 8 is
            ' PASS and 8.5 against 8 is FAIL. Rows without a TargetTime field get NA.
            sisSetListFormula(_sis, "benchmark", "BENCHMARK$", "iif(Exists('TargetTime#'),iif(ActualResponse#<=TargetTime#,'PASS','FAIL'),'NA')")
            ' The list is emptied once the formula has been applied, since it is only needed for
            ' this pass.
            _sis.EmptyList("benchmark")

        End If

    End Sub

    Private Sub showSlowExportWarning()

        'Display warning label if any of spatial containers is based on
        'external data which could cause export (or Filters page spatila container
        '(Overlay dropdown box) drop down) process to run vey slow
        'So showSlowExportWarning detects the problem and displays the 
        'label with a link which describes the problem and solution.
        'Intended for situations where the callout table is large.

        Dim bDisplayWarnLbl As Boolean = False
        For Each row As DataGridViewRow In DataGridView1.Rows
            Dim overlay As Overlay = row.Cells(0).Value
            Dim column As SchemaColumn = row.Cells(1).Value
            If Not IsNothing(overlay) Then
                ' Any overlay not backed by an internal or BDS dataset turns the warning on.
                If overlay.DatasetClass <> "AInternalDts" And overlay.DatasetClass <> "ABdsDts" Then
                    bDisplayWarnLbl = True
                    Exit For
                End If
            End If
        Next
        LinkLabelDatasetWarning.Visible = bDisplayWarnLbl
    End Sub

    Private Sub LinkLabelDatasetWarning_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelDatasetWarning.LinkClicked
        Dim sb As New StringBuilder
        sb.Append(String.Format("The spatial containers include overlays which may be slow to process with a large number of callouts"))
        sb.Append(vbCrLf)
        sb.Append(vbCrLf)
        sb.Append(String.Format("If the Export runs very slowly try replicating the spatial containers into an internal overlay or bds file and use that instead"))
        topMostMsgBox(sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
    End Sub

    Private Sub DataGridView1_RowsRemoved(sender As System.Object, e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DataGridView1.RowsRemoved
        showSlowExportWarning()
    End Sub

    Private Sub DataGridView1_RowsAdded(sender As System.Object, e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataGridView1.RowsAdded
        showSlowExportWarning()
    End Sub

    Private Sub SaveSpatialContainerSelection()

        Dim sb As New StringBuilder

        For Each row As DataGridViewRow In DataGridView1.Rows

            Dim overlay As Overlay = row.Cells(0).Value
            Dim column As SchemaColumn = row.Cells(1).Value

            If Not IsNothing(overlay) And Not IsNothing(column) Then
                ' vbCr goes only between entries, which gives the format read back in
                ' populateDataGridComboOverlays.
                If sb.Length > 0 Then
                    sb.Append(Constants.vbCr)
                End If
                ' Entries are matched back by overlay name and column description. An overlay or
                ' column renamed since saving is dropped on reload.
                sb.AppendFormat("{0}{1}{2}", overlay.Name, Constants.vbTab, column.Description)
            End If

        Next

        _sis.SetProfileStr("WorkloadModeller::Export::SpaiialContainers$", sb.ToString)

    End Sub

End Class
