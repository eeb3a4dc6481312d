' Lists and manages several kinds of modelling sets in one dialog, choosing its behaviour from the
' integer mode given to the constructor: 0 resource sets, 1 appliance request sets, 2 station
' sets, 3 shifts, 4 named periods, 5 deployment rules and 6 prioritisation rules. Modes 0 to 2
' store each set as its own database table, named by a fixed prefix plus the set name, with
' comments kept in a separate list-of-tables table, and PopulateLv lists them. Modes 3 to 6 read
' rows from one fixed table per kind through PopulateLvExtended. The Load handler sets captions,
' the prefix and which extra buttons show, and every button handler then switches on the same
' mode. Selecting a row stores its name and comment in _setName and _setComment, which the delete,
' copy and edit handlers read, and copy dialogs receive this form so the handlers can read
' newSetName and newSetComment after the dialog closes.
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.Utilities
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.OleDb

Public Class frmManageModellingSet

    ''' <summary>
    ''' Prefix for the per-set tables in modes 0 to 2, for example "tblRST_", so the table for set
    ''' North is "tblRST_North"; it stays empty in modes 3 to 6.
    ''' </summary>
    Private _tableSuffix As String = ""
    Public ReadOnly Property tableSuffix() As String
        Get
            Return (_tableSuffix)
        End Get
    End Property

    ''' <summary>
    ''' Name of the selected list row, kept current by lv_ItemSelectionChanged and empty when
    ''' nothing is selected.
    ''' </summary>
    Private _setName As String = ""
    Public ReadOnly Property setName() As String
        Get
            Return (_setName)
        End Get
    End Property
    ''' <summary>
    ''' Comment of the selected row, passed to the edit dialogs together with _setName.
    ''' </summary>
    Private _setComment As String = ""
    ''' <summary>
    ''' Table with one row per set table, holding TableName (the prefixed name) and Comment; it is
    ''' used in modes 0 to 2 only.
    ''' </summary>
    Private ListOfTablesTableName As String = ""

    ''' <summary>
    ''' Read by cmdExtra_Click after a copy dialog closes; the copy is made only when this value is
    ''' non-empty at that point.
    ''' </summary>
    Private _newSetName As String = ""
    Public Property newSetName() As String
        Get
            Return (_newSetName)
        End Get
        Set(ByVal value As String)
            _newSetName = value
        End Set
    End Property

    Private _newSetComment As String = ""
    Public Property newSetComment() As String
        Get
            Return (_newSetComment)
        End Get
        Set(ByVal value As String)
            _newSetComment = value
        End Set
    End Property

    ''' <summary>
    ''' GIS desktop handle used for the database check, overlays and map clicks, and handed on to
    ''' child forms.
    ''' </summary>
    Private sis As MapModeller

    'if modellingSet = 0 show resource sets
    'if modellingSet = 1 show appliance request sets
    'if modellingSet = 2 show station sets
    Private _modellingSet As Integer

    ''' <summary>
    ''' Stores only the GIS handle and the mode. All set-up that depends on the mode waits until
    ''' Load, so an unknown mode is reported only when the form is shown.
    ''' </summary>
    Public Sub New(ByVal sisDesktop As MapModeller, modellingSet As Integer)
        InitializeComponent()
        sis = sisDesktop
        _modellingSet = modellingSet
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Closes the form before any set-up if the database is not open. Otherwise it configures the
    ''' form for the mode and fills the list. The existing comment names only modes 0 to 2, but 3 to
    ''' 6 are handled here too, and any other value shows an error and closes the form.
    ''' </summary>
    Private Sub frmManageModellingSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If DatabaseOpen(sis) = False Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        Select Case _modellingSet
            Case 2 'station sets
                Me.Text = "Manage Station Sets"
                gb1.Text = "Station Sets"
                ' Modes 0 to 2 must set _tableSuffix and ListOfTablesTableName before PopulateLv,
                ' because PopulateLv reads both.
                _tableSuffix = "tblSST_"
                ListOfTablesTableName = "tblStationSetTables"
                cmdExtra.Text = "Copy"
                cmdExtra.Visible = True
                cmdExtra2.Text = "Edit"
                cmdExtra2.Visible = True
                cmdExtra3.Text = "New station"
                cmdExtra3.Visible = True
                PopulateLv()

            Case 1 'appliance request sets
                Me.Text = "Manage Appliance Request (Callouts) Sets"
                gb1.Text = "Appliance Request Sets"
                _tableSuffix = "tblART_"
                ListOfTablesTableName = "tblApplianceRequestTables"
                ' In this mode the extra buttons show the callouts overlay and open nested
                ' managers for named periods (mode 4) and deployment rules (mode 5).
                cmdExtra.Text = "Add Overlay"
                cmdExtra.Visible = True
                PopulateLv()
                cmdExtra2.Text = "Named Periods"
                cmdExtra2.Visible = True
                cmdExtra3.Text = "Deployment Rules"
                cmdExtra3.Visible = True

            Case 0 'resource sets
                Me.Text = "Manage Resource (Appliances) Sets"
                gb1.Text = "Resource Sets"
                _tableSuffix = "tblRST_"
                ListOfTablesTableName = "tblResourceSetTables"
                cmdExtra.Text = "Copy"
                cmdExtra.Visible = True
                cmdExtra2.Text = "Edit"
                cmdExtra2.Visible = True
                PopulateLv()
                ' Extra buttons 3 to 5 open the vehicle class sharing form, the incident mapping
                ' form and a nested manager in mode 6.
                cmdExtra3.Text = "Dual Staffing"
                cmdExtra3.Visible = True
                cmdExtra4.Text = "Incidents"
                ToolTip1.SetToolTip(cmdExtra4, "Incident - Vehicle Mapping")
                cmdExtra4.Visible = True
                cmdExtra5.Text = "Prioritisation"
                ToolTip1.SetToolTip(cmdExtra5, "Appliance prioritisation for Turnout")
                cmdExtra5.Visible = True

            Case 3 'Shift
                ' When older shift data is flagged, the user must agree to upgrade and
                ' UpgradeShifts must succeed; otherwise the form closes without listing anything.
                If gvCompatOldShiftSystems = True Then
                    If topMostMsgBox("OK to upgrade Shifts?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then
                        Me.Close()
                        Exit Sub
                    End If

                    If UpgradeShifts() = False Then
                        Me.Close()
                        Exit Sub
                    End If
                End If
                Me.Text = "Manage Shifts"
                gb1.Text = "Shifts"
                cmdExtra.Text = "Copy"
                cmdExtra.Visible = True
                cmdExtra2.Text = "Edit"
                cmdExtra2.Visible = True
                ' Modes 3 to 6 keep one table per kind, so the prefix and the list-of-tables name
                ' stay empty and PopulateLvExtended fills the list instead.
                _tableSuffix = ""
                ListOfTablesTableName = ""
                PopulateLvExtended(ModellingSet.Shifts)

            Case 4 'namedPeriod
                Me.Text = "Manage Named Periods"
                gb1.Text = "Periods"

                cmdExtra.Text = "Copy"
                cmdExtra.Visible = True
                cmdExtra2.Text = "Edit"
                cmdExtra2.Visible = True
                _tableSuffix = ""
                ListOfTablesTableName = ""
                PopulateLvExtended(ModellingSet.NamedPeriods)

            Case 5 'DeploymentRule
                Me.Text = "Manage Deployment Rules"
                gb1.Text = "Deployment Rules"

                cmdExtra.Text = "Copy"
                cmdExtra.Visible = True
                cmdExtra2.Text = "Edit"
                cmdExtra2.Visible = True
                _tableSuffix = ""
                ListOfTablesTableName = ""
                PopulateLvExtended(ModellingSet.DeploymentRules)

            Case 6
                Me.Text = "Turnout Appliance Prioritisation"
                gb1.Text = "Prioritisation Rules"

                cmdExtra.Text = "Copy"
                cmdExtra.Visible = True
                cmdExtra2.Text = "Edit"
                cmdExtra2.Visible = True
                _tableSuffix = ""
                ListOfTablesTableName = ""
                PopulateLvExtended(ModellingSet.Prioritisation)

            Case Else
                topMostMsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                Me.Close()
        End Select
    End Sub


    ''' <summary>
    ''' Opens the editor for the mode with an empty name and comment so that it creates a new entry.
    ''' The list is rebuilt after the modal dialog returns so that the new entry appears.
    ''' </summary>
    Private Sub cmdCreateTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCreateTable.Click

        Select Case _modellingSet
            Case 2 'Station set
                Dim frm As New frmBasesSets(sis, "", "")
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLv()

            Case 1 'ApplianceRequestSets
                Dim frm As New frmApplianceRequestSets(sis)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLv()

            Case 0 'ResourceSets
                Dim frm As New frmResourceSets(sis, "", "")
                frm.ShowDialog()

                PopulateLv()

            Case 3
                Dim frm As New FormShift("", "")
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.Shifts)

            Case 4
                Dim frm As New FormNamedPeriod("", "")
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.NamedPeriods)

            Case 5
                Dim frm As New FormDeploymentRule(sis, "", "")
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.DeploymentRules)

            Case 6
                Dim frm As New FormPrioritisation("")
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.Prioritisation)

            Case Else
                MsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Select
    End Sub

    'look for tables with given suffix and put in listview 
    Private Sub PopulateLv()
        ' GetArrayListOfSuffixedTables fills ar with set names that lack the prefix; the prefix is
        ' added back below to find each comment.
        Dim ar As ArrayList = New ArrayList

        ' get array of tables in mdb
        GetArrayListOfSuffixedTables(ar, _tableSuffix)

        lv.Items.Clear()

        ' Columns are rebuilt on every call because the same list view also carries the
        ' three-column layout of PopulateLvExtended.
        lv.Columns.Clear()
        lv.Columns.Add("Set", 100, HorizontalAlignment.Left)
        lv.Columns.Add("Comment", 300, HorizontalAlignment.Left)

        lv.HeaderStyle = ColumnHeaderStyle.Nonclickable

        For Each tbl As String In ar
            Dim lvi As ListViewItem = New ListViewItem
            lvi.Text = tbl
            ' Looks up Comment in the list-of-tables table where TableName is the prefix plus the
            ' name, for example "tblSST_" & "East" gives "tblSST_East".
            lvi.SubItems.Add(getStrValue(ListOfTablesTableName, "TableName", _tableSuffix & tbl, "Comment"))
            lv.Items.Add(lvi)
        Next

        lv.Sort()
    End Sub

    Private Sub CmdSetFilters_Click(sender As Object, e As EventArgs)
        Dim frm As New frmSetFilters(sis)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()

    End Sub


    ''' <summary>
    ''' Deletes the selected entry after confirmation. The confirmation text and every delete step
    ''' use _setName from the last selection change.
    ''' </summary>
    Private Sub cmdDeleteTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteTable.Click
        Dim tbl As String

        ' Every mode needs a selected row; this check reads the list itself, while the steps below
        ' read _setName.
        If lv.SelectedItems.Count = 0 Then
            MsgBox("No entry selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        If topMostMsgBox("Are you sure you want to delete " & _setName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then Exit Sub

        Dim row As Integer

        Select Case _modellingSet
            Case 0, 1, 2 'RS or AR or SS sets
                Cursor.Current = Cursors.WaitCursor

                ' Rebuilds the full table name, for example prefix "tblART_" and set "Summer" give
                ' "tblART_Summer".
                tbl = _tableSuffix & _setName

                'drop table 
                If ExecuteSql("DROP TABLE " & tbl, True, row) = True Then

                    Dim sql As New StringBuilder
                    sql.Append("DELETE * FROM ")
                    sql.Append(ListOfTablesTableName)
                    sql.Append(" WHERE TableName='")
                    ' Single quotes are doubled for the SQL literal, so a name A'B is written as
                    ' A''B.
                    sql.Append(Replace(tbl, "'", "''"))
                    sql.Append("'")

                    ExecuteSql(sql.ToString, True, row)
                End If

                If _modellingSet = 1 Then 'gets an ART delete tblARTmatches_XXXX
                    ' The matches table name drops the seven-character "tblART_" prefix, so
                    ' "tblART_Summer" gives "tblARTmatches_Summer". This drop runs whether or not
                    ' the main drop succeeded.
                    Dim ARTmatchesTabl As String = "tblARTmatches_" & tbl.Substring(7, tbl.Length - 7)
                    ExecuteSql("DROP TABLE " & ARTmatchesTabl, False, row)
                End If

                PopulateLv()
                Cursor.Current = Cursors.Default

            Case 3 'Shift
                ' Shift names containing # are refused here, just as they are in copy and edit.
                If Regex.IsMatch(_setName, "#") = True Then
                    topMostMsgBox(String.Format("Cannot delete '{0}'", _setName), MessageBoxButtons.OK,
                                  MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                ' A lookup result of -1 ends the delete without any message.
                Dim id As Integer = getShiftId(_setName)

                If id = -1 Then Exit Sub

                ' Element rows are deleted first, then the shift row. The audit entry is written
                ' only when both deletes succeed.
                If ExecuteSql("DELETE FROM tblShiftSystemElements WHERE ShiftId=" & id, True, row) = True Then
                    If ExecuteSql("DELETE FROM tblShiftSystems WHERE ShiftId=" & id, True, row) = True Then
                        AuditFileWrite("Shift " & _setName & " Deleted", True)
                    End If
                End If
                PopulateLvExtended(ModellingSet.Shifts)

            Case 4 'NamedPeriod
                ' Modes 4 to 6 delete by name through the shared helper and then rebuild the list.
                deleteModellingSetEntityByName(ModellingSet.NamedPeriods, _setName)
                PopulateLvExtended(ModellingSet.NamedPeriods)

            Case 5 'DeploymentRule
                deleteModellingSetEntityByName(ModellingSet.DeploymentRules, _setName)
                PopulateLvExtended(ModellingSet.DeploymentRules)

            Case 6 'Prioritisation
                deleteModellingSetEntityByName(ModellingSet.Prioritisation, _setName)
                PopulateLvExtended(ModellingSet.Prioritisation)

            Case Else
                topMostMsgBox("Modelling set not supported", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' First extra button: in mode 1 it shows the selected set as a map overlay, and in modes 0 and
    ''' 2 to 6 it copies the selected entry.
    ''' </summary>
    Private Sub cmdExtra_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExtra.Click
        Dim newtable As String
        Dim existingtable As String

        If lv.SelectedItems.Count = 0 Then
            MsgBox("No entry selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If


        Select Case _modellingSet
            Case 1 'ARS
                Cursor.Current = Cursors.WaitCursor

                existingtable = _tableSuffix & _setName
                ' Loads the selected appliance request table as a map overlay titled "Callouts - "
                ' plus the set name.
                LoadViewPointsOverlay(sis, existingtable, "Callouts - " & _setName, True)

                Cursor.Current = Cursors.Default

            Case 0 'RS,
                ' FormCopySet receives this form; the copy goes ahead only if _newSetName is
                ' non-empty after the dialog closes.
                Dim frm As New FormCopySet(Me, ModellingSet.Appliances)
                frm.Owner = Me
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()

                If _newSetName <> "" Then
                    existingtable = _tableSuffix & _setName
                    newtable = _tableSuffix & _newSetName

                    'Does the table from which you are copying have a prioritisation column
                    Dim prioritisationColumnExists As Boolean = AccessColumnExists(existingtable, "Prioritisation")

                    Dim sql As New StringBuilder
                    ' SELECT INTO creates the new table with only the listed columns and copies
                    ' every row of the source into it.
                    sql.Append("SELECT VehicleId, VehicleClass, ShiftSystem, StaffSystem, BaseId, SelectionOrder")
                    If prioritisationColumnExists Then sql.Append(", Prioritisation")
                    sql.Append(" INTO ")
                    sql.Append(newtable)
                    sql.Append(" FROM ")
                    sql.Append(existingtable)

                    Dim Row As Integer
                    ' The list-of-tables row, the audit entry and the refresh happen only when the
                    ' table copy succeeds.
                    If ExecuteSql(sql.ToString, True, Row) = True Then
                        sql.Clear()

                        ' With an empty comment the row is inserted with TableName only, and
                        ' Comment takes the table's default.
                        If _newSetComment <> "" Then
                            sql.Append("INSERT INTO tblResourceSetTables (TableName, Comment) VALUES ('")
                            sql.Append(Replace(newtable, "'", "''"))
                            sql.Append("','")
                            sql.Append(Replace(_newSetComment, "'", "''"))
                            sql.Append("')")
                        Else
                            sql.Append("INSERT INTO tblResourceSetTables (TableName) VALUES ('")
                            sql.Append(Replace(newtable, "'", "''"))
                            sql.Append("')")
                        End If

                        ExecuteSql(sql.ToString, True, Row)

                        AuditFileWrite("Created RS Table '" & newtable & "' as a copy of " & existingtable, True)
                        PopulateLv()
                        topMostMsgBox("Resource Set created", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
                    End If

                End If

            Case 3 'shift
                If Regex.IsMatch(_setName, "#") = True Then
                    topMostMsgBox(String.Format("Cannot copy '{0}'", _setName), MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New FormCopySet(Me, ModellingSet.Shifts)
                frm.Owner = Me
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()

                If _newSetName <> "" Then
                    ' A shift copy loads the source shift by name first, then writes it to the
                    ' database under the new name and comment.
                    Dim aShift As New ClassShifts
                    aShift.loadNamedShift(_setName) 'load the shift to copy

                    aShift.makeCopyOfShiftInDatabase(_setName, _newSetName, _newSetComment) 'make the copy

                    PopulateLvExtended(ModellingSet.Shifts)
                End If

            Case 4 'NamedPeriod
                Dim frm As New FormCopySet(Me, ModellingSet.NamedPeriods)
                frm.Owner = Me
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()

                If _newSetName <> "" Then
                    ' The source period is loaded by name, renamed and given the new comment, then
                    ' inserted as a new entry.
                    Dim sourcePeriod As New namedPeriod(_setName, Nothing)
                    Dim targetPeriod As namedPeriod = sourcePeriod
                    targetPeriod.Name = _newSetName
                    targetPeriod.Comment = _newSetComment
                    targetPeriod.InsertIntoDatabase()
                    PopulateLvExtended(ModellingSet.NamedPeriods)
                End If
            Case 5 'DeploymentRule
                Dim frm As New FormCopySet(Me, ModellingSet.DeploymentRules)
                frm.Owner = Me
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()

                If _newSetName <> "" Then
                    Dim sourceDeploymentRule As New DeploymentRule(_setName, Nothing)
                    Dim targetDeploymentRule As DeploymentRule = sourceDeploymentRule
                    targetDeploymentRule.Name = _newSetName
                    targetDeploymentRule.Comment = _newSetComment
                    targetDeploymentRule.InsertIntoDatabase()
                    PopulateLvExtended(ModellingSet.DeploymentRules)
                End If
            Case 2 'StationSets
                Dim frm As New FormCopySet(Me, ModellingSet.Stations)
                frm.Owner = Me
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()

                If _newSetName <> "" Then
                    existingtable = _tableSuffix & _setName
                    newtable = _tableSuffix & _newSetName

                    Dim sql As New StringBuilder
                    ' Station set tables hold only BaseId, so that is the single column copied.
                    sql.Append("SELECT BaseId INTO ")
                    sql.Append(newtable)
                    sql.Append(" FROM ")
                    sql.Append(existingtable)

                    Dim Row As Integer
                    If ExecuteSql(sql.ToString, True, Row) = True Then
                        sql.Clear()

                        If _newSetComment <> "" Then
                            sql.Append("INSERT INTO tblStationSetTables (TableName, Comment) VALUES ('")
                            sql.Append(Replace(newtable, "'", "''"))
                            sql.Append("','")
                            sql.Append(Replace(_newSetComment, "'", "''"))
                            sql.Append("')")
                        Else
                            sql.Append("INSERT INTO tblStationSetTables (TableName) VALUES ('")
                            sql.Append(Replace(newtable, "'", "''"))
                            sql.Append("')")
                        End If

                        ExecuteSql(sql.ToString, True, Row)

                        AuditFileWrite("Created SS Table '" & newtable & "' as a copy of " & existingtable, True)
                        PopulateLv()
                        topMostMsgBox("Station Set created", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
                    End If

                End If
            Case 6 'Prioritisation

                Dim frm As New FormCopySet(Me, ModellingSet.Prioritisation)
                frm.Owner = Me
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()

                If _newSetName <> "" Then
                    ' Prioritisation sets are copied through ClassPrioritisations.CopySet, using
                    ' the old name, the new name and the comment.
                    Dim temp As New ClassPrioritisations
                    temp.CopySet(_setName, _newSetName, _newSetComment)
                    PopulateLvExtended(ModellingSet.Prioritisation)
                End If


            Case Else
                MsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MsgBoxStyle.Critical, gvMsgBoxTitle)
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Fills the list for modes 3 to 6 from one fixed table per kind. Id, name and comment are read
    ''' by position (columns 0, 1 and 2), so the differing column names in the four tables need no
    ''' separate handling.
    ''' </summary>
    Private Sub PopulateLvExtended(setType As ModellingSet)

        Dim sql As String = ""
        lv.Items.Clear()
        lv.Columns.Clear()

        Select Case setType
            Case ModellingSet.Shifts
                lv.Columns.Add("Shift", 100, HorizontalAlignment.Left)
                sql = "SELECT ShiftId, ShiftName, ShiftComment FROM tblShiftSystems ORDER BY ShiftName"

            Case ModellingSet.NamedPeriods
                lv.Columns.Add("Period", 100, HorizontalAlignment.Left)
                sql = "SELECT entPK, entName, entComment FROM tblNamedPeriods ORDER BY entName"

            Case ModellingSet.DeploymentRules
                lv.Columns.Add("Deployment", 100, HorizontalAlignment.Left)
                sql = "SELECT entPK, entName, entComment FROM tblDeploymentRules ORDER BY entName"

            Case ModellingSet.Prioritisation
                lv.Columns.Add("Prioritisation", 100, HorizontalAlignment.Left)
                ' entParam1 is read but not shown; only the first three columns are used below.
                sql = "SELECT entPK, entName, entComment, entParam1 FROM tblPrioritisationRules ORDER BY entName"

            Case Else
                topMostMsgBox("type not set in 'PopulateLvExtended'", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                Exit Sub

        End Select

        ' Comment is column 1 here, as in PopulateLv, which lv_Resize and lv_ItemSelectionChanged
        ' rely on. The Id column after it has width 0, so its value is stored but not visible.
        lv.Columns.Add("Comment", 320, HorizontalAlignment.Left)
        'hidden columns
        lv.Columns.Add("Id", 0, HorizontalAlignment.Left)

        lv.HeaderStyle = ColumnHeaderStyle.Nonclickable

        ' Uses the shared connection, creating and opening it on first use; a connection that is
        ' already open is reused as it is.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim Dr As OleDbDataReader
        Dim Cmd As OleDbCommand

        Dim Id As Integer = 0
        Dim setName As String = ""
        Dim setComment As String = ""

        '-------------------------------------------------------------------
        ' Read the data
        '-------------------------------------------------------------------
        Try
            Cmd = New OleDbCommand(sql, gvAccessCn)
            Dr = Cmd.ExecuteReader()
        Catch ex As Exception
            MsgBox("Error reading shifts " & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Exit Sub
        End Try

        While Dr.Read()
            ' Values are reset for each row so that a null comment never keeps the previous row's
            ' text.
            Id = 0
            setName = ""
            setComment = ""
            'GET THE VALUES FROM THE TABLE 
            If IsDBNull(Dr.Item(1)) = False Then
                ' Rows with a null name are skipped entirely, while a null comment is shown as
                ' empty.
                Id = Dr.Item(0)
                setName = Dr.Item(1)
                If IsDBNull(Dr.Item(2)) = False Then setComment = Dr.Item(2)

                Dim lvi As ListViewItem = New ListViewItem
                lvi.Text = setName
                lvi.SubItems.Add(setComment)
                ' The id goes into the hidden third column.
                lvi.SubItems.Add(Id)
                lv.Items.Add(lvi)
            End If

        End While

        ' Closes the reader so that the shared connection is free for the next command.
        Dr.Close()
        Cmd.Dispose()

        Dim shifts As New ArrayList
    End Sub

    ''' <summary>
    ''' Second extra button: in modes 0 and 2 to 6 it opens the editor with the selected name and
    ''' comment and then rebuilds the list; in mode 1 it opens a nested manager for named periods.
    ''' </summary>
    Private Sub cmdExtra2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExtra2.Click

        Select Case _modellingSet
            Case 0 'RSET
                If lv.SelectedItems.Count = 0 Then
                    MsgBox("No table selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New frmResourceSets(sis, _setName, _setComment)
                frm.ShowDialog()

                PopulateLv()

            Case 3 'Shift

                If lv.SelectedItems.Count = 0 Then
                    MsgBox("No entry selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                If Regex.IsMatch(_setName, "#") = True Then
                    topMostMsgBox(String.Format("Cannot edit '{0}'", _setName), MessageBoxButtons.OK,
                                  MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New FormShift(_setName, _setComment)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.Shifts)

            Case 1 'ART 
                'manage named periods
                Me.Opacity = 0.5
                ' The calling form is dimmed to half opacity while the nested manager is open and
                ' restored after the modal dialog returns. The nested form is placed 50 pixels
                ' down and right of this one.
                Dim frm As New frmManageModellingSet(sis, 4)
                frm.Location = offsetPostion(50)
                frm.StartPosition = FormStartPosition.Manual
                frm.ShowDialog()
                Me.Opacity = 1

            Case 4 'NamedPeriod

                If lv.SelectedItems.Count = 0 Then
                    MsgBox("No table selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New FormNamedPeriod(_setName, _setComment)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.NamedPeriods)

            Case 5 'DeploymentRule

                If lv.SelectedItems.Count = 0 Then
                    MsgBox("No table selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New FormDeploymentRule(sis, _setName, _setComment)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.DeploymentRules)

            Case 2 'Base station Sets

                If lv.SelectedItems.Count = 0 Then
                    MsgBox("No table selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New frmBasesSets(sis, _setName, _setComment)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLv()

            Case 6 'Prioritisation

                If lv.SelectedItems.Count = 0 Then
                    MsgBox("No table selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

                Dim frm As New FormPrioritisation(_setName)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()

                PopulateLvExtended(ModellingSet.Prioritisation)
            Case Else
                MsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MsgBoxStyle.Critical, gvMsgBoxTitle)
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Keeps _setName and _setComment in step with the selection. SubItems(1) is the comment column
    ''' in both list layouts.
    ''' </summary>
    Private Sub lv_ItemSelectionChanged(ByVal sender As Object, ByVal e As ListViewItemSelectionChangedEventArgs) Handles lv.ItemSelectionChanged

        If lv.SelectedItems.Count = 0 Then
            _setName = ""
            _setComment = ""
        Else
            _setName = lv.SelectedItems(0).Text()
            _setComment = lv.SelectedItems(0).SubItems(1).Text()
        End If
    End Sub

    Private Sub lv_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles lv.Resize
        ' Stretches the comment column over the remaining width, so a 425-pixel list with a
        ' 100-pixel first column gives a 300-pixel comment column. The count check skips resizes
        ' that happen before any columns exist.
        If lv.Columns.Count > 0 Then lv.Columns(1).Width = lv.Width - lv.Columns(0).Width - 25
    End Sub

    ''' <summary>
    ''' Third extra button: vehicle class sharing in mode 0, a nested deployment rules manager in
    ''' mode 1, and in mode 2 placing a new station on the map.
    ''' </summary>
    Private Sub cmdExtra3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExtra3.Click
        Dim frm As Form
        Select Case _modellingSet
            Case 0 'RSET
                frm = New FormVehicleClassResourceSharing
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()
            Case 1 'ARS 
                Me.Opacity = 0.5
                frm = New frmManageModellingSet(sis, 5)
                frm.Location = offsetPostion(50)
                frm.StartPosition = FormStartPosition.Manual
                frm.ShowDialog()

                Me.Opacity = 1
            Case 2
                'new station
                Cursor.Current = Cursors.WaitCursor
                ' Disables the form's controls while the GIS waits for a map click, so that no
                ' other action can start in the meantime.
                enableButtons(False)

                'ask for click point of new station
                Dim x As Double, y As Double, z As Double

                ' Sets the prompt text shown for the position request that follows.
                sis.SetStr(GisLink.eComType.ACOMMAND_ENTITY, 0, "_ArgPrompt$", "Enter station location")
                Dim iRet As Integer = sis.GetPosEx(x, y, z)

                Cursor.Current = Cursors.Default

                ' Only a return value of 3 from GetPosEx leads to the new-station form; any other
                ' value just re-enables the controls.
                If iRet = 3 Then

                    frm = New FormNewStation(x, y)
                    frm.StartPosition = FormStartPosition.CenterParent
                    ' The map is refreshed only if the new-station form returns OK.
                    If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                        refreshtblBases(x, y)
                    End If
                End If
                enableButtons(True)
            Case Else
                MsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Select

    End Sub

    ''' <summary>
    ''' Fourth extra button, used only in mode 0, opens the vehicle-incident mapping form while this
    ''' manager is dimmed.
    ''' </summary>
    Private Sub cmdExtra4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExtra4.Click
        Select Case _modellingSet
            Case 0 'RSET
                Me.Opacity = 0.5
                Dim frm = New FormVehicleIncidentMapping(sis)
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()
                Me.Opacity = 1
            Case Else
                MsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Select
    End Sub

    ''' <summary>
    ''' Fifth extra button, used only in mode 0, opens a nested manager in prioritisation mode 6.
    ''' </summary>
    Private Sub cmdExtra5_Click(sender As Object, e As EventArgs) Handles cmdExtra5.Click
        Select Case _modellingSet
            Case 0 'RSET
                Me.Opacity = 0.5
                Dim frm = New frmManageModellingSet(sis, 6)
                frm.Location = offsetPostion(50)
                frm.StartPosition = FormStartPosition.Manual
                frm.ShowDialog()
                Me.Opacity = 1
            Case Else
                MsgBox("Modelling Set option (" & _modellingSet & ") not recognised", MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Select
    End Sub

    ''' <summary>
    ''' Returns this form's location shifted by offset on both axes, so a form at (200, 150) with
    ''' offset 50 gives (250, 200). Callers use it with a manual start position so that nested
    ''' managers open cascaded.
    ''' </summary>
    Private Function offsetPostion(offset As Integer) As Point
        Return New Point With {.X = Me.Location.X + offset, .Y = Me.Location.Y + offset}
    End Function


    ''' <summary>
    ''' Turns the fixed controls and the visible extra buttons 1 to 4 on or off together; hidden
    ''' buttons keep their state.
    ''' </summary>
    Private Sub enableButtons(ByVal enable As Boolean)
        cmdCreateTable.Enabled = enable
        cmdDeleteTable.Enabled = enable
        cmdClose.Enabled = enable
        lv.Enabled = enable
        If cmdExtra.Visible = True Then cmdExtra.Enabled = enable
        If cmdExtra2.Visible = True Then cmdExtra2.Enabled = enable
        If cmdExtra3.Visible = True Then cmdExtra3.Enabled = enable
        If cmdExtra4.Visible = True Then cmdExtra4.Enabled = enable


        ' Lets pending messages run so that the changed state is painted at once, before GetPosEx
        ' takes over in the new-station flow.
        Application.DoEvents()
    End Sub

    'for when we have added a new station at a given x,y
    Private Sub refreshtblBases(x As Double, y As Double)
        ' Marks the new station on the map and reloads the station data. The view's _bRedraw& flag
        ' is set to -1 first, and the current overlay count then serves as the id of a temporary
        ' internal overlay.
        sisLib.sisSetInt(sis, GisLink.eComType.AVIEW_VIEW, 0, "_bRedraw&", -1)

        ' Get ID of the Internal Overlay holding the highlighted entities
        Dim iOverlayID As Integer = sis.GetInt(GisLink.eComType.AVIEW_VIEW, 0, "_nOverlay&")

        'create internal overlay
        sis.CreateInternalOverlay("new station", iOverlayID)

        ' Set point scale, pen and brush for internal overlay
        sisLib.sisSetFlt(sis, GisLink.eComType.AOVERLAY_OVERLAY, iOverlayID, "GPointScaleOverride#", gvViewGPointScale)
        ' The pen and brush are set on the temporary overlay before it becomes the default
        ' overlay, so the point created next lands in it with that style.
        sisLib.sisSetStr(sis, GisLink.eComType.AOVERLAY_OVERLAY, iOverlayID, "_pen$", "Black")
        sisLib.sisSetStr(sis, GisLink.eComType.AOVERLAY_OVERLAY, iOverlayID, "_brush$", "Red")

        'make the internal overlay the default overlay
        sis.SetInt(GisLink.eComType.AVIEW_VIEW, 0, "_nDefaultOverlay&", iOverlayID)

        ' Draws a circle at the station position, redraws so it shows, then removes the temporary
        ' overlay.
        sis.CreatePoint(x, y, 0, "Circle", 0, 1)
        sis.Redraw(1)
        sis.RemoveOverlay(iOverlayID)

        Dim iOverlayNumber As Integer
        ' The overlay count is read again after the removal, so the loop covers only the overlays
        ' that remain.
        iOverlayNumber = sis.GetInt(GisLink.eComType.AVIEW_VIEW, 0, "_nOverlay&")
        Dim refreshed As Boolean = False

        Dim displayScale As Double = sis.GetFlt(GisLink.eComType.AVIEW_VIEW, 0, "_displayScale#")
        ' For each overlay, a point dataset whose table list contains tblBases is refreshed, and
        ' the view is made to cover a 2 by 2 unit box around the new point at the current display
        ' scale.
        For nCount As Integer = 0 To iOverlayNumber - 1
            ' Any overlay that throws while being queried is skipped and the loop carries on.
            Try
                Dim nDSID As Integer = sis.GetInt(GisLink.eComType.AOVERLAY_OVERLAY, nCount, "_nDataset&")
                Dim overlayClass As String = sis.GetStr(GisLink.eComType.ADATASET_DATASET, nDSID, "_class$")
                If overlayClass = "ADbePointDts" Then
                    'if it is a station dataset then refresh it and reposition
                    If sis.GetStr(GisLink.eComType.ADATASET_DATASET, nDSID, "_tables$").Contains("tblBases") = True Then
                        sis.RefreshDataset(nDSID)
                        sis.EnsureOpenWithin(x - 1, y - 1, 0, x + 1, y + 1, 0, displayScale)
                        refreshed = True
                    End If
                End If
            Catch ex As Exception

            End Try
        Next

        ' The view is regenerated once at the end, and only if at least one station dataset was
        ' refreshed.
        If refreshed = True Then
            sis.DoCommand("AComRegenView")
        End If
    End Sub

End Class
