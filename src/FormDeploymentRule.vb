' A Windows Forms dialog for creating a new deployment rule set or editing a stored one by name,
' with the rule elements held in a grid whose drop-down columns are filled from an Access database
' through OleDb. The constructor restores the window position, size and column widths from a
' profile string, and FormClosing writes them back. Load chooses create or edit mode and fills the
' incident-column combo. Selecting a column in that combo fills the incident-type list and enables
' the grid. Create/Save and Test each rebuild a DeploymentRule from the grid rows, then either
' insert it or run it against a filtered view of incidents.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Text


Public Class FormDeploymentRule
    ''' <summary>
    ''' Holds a cell's current text just before FormWildCard is shown with this form passed in; when
    ''' that dialog returns OK, the buffer's value is taken as the new entry.
    ''' </summary>
    Public xferBuffer As String = ""
    Dim _name As String = ""
    Dim _comment As String = ""
    Dim _incidentColumn As String = ""
    ''' <summary>
    ''' Stays -1 in create mode. In edit mode it holds the pk of the loaded set, and both the
    ''' incident-type and property-type lists use it to add values already stored in
    ''' tblDeploymentRuleElements.
    ''' </summary>
    Dim _loadedKey As Integer = -1
    ''' <summary>
    ''' Backing lists for the grid's combo columns. The incident-type and property-type lists also
    ''' gain any values returned by the wildcard dialog.
    ''' </summary>
    Dim _incidentTypes As New ArrayList
    Dim _propertyTypes As New ArrayList
    Dim _namedPeriods As New ArrayList
    Dim _applianceClasses As New ArrayList
    ''' <summary>
    ''' Set only by SizeChanged and ColumnWidthChanged, so moving the form without resizing anything
    ''' is not persisted on close.
    ''' </summary>
    Dim _resized As Boolean = False
    Dim _sis As Talbenor.SIS.GisLink.Library.MapModeller

    Public Sub New(sis As Talbenor.SIS.GisLink.Library.MapModeller, _
                   Optional ruleName As String = "", Optional ruleComment As String = "")

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _name = ruleName
        _comment = ruleComment
        _sis = sis
        Me.StartPosition = FormStartPosition.CenterScreen
        ' The profile string is "X,Y,Width,Height,col0,col1,...". For example,
        ' "120,80,900,500,150,200" places the form at (120,80), sizes it 900x500, and sets the
        ' first two grid columns to 150 and 200.
        Dim formData As String = sisGetProfileStr(_sis, "WorkloadModeller::FormParas::DeploymentRule$", "")
        If formData <> "" Then
            Dim fields() As String = formData.Split(New Char() {","c})
            If fields.GetUpperBound(0) >= 1 Then
                Dim pnt As New Drawing.Point
                ' Fields are converted to integers implicitly, so a non-numeric field raises an
                ' exception inside the constructor.
                pnt.X = fields(0)
                pnt.Y = fields(1)
                Dim r As Rectangle = Screen.PrimaryScreen.Bounds
                ' A saved point at or past the right or bottom edge of the primary screen, such as
                ' one left over from a second monitor, is replaced by (100,100).
                If pnt.X >= r.Right Or pnt.Y >= r.Bottom Then
                    pnt.X = 100
                    pnt.Y = 100
                End If
                Me.Location = pnt
                Me.StartPosition = FormStartPosition.Manual
            End If
            If fields.GetUpperBound(0) >= 3 Then
                Me.Width = fields(2)
                Me.Height = fields(3)
            End If
            If fields.GetUpperBound(0) > 3 Then
                ' Field i+4 sets the width of column i. With seven fields, columns 0 to 2 are set.
                For i As Integer = 0 To fields.GetUpperBound(0) - 4
                    DataGridViewElements.Columns(i).Width = fields(i + 4)
                Next
            End If
        End If
    End Sub

    Private Sub FormDeploymentRule_FormClosing(sender As System.Object, _
                                               e As System.Windows.Forms.FormClosingEventArgs) _
                                           Handles Me.FormClosing
        If _resized = True Then
            Dim sb As New StringBuilder(String.Format("{0},{1},{2},{3}", _
                    Me.Location.X, Me.Location.Y, Me.Size.Width, Me.Size.Height))
            ' Column widths are appended in grid order, which matches the order the constructor
            ' reads them back.
            For Each col As Windows.Forms.DataGridViewColumn In DataGridViewElements.Columns
                sb.Append(",")
                sb.Append(col.Width.ToString)
            Next
            sisSetProfileStr(_sis, "WorkloadModeller::FormParas::DeploymentRule$", _
                                     sb.ToString)
        End If
    End Sub

    Private Sub FormDeploymentRule_Load(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) Handles MyBase.Load
        ' With no database open, the form reports it and closes before any query runs.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
        Else
            If _name <> "" Then
                ' The rule is built from the name and the grid. Its incidentField and pk must be
                ' copied before populateIncidentColumnCombo, so that the stored column gets
                ' preselected and its persisted incident types get merged in.
                Dim ruleList As New DeploymentRule(_name, DataGridViewElements)
                _incidentColumn = ruleList.incidentField
                _loadedKey = ruleList.pk
                Me.Text = "Edit a Deployment Rule set"
                TextBoxName.Text = _name
                TextBoxName.Enabled = False
                TextBoxComment.Text = _comment
                ButtonCreate.Text = "Save"
                populateIncidentColumnCombo()
                ' In edit mode the incident column is fixed. In create mode it stays selectable
                ' only until RowsAdded locks it.
                ComboBoxIncidentColumn.Enabled = False
            Else
                Me.Text = "Create a Deployment Rule set"
                TextBoxName.Enabled = True
                _loadedKey = -1
                populateIncidentColumnCombo()
                ComboBoxIncidentColumn.Enabled = True
            End If
            ' Runs after _loadedKey is set in both branches, so property types from the stored set
            ' are merged into the list.
            populateDgCombos()
        End If
    End Sub
    Private Sub ButtonClose_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub ButtonCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                    Handles ButtonCreate.Click
        ' Saving a grid that loads deletes the stored entry with this name, then writes the grid
        ' as a new entry.
        If _name <> "" Then
            Dim ruleList As New DeploymentRule("", Nothing)
            ' TextBoxName is disabled in edit mode, so this is still the loaded name and the
            ' delete below removes the entry being edited.
            ruleList.Name = TextBoxName.Text
            ruleList.Comment = TextBoxComment.Text
            ruleList.incidentField = _incidentColumn
            Dim complete As Boolean = True
            ' The complete flag is filled but not consulted here, so grids with incomplete rows
            ' are saved anyway.
            If ruleList.loadFromGrid(DataGridViewElements, complete) Then
                deleteModellingSetEntityByName(ModellingSet.DeploymentRules, ruleList.Name)
                ' If the insert returns False, the form stays open with the earlier entry already
                ' deleted.
                If ruleList.InsertIntoDatabase Then Me.Close()
            End If
        Else
            ' Names that are empty or only whitespace are rejected before the database is queried.
            If String.IsNullOrWhiteSpace(TextBoxName.Text) Then
                topMostMsgBox("No name entered", MessageBoxButtons.OK, _
                               MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Else
                Dim names As New ArrayList
                PopulateArrayListFromDatabase(names, _
                         "SELECT entName FROM tblDeploymentRules")
                ' New names are checked against every stored deployment rule name to avoid
                ' creating a duplicate entry.
                If IsInArrayList(names, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", _
                      MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Else
                    Dim ruleList As New DeploymentRule("", Nothing)
                    ruleList.Name = TextBoxName.Text
                    ruleList.Comment = TextBoxComment.Text
                    ruleList.incidentField = _incidentColumn
                    Dim complete As Boolean = True
                    'if the user [wants to] create a blank set then he can edit it and save it later
                    If ruleList.loadFromGrid(DataGridViewElements, complete) AndAlso _
                       ruleList.InsertIntoDatabase Then Me.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the text columns of tblIncidents and preselects the stored column, or
    ''' IncidentTypeOriginal when none is stored, matching case-insensitively. Setting SelectedIndex
    ''' fires SelectedIndexChanged, which loads the incident types. If no column matches, nothing is
    ''' selected and no types are loaded.
    ''' </summary>
    Private Sub populateIncidentColumnCombo()
        ComboBoxIncidentColumn.Items.Clear()
        Dim columnNames As List(Of String) = getListOfAccessTextColumns("tblIncidents")
        Dim selectedIndex As Integer = -1

        Dim requiredColumn As String = _incidentColumn
        If requiredColumn = "" Then requiredColumn = "IncidentTypeOriginal"
        Dim index As Integer = 0
        For Each columnName As String In columnNames
            ComboBoxIncidentColumn.Items.Add(columnName)
            If columnName.ToUpper = requiredColumn.ToUpper Then
                selectedIndex = index
            End If
            index += 1
        Next
        If selectedIndex <> -1 Then ComboBoxIncidentColumn.SelectedIndex = selectedIndex
    End Sub

    Private Sub ComboBoxIncidentColumn_SelectedIndexChanged(ByVal sender As System.Object, _
                                                            ByVal e As System.EventArgs) _
                             Handles ComboBoxIncidentColumn.SelectedIndexChanged
        ' With nothing selected, the grid is disabled so no elements can be entered without an
        ' incident column.
        If ComboBoxIncidentColumn.SelectedIndex = -1 Then
            _incidentColumn = ""
            DataGridViewElements.Enabled = False
        Else
            _incidentColumn = ComboBoxIncidentColumn.Items(ComboBoxIncidentColumn.SelectedIndex).ToString
            Dim sql As String = ""
            ' The two incident-type columns have their own lookup tables. Any other text column
            ' draws its choices from the distinct values in tblIncidents. The column name comes
            ' from the schema list, not from typed input.
            Select Case _incidentColumn.ToUpper
                Case "INCIDENTTYPEORIGINAL"
                    sql = "SELECT IncidentType FROM tblIncidentTypeOriginal ORDER BY IncidentType"
                Case "INCIDENTTYPEACTUAL"
                    sql = "SELECT IncidentType FROM tblIncidentTypeActual ORDER BY IncidentType"
                Case Else
                    sql = String.Format("SELECT DISTINCT {0} FROM tblIncidents ORDER BY {0}", _incidentColumn)
            End Select

            PopulateArrayListFromDatabase(_incidentTypes, sql)
            'add any persisted incident types that might not exist in the incident specifics
            If _loadedKey <> -1 Then
                Dim persistedIncTypes As New ArrayList
                PopulateArrayListFromDatabase(persistedIncTypes, _
                 String.Format("SELECT incidentType FROM tblDeploymentRuleElements WHERE entPK={0}", _
                    _loadedKey))
                For Each s As String In persistedIncTypes
                    If Not IsInArrayList(_incidentTypes, s) Then
                        _incidentTypes.Add(s)
                    End If
                Next
            End If
            ' Sorting happens after the merge, so persisted extras sit in order with the rest.
            _incidentTypes.Sort()
            cbIncidentType.Items.Clear()
            For Each s As String In _incidentTypes
                cbIncidentType.Items.Add(s)
            Next
            DataGridViewElements.Enabled = True
        End If
    End Sub

    Private Function getListOfAccessTextColumns(tableName As String) As List(Of String)
        Dim rList As New List(Of String)
        ' The shared connection is created and opened on demand and left open for later callers.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        ' GetSchema("Columns") returns the columns of every table. Rows are filtered by table
        ' name, compared case-insensitively, and by the OleDb WChar type, which marks Access text
        ' columns.
        Dim schemaTable As DataTable = gvAccessCn.GetSchema("Columns")
        For rowCount As Integer = 0 To schemaTable.Rows.Count - 1
            If UCase(schemaTable.Rows(rowCount)("TABLE_NAME")) = tableName.ToUpper AndAlso _
               schemaTable.Rows(rowCount)("DATA_TYPE") = OleDbType.WChar Then 'text column
                Dim columnName As String = schemaTable.Rows(rowCount)("COLUMN_NAME")
                Select Case columnName.ToUpper
                    ' PropertyType has its own grid column, so it is kept out of the
                    ' incident-column choices.
                    Case "PROPERTYTYPE" 'omit property type since a dedicated DG column is provided
                    Case Else
                        rList.Add(columnName)
                End Select
            End If
        Next
        Return rList
    End Function

    Private Sub populateDgCombos()
        PopulateArrayListFromDatabase(_propertyTypes, _
                    "SELECT DISTINCT PropertyType FROM tblIncidents ORDER BY PropertyType")
        ' Same merge as for incident types: property types referenced by the loaded set are kept
        ' selectable even if no incident uses them now.
        If _loadedKey <> -1 Then
            Dim persistedPropTypes As New ArrayList
            PopulateArrayListFromDatabase(persistedPropTypes, _
             String.Format("SELECT propertyType FROM tblDeploymentRuleElements WHERE entPK={0}", _
                _loadedKey))
            For Each s As String In persistedPropTypes
                If Not IsInArrayList(_propertyTypes, s) Then
                    _propertyTypes.Add(s)
                End If
            Next
        End If
        _propertyTypes.Sort()
        cbPropertyType.Items.Clear()
        For Each s As String In _propertyTypes
            cbPropertyType.Items.Add(s)
        Next

        PopulateArrayListFromDatabase(_namedPeriods, "SELECT entName FROM tblNamedPeriods ORDER BY entName")
        cbNamedPeriod.Items.Clear()
        For Each s As String In _namedPeriods
            cbNamedPeriod.Items.Add(s)
        Next

        PopulateArrayListFromDatabase(_applianceClasses, _
                "SELECT VehicleClass FROM tblVehicleClasses WHERE VehicleClassPk>0 " & _
                "ORDER BY VehicleClass")
        cbApplianceClass.Items.Clear()
        ' The two fixed choices always come first, ahead of the vehicle classes with
        ' VehicleClassPk greater than 0.
        cbApplianceClass.Items.Add("any applicable")
        cbApplianceClass.Items.Add("general purpose")
        For Each s As String In _applianceClasses
            cbApplianceClass.Items.Add(s)
        Next
    End Sub

    Private Sub DataGridViewElements_CellClick(sender As Object, _
         e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewElements.CellClick
        If e.RowIndex = -1 Then Exit Sub
        Dim dlg As FormWildCard
        ' Column 1 holds incident types and column 3 holds property types. Clicking either one
        ' opens the wildcard dialog seeded with the cell's current value.
        If e.ColumnIndex = 1 Then 'incident type
            xferBuffer = DataGridViewElements.Rows(e.RowIndex).Cells("cbIncidentType").Value
            dlg = New FormWildCard(Me)
            dlg.StartPosition = FormStartPosition.CenterParent
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                _incidentTypes.Add(xferBuffer)
                _incidentTypes.Sort()
                ' The combo items are refreshed before the cell is assigned, because a combo cell
                ' whose value is not among its items raises DataError. The new value is added
                ' without a duplicate check, so repeating a pattern lists it twice.
                cbIncidentType.Items.Clear()
                For Each s As String In _incidentTypes
                    cbIncidentType.Items.Add(s)
                Next
                DataGridViewElements.Rows(e.RowIndex).Cells("cbIncidentType").Value = xferBuffer
            End If
        End If
        If e.ColumnIndex = 3 Then 'property type
            xferBuffer = DataGridViewElements.Rows(e.RowIndex).Cells("cbPropertyType").Value
            dlg = New FormWildCard(Me)
            dlg.StartPosition = FormStartPosition.CenterParent
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                _propertyTypes.Add(xferBuffer)
                _propertyTypes.Sort()
                cbPropertyType.Items.Clear()
                For Each s As String In _propertyTypes
                    cbPropertyType.Items.Add(s)
                Next
                DataGridViewElements.Rows(e.RowIndex).Cells("cbPropertyType").Value = xferBuffer
            End If
        End If
    End Sub

    Private Sub DataGridViewElements_ColumnWidthChanged(sender As Object, _
            e As System.Windows.Forms.DataGridViewColumnEventArgs) _
            Handles DataGridViewElements.ColumnWidthChanged
        _resized = True
    End Sub

    ''' <summary>
    ''' An empty handler stops the grid from showing its default error dialog when a cell value does
    ''' not fit its column.
    ''' </summary>
    Private Sub DataGridViewElements_DataError(sender As System.Object, _
                e As System.Windows.Forms.DataGridViewDataErrorEventArgs) _
            Handles DataGridViewElements.DataError

    End Sub

    Private Sub DataGridViewElements_DefaultValuesNeeded(sender As System.Object, _
            e As System.Windows.Forms.DataGridViewRowEventArgs) _
            Handles DataGridViewElements.DefaultValuesNeeded
        ' Each new row starts with one appliance, which also satisfies the check in
        ' CellValueChanged.
        e.Row.Cells("textNumberAppliances").Value = "1"
    End Sub

    Private Sub DataGridViewElements_RowsAdded(sender As System.Object, _
                  e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) _
              Handles DataGridViewElements.RowsAdded
        ' Once the grid holds two or more rows, the incident column can no longer be changed, even
        ' in create mode.
        If DataGridViewElements.Rows.Count >= 2 Then ComboBoxIncidentColumn.Enabled = False
    End Sub

    Private Sub FormDeploymentRule_SizeChanged(sender As Object, e As System.EventArgs) _
                                Handles Me.SizeChanged
        _resized = True
    End Sub

    Private Sub DataGridViewElements_CellValueChanged(sender As System.Object, _
             e As System.Windows.Forms.DataGridViewCellEventArgs) _
         Handles DataGridViewElements.CellValueChanged
        If e.RowIndex = -1 Then Exit Sub 'it's the headers
        ' Column 6 is the appliance count. One to three digits are accepted, so "12" stays while
        ' "1000" or "x" becomes "1". Resetting to "1" fires this handler again, and that value
        ' passes.
        If e.ColumnIndex <> 6 Then Exit Sub 'not number of appliances
        Dim cellValue As String = DataGridViewElements.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        If Not Regex.IsMatch(cellValue, "^\d{1,3}$") Then
            DataGridViewElements.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "1"
        End If
    End Sub

    Private Sub ButtonTest_Click(sender As Object, e As EventArgs) Handles ButtonTest.Click
        Dim ruleList As New DeploymentRule("", Nothing)
        Dim complete As Boolean = True
        If ruleList.loadFromGrid(DataGridViewElements, complete) Then
            ' OrElse means the question is asked only when loadFromGrid reports the rules as
            ' incomplete. Any answer other than No goes on with the test.
            If complete OrElse _
            topMostMsgBox(String.Format("The rules defined in the grid are not complete{0}" & _
                        "{0}Do you want to test them anyway", vbCrLf), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) <> MsgBoxResult.No Then
                ' The incident field is read from the combo rather than from _incidentColumn, so
                ' the test uses whatever column is currently shown.
                ruleList.incidentField = ComboBoxIncidentColumn.Items( _
                                                 ComboBoxIncidentColumn.SelectedIndex).ToString()
                'first generate a view of the incidents which we want to test
                Dim viewName As String = CreateFilteredView(_sis, _
                   "tblIncidentApplianceAssociation", False, "")
                If viewName <> "" Then
                    Dim nIncidents As Long = CountRecords(viewName)
                    If nIncidents > 0 Then
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        Dim reportString As String = Nothing
                        Dim nPass As Integer = 0
                        Dim nTested As Integer = 0
                        ' A True result means every incident in the view is covered. Otherwise
                        ' reportString and the counts go to frmResults.
                        If ruleList.TestCoverage(viewName, reportString, nPass, nTested) Then
                            System.Windows.Forms.Cursor.Current = Cursors.Default
                            topMostMsgBox(String.Format( _
                                  "All {0} incidents are covered by these rules", nIncidents), _
                            MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
                        Else
                            ResultsType = 6
                            Dim frm As New frmResults(_sis, reportString, _
                               String.Format("{0} of {1} ({2:0.0}%) incidents covered", _
                              nTested, nIncidents, (nTested / nIncidents * 100)))
                            frm.StartPosition = FormStartPosition.CenterParent
                            System.Windows.Forms.Cursor.Current = Cursors.Default
                            frm.ShowDialog()
                        End If
                    Else
                        topMostMsgBox("No incidents pass the current filters", _
                             MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    End If
                    ' The temporary view is dropped whether or not it held incidents. This runs
                    ' only when the view was actually created.
                    Dim sql As String = "DROP VIEW " & viewName
                    Dim Success As Boolean = True
                    ExecuteSql(sql, Success, 0)
                End If
            End If
        End If
    End Sub
End Class
