''' <summary>
''' Lets the user create a new resource set, or edit an existing one, as a grid of vehicle rows that
''' is saved as its own database table named tblRST_ plus the entered name, with an entry in
''' tblResourceSetTables. The constructor restores the window position, size and column widths saved
''' when the form last closed. Load fills the grid's drop-down lists from lookup tables and, when
''' editing, reloads the stored rows and flags ones that break the current dual staffing rules.
''' Saving checks the name and every row, rebuilds the table with one record per vehicle, and then
''' records the set and writes an audit line. The CellValueChanged handler keeps the Shift column in
''' line with the dual staffing rules while the user edits.
''' </summary>
Public Class frmResourceSets

    ' Purpose : Create a Resource Set
    Dim RSTables As New ArrayList
    ''' <summary>
    ''' Desktop handle passed in by the caller; used only to read and write the saved form layout in
    ''' the profile.
    ''' </summary>
    Private sis As SIS.GisLink.Library.MapModeller
    ''' <summary>
    ''' Name of the set being edited, without the tblRST_ prefix; empty means the form is creating a
    ''' new set, and this choice drives the caption, the Save button and drop-before-create on save.
    ''' </summary>
    Private _editSet As String = ""
    Private _editSetComment As String = ""
    ''' <summary>
    ''' Source of the isDualStaffed check used by validation, loading and the grid edit handler.
    ''' </summary>
    Private _vehicleClasses As listOfVehicleClasses

    ' Keep track of whether the form has been resized 
    Private _resized As Boolean = False

    Public Sub New(ByVal sisDesktop As SIS.GisLink.Library.MapModeller, Optional ByVal resourceSet As String = "", Optional ByVal resourceComment As String = "")

        InitializeComponent()

        sis = sisDesktop
        _editSet = resourceSet
        _editSetComment = resourceComment
        _vehicleClasses = New listOfVehicleClasses

        ' The profile string holds X,Y,Width,Height followed by one width per grid column, as
        ' written by FormClosing.
        Dim formParas As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::FormParas::ResourceSet$", "")
        If formParas <> "" Then
            Dim paras As String() = formParas.Split(","c)
            ' Two values are enough to restore position; size and column widths are applied only
            ' if more values are present.
            If paras.GetUpperBound(0) >= 1 Then

                Dim position As New System.Drawing.Point
                position.X = CInt(paras(0))
                position.Y = CInt(paras(1))

                Dim screenBounds As Rectangle = Screen.PrimaryScreen.Bounds
                ' A position saved on a screen that is no longer there would open the form out of
                ' sight, so it falls back to 100,100.
                If position.X >= screenBounds.Right Or position.Y >= screenBounds.Bottom Then
                    position.X = 100
                    position.Y = 100
                End If

                Me.Location = position
                ' Manual start position is needed, otherwise the form ignores Location and uses
                ' its designer default.
                Me.StartPosition = FormStartPosition.Manual

            End If

            If paras.GetUpperBound(0) >= 3 Then

                Me.Width = CInt(paras(2))
                Me.Height = CInt(paras(3))

            End If

            If paras.GetUpperBound(0) > 3 Then
                Dim CI As Integer

                ' Column widths start at the fifth value: for "120,80,900,400,150,100" the upper
                ' bound is 5, so CI runs 0 to 1 and sets column 0 to 150 and column 1 to 100.
                For CI = 0 To paras.GetUpperBound(0) - 4
                    Me.dg.Columns(CI).Width = CInt(paras(CI + 4))
                Next CI

            End If
        End If

    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmResourceSets_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Layout is saved only after the size or a column width has changed, so just moving the
        ' form leaves the stored profile as it was.
        If _resized = True Then
            Dim formParas As Text.StringBuilder = New Text.StringBuilder(String.Format("{0},{1},{2},{3}", Me.Location.X, Me.Location.Y, Me.Size.Width, Me.Size.Height))

            For Each column As DataGridViewColumn In dg.Columns
                formParas.Append(",")
                formParas.Append(column.Width.ToString)
            Next

            sisLib.sisSetProfileStr(sis, "WorkloadModeller::FormParas::ResourceSet$", formParas.ToString)
        End If
    End Sub

    Private Sub frmResourceSets_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without an open database none of the lookups or the save can run, so the form closes at
        ' once.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        ' The blank flag is True only for Station and Prioritisation, so those two can be left
        ' empty while Vehicle and Shift must get a value.
        FillComboValues("tblVehicleClasses", "VehicleClass", dg, "Vehicle", False)
        FillComboValues("tblBases", "BaseId", dg, "Station", True)
        FillComboValues("tblShiftSystems", "ShiftName", dg, "Shift", False)
        FillComboValues("tblPrioritisationRules", "entName", dg, "Prioritisation", True)

        ' Edit mode locks the name, because the table name comes from it and the existing table is
        ' replaced on save.
        If _editSet <> "" Then
            Me.Text = "Edit a Resource Set"
            Me.txtTableName.Text = _editSet
            Me.txtTableName.Enabled = False

            Me.txtComment.Text = _editSetComment

            cmdCreateRSSet.Text = "Save"

            LoadApplianceData()
        End If

        Me.TopMost = True
        Me.BringToFront()
    End Sub

    Private Sub FillComboValues(ByVal TableName As String, ByVal ColumnName As String, ByVal dg As DataGridView, ByVal dgColName As String, ByVal AllowBlank As Boolean)

        Dim sql As String = ""
        ' Bases are limited to those not over the border and with coordinates, and vehicle classes
        ' to those with a positive key; other tables list every value.
        If UCase(TableName) = "TBLBASES" Then
            sql = "SELECT " & ColumnName & " FROM " & TableName & " WHERE OverBorder=0 AND Easting IS NOT NULL AND Northing IS NOT NULL ORDER BY " & ColumnName
        ElseIf UCase(TableName) = "TBLVEHICLECLASSES" Then
            sql = "SELECT " & ColumnName & " FROM " & TableName & " WHERE VehicleClassPk > 0 " & "ORDER BY " & ColumnName

        Else

            sql = "SELECT " & ColumnName & " FROM " & TableName & " ORDER BY " & ColumnName
        End If

        Dim NewValueList As System.Windows.Forms.DataGridViewComboBoxColumn

        ' The shared connection is created and opened on demand and is left open afterwards for
        ' later use.
        If gvAccessCn Is Nothing Then gvAccessCn = New System.Data.OleDb.OleDbConnection

        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        Dim cboAccessCm As OleDb.OleDbCommand
        Dim cboAccessRd As OleDb.OleDbDataReader
        Try
            cboAccessCm = New OleDb.OleDbCommand(sql, gvAccessCn)
            cboAccessRd = cboAccessCm.ExecuteReader
        Catch e As Exception
            MsgBox("Error getting list of " & ColumnName & " from " & TableName & vbCrLf & e.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Exit Sub
        End Try

        ' The grid column must already be a combo box column with this name; values are appended
        ' to any items it already holds.
        NewValueList = CType(dg.Columns.Item(dgColName), DataGridViewComboBoxColumn)

        ' A blank first entry lets the user clear a cell that was set.
        If AllowBlank Then NewValueList.Items.Add("")

        Do While cboAccessRd.Read

            NewValueList.Items.Add(cboAccessRd(0))

        Loop

        cboAccessRd.Close()
        cboAccessCm.Dispose()

    End Sub

    Private Sub cmdCreateRSSet_Click(sender As System.Object, e As System.EventArgs) Handles cmdCreateRSSet.Click

        Dim TableName As String = txtTableName.Text

        ' The check runs on the bare name before the tblRST_ prefix is added.
        If TableNameOk(TableName) = False Then
            MsgBox("Table name is not valid" & vbCrLf & "(Can contain alphanumeric and _ characters only)", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        Else
            TableName = "tblRST_" & TableName
        End If

        ' The duplicate check only applies to a new set; in edit mode the same name is expected to
        ' exist.
        GetArrayListOfRSTTables(RSTables)

        If _editSet = "" Then
            Dim tableExists As Boolean = False
            Dim vTbl As String
            For Each vTbl In RSTables
                If UCase(vTbl) = UCase(txtTableName.Text) Then tableExists = True
            Next

            If tableExists Then
                MsgBox("Table already exists", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If
        End If

        If RSValuesAreValid() Then

            Dim RecsAdded As Integer = 0

            Dim endMsg As String

            If _editSet <> "" Then
                ' The stored table is dropped and rebuilt from the grid instead of updated row by
                ' row.
                ExecuteSql("DROP TABLE " & TableName, False, 0)
            End If

            Dim success As Boolean = True
            Dim sql As Text.StringBuilder


            ' VehicleId is an AutoNumber, so every inserted record becomes its own vehicle; if the
            ' table cannot be created nothing more is done.
            If ExecuteSql("CREATE TABLE " & TableName & " (VehicleId COUNTER, VehicleClass INTEGER, ShiftSystem LONG, StaffSystem LONG, BaseId TEXT(255), SelectionOrder INTEGER, Prioritisation LONG)", True, 0) Then

                ' The last grid row is the empty new-row placeholder, so it is skipped.
                For iRow As Integer = 0 To dg.Rows.Count - 2

                    Dim vehicleClass As Integer = 0
                    Dim shiftSystem As Long = 0
                    Dim staffSystem As Long = 0
                    Dim station As String = ""
                    ' A blank Number counts as one vehicle.
                    Dim number As Integer = 1
                    Dim prioritisation As Long = 0

                    If Not IsNothing(dg.Rows(iRow).Cells("Number").Value) Then
                        number = CInt(dg.Rows(iRow).Cells("Number").Value)
                    End If
                    If Not IsNothing(dg.Rows(iRow).Cells("Vehicle").Value) Then
                        ' The grid shows display names; each one is turned into its key by looking
                        ' it up in the matching table.
                        vehicleClass = CInt(getStrValue("tblVehicleClasses", "VehicleClass", CStr(dg.Rows(iRow).Cells("Vehicle").Value), "VehicleClassPk"))
                    End If
                    If Not IsNothing(dg.Rows(iRow).Cells("Shift").Value) Then
                        shiftSystem = CLng(getStrValue("tblShiftSystems", "ShiftName", CStr(dg.Rows(iRow).Cells("Shift").Value), "ShiftId"))
                    End If
                    If Not IsNothing(dg.Rows(iRow).Cells("Staffing").Value) Then
                        staffSystem = CLng(getStrValue("tblStaffingSystems", "Staffing", CStr(dg.Rows(iRow).Cells("Staffing").Value), "StaffingId"))
                    End If
                    If Not IsNothing(dg.Rows(iRow).Cells("Station").Value) Then
                        station = CStr(dg.Rows(iRow).Cells("Station").Value)
                    End If
                    If Not IsNothing(dg.Rows(iRow).Cells("Prioritisation").Value) Then
                        prioritisation = CLng(getStrValue("tblPrioritisationRules", "entName", CStr(dg.Rows(iRow).Cells("Prioritisation").Value), "entPk"))
                    End If

                    sql = New Text.StringBuilder
                    sql.Append("INSERT INTO ")
                    sql.Append(TableName)
                    sql.Append(" (VehicleClass, ShiftSystem")
                    ' Staffing, station and prioritisation are only put in the column list and
                    ' values when set, so unset ones stay NULL in the table.
                    If staffSystem > 0 Then
                        sql.Append(", StaffSystem")
                    End If
                    If station <> "" Then
                        sql.Append(", BaseId")
                    End If
                    If prioritisation > 0 Then
                        sql.Append(", Prioritisation")
                    End If
                    sql.Append(") VALUES (")
                    sql.Append(CStr(vehicleClass))
                    sql.Append(", ")
                    sql.Append(CStr(shiftSystem))
                    If staffSystem > 0 Then
                        sql.Append(", ")
                        sql.Append(CStr(staffSystem))
                    End If
                    If station <> "" Then
                        sql.Append(", '")
                        ' Single quotes are doubled so a station name cannot end the SQL string
                        ' early.
                        sql.Append(station.Replace("'", "''"))
                        sql.Append("'")
                    End If
                    If prioritisation > 0 Then
                        sql.AppendFormat(", {0}", prioritisation)
                    End If
                    sql.Append(")")

                    ' The same INSERT runs Number times: a row with Number 3 gives three records
                    ' and adds 3 to RecsAdded. The first failed insert stops this row's loop and
                    ' marks the save as failed.
                    For rowNo As Integer = 1 To number
                        If ExecuteSql(sql.ToString, True, 0) Then RecsAdded += 1 Else success = False : Exit For
                    Next
                Next
            Else
                Exit Sub
            End If

            If success Then

                If _editSet <> "" Then
                    ' The old register entry is removed first so the set is not listed twice after
                    ' a save.
                    ExecuteSql("DELETE  FROM tblResourceSetTables WHERE TableName='" & TableName & "'", False, 0)
                End If

                Dim sql2 As New System.Text.StringBuilder
                Dim comment As String = txtComment.Text

                If comment <> "" Then
                    ' The 255-character cap is applied before quotes are doubled.
                    If Len(comment) > 255 Then comment = Microsoft.VisualBasic.Left(comment, 255)
                    comment = comment.Replace("'", "''")
                    sql2.Append("INSERT INTO tblResourceSetTables (TableName, Comment) VALUES ('")
                    sql2.Append(TableName)
                    sql2.Append("','")
                    sql2.Append(comment)
                    sql2.Append("')")
                Else
                    sql2.Append("INSERT INTO tblResourceSetTables (TableName) VALUES ('")
                    sql2.Append(TableName)
                    sql2.Append("')")
                End If

                ExecuteSql(sql2.ToString, True, 0)

                Dim createdSaved As String = "Created"
                If _editSet <> "" Then
                    createdSaved = "Saved"
                End If

                ' RecsAdded counts vehicles, not grid rows.
                AuditFileWrite(createdSaved & " RS Table '" & TableName & "' with " & RecsAdded & " rows", True)

                endMsg = createdSaved & " Resource Set (" & RecsAdded & " appliances)"

                MsgBox(endMsg, MsgBoxStyle.Information, gvMsgBoxTitle)
            Else

                'Fail
                ExecuteSql("DROP TABLE " & TableName, False, 0)

            End If
        End If
    End Sub

    Private Function RSValuesAreValid() As Boolean

        RSValuesAreValid = True

        ' The grid always has the new-row placeholder at the end, so Count minus one is the number
        ' of real rows.
        Dim RowCount As Integer = dg.Rows.Count - 1 'account for dummy last row

        Dim lastRow As Integer = RowCount - 1

        If RowCount = 0 Then
            RSValuesAreValid = False
            MsgBox("No resources have been defined", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Function
        End If

        ' Rows are checked in order and the first problem found is reported with a 1-based row
        ' number, then the check stops.
        For Rows As Integer = 0 To lastRow
            If IsNothing(dg.Rows(Rows).Cells("Vehicle").Value) Then
                RSValuesAreValid = False
                MsgBox("Vehicle type not set in row " & Rows + 1, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit For
            ElseIf IsNothing(dg.Rows(Rows).Cells("Shift").Value) Then
                RSValuesAreValid = False
                MsgBox("Shift type not set in row " & Rows + 1, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit For
            Else
                ' Vehicle and shift are read by column position here, so the grid's first two
                ' columns must be Vehicle and Shift.
                Dim vehicleClass As String = CStr(dg.Rows(Rows).Cells(0).Value)
                Dim isDualStaffed As Boolean = _vehicleClasses.isDualStaffed(vehicleClass)
                Dim shiftSystem As String = CStr(dg.Rows(Rows).Cells(1).Value)
                ' A dual staffed vehicle class must use the dual staffing shift, and any other
                ' class must not use it.
                If isDualStaffed And shiftSystem <> gvDualStaffingText Then
                    RSValuesAreValid = False
                    MsgBox("Shift must be " & gvDualStaffingText & " in row " & Rows + 1, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit For
                ElseIf Not isDualStaffed And shiftSystem = gvDualStaffingText Then
                    RSValuesAreValid = False
                    MsgBox("Shift must not be " & gvDualStaffingText & " in row " & Rows + 1, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit For
                End If

                If Not (IsNothing(dg.Rows(Rows).Cells("Number").Value)) Then
                    Try
                        ' Text that is not a number makes CInt throw, and a value below 1 throws
                        ' here; both end in the same message.
                        If CInt(dg.Rows(Rows).Cells("Number").Value) < 1 Then Throw New InvalidConstraintException
                    Catch ex As Exception
                        RSValuesAreValid = False
                        MsgBox("'No of' not valid in row " & Rows + 1, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                        Exit For
                    End Try
                Else
                    ' A blank Number is allowed; the save treats it as 1.
                    Continue For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Fills the grid from the stored table of the set being edited, one grid row per stored
    ''' vehicle, with Number always 1. A set saved with Number 3 therefore comes back as three rows,
    ''' and saving again keeps three vehicles.
    ''' </summary>
    Private Sub LoadApplianceData()

        Dim doShowWarning As Boolean = False

        Dim AccessTbl As String = "tblRST_" & _editSet

        ' Tables without a Prioritisation column are still read; the join and output column are
        ' only added when the column exists.
        Dim hasPrioritisation As Boolean = AccessColumnExists(AccessTbl, "Prioritisation")

        Dim sql As New Text.StringBuilder
        sql.Append("SELECT ")
        sql.Append(AccessTbl)
        sql.Append(".VehicleId, tblVehicleClasses.VehicleClass AS VehicleClass, tblShiftSystems.ShiftName AS ShiftSystem, ")
        sql.Append(AccessTbl)
        sql.Append(".BaseId AS BaseId")
        If hasPrioritisation Then sql.AppendFormat(", tblPrioritisationRules.entName AS Prioritisation")
        ' Access needs each extra join wrapped in parentheses, so an opening bracket is added when
        ' the third join is present.
        sql.Append(" FROM (")
        If hasPrioritisation Then sql.AppendFormat("(")
        sql.Append(AccessTbl)
        ' LEFT JOINs keep rows whose vehicle class or shift no longer exists; those come back as
        ' DBNull and are flagged below.
        sql.Append(" LEFT JOIN tblVehicleClasses On ")
        sql.Append(AccessTbl)
        sql.AppendFormat(".VehicleClass = tblVehicleClasses.VehicleClassPk) LEFT JOIN tblShiftSystems On {0}.ShiftSystem = tblShiftSystems.ShiftId", AccessTbl)
        If hasPrioritisation Then sql.AppendFormat(") LEFT JOIN tblPrioritisationRules On {0}.Prioritisation = tblPrioritisationRules.entPK", AccessTbl)
        sql.AppendFormat(" ORDER BY {0}.VehicleId", AccessTbl)

        If gvAccessCn Is Nothing Then gvAccessCn = New System.Data.OleDb.OleDbConnection

        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        Dim cboAccessCm As OleDb.OleDbCommand
        Dim cboAccessRd As OleDb.OleDbDataReader
        Try
            cboAccessCm = New OleDb.OleDbCommand(sql.ToString, gvAccessCn)
            cboAccessRd = cboAccessCm.ExecuteReader
        Catch e As Exception
            topMostMsgBox("Error getting list of appliances from " & AccessTbl & vbCrLf & e.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            Exit Sub
        End Try


        Dim shiftsMissing As Boolean = False
        Dim vehiclesMissing As Boolean = False
        Do While cboAccessRd.Read

            Dim Row As New System.Windows.Forms.DataGridViewRow

            dg.Rows.Add(Row)

            ' Adding a row keeps the placeholder last, so the new row sits second from the end.
            Dim RowCount As Integer = dg.Rows.Count - 2

            If Not IsDBNull(cboAccessRd("VehicleClass")) Then
                dg.Rows(RowCount).Cells("Vehicle").Value = cboAccessRd("VehicleClass")
            Else
                ' The Vehicle cell is left empty, so validation will stop on this row until a
                ' class is chosen.
                vehiclesMissing = True
            End If
            If IsDBNull(cboAccessRd("BaseId")) Then
                dg.Rows(RowCount).Cells("Station").Value = ""
            Else
                dg.Rows(RowCount).Cells("Station").Value = cboAccessRd("BaseId")
            End If
            dg.Rows(RowCount).Cells("Number").Value = 1

            If hasPrioritisation AndAlso Not IsDBNull(cboAccessRd("Prioritisation")) Then
                dg.Rows(RowCount).Cells("Prioritisation").Value = cboAccessRd("Prioritisation")
            End If

            Dim vehicleClass As String = If(IsDBNull(cboAccessRd("VehicleClass")), "", CStr(cboAccessRd("VehicleClass")))

            If Not IsDBNull(cboAccessRd("ShiftSystem")) Then
                Dim shift As String = CStr(cboAccessRd("ShiftSystem"))
                ' Stored shifts are checked against the current dual staffing rules because the
                ' rules may have changed since the set was saved.
                If _vehicleClasses.isDualStaffed(vehicleClass) Then
                    If shift = gvDualStaffingText Then
                        dg.Rows(RowCount).Cells("Shift").Value = gvDualStaffingText
                    Else
                        doShowWarning = True
                        ' Orange: the class is now dual staffed but the stored shift is not, so
                        ' the old shift is kept for the user to see and fix.
                        dg.Rows(RowCount).Cells("Shift").Value = shift
                        dg.Rows(RowCount).DefaultCellStyle.BackColor = Color.Orange
                    End If
                Else
                    If shift = gvDualStaffingText Then
                        doShowWarning = True
                        ' Yellow: the class is no longer dual staffed, so the dual staffing shift
                        ' is not put in the cell and validation will ask for a shift.
                        dg.Rows(RowCount).DefaultCellStyle.BackColor = Color.Yellow
                    Else
                        dg.Rows(RowCount).Cells("Shift").Value = shift
                    End If
                End If
            Else
                ' A missing shift leaves the Shift cell empty and raises one shared message after
                ' the loop.
                shiftsMissing = True
            End If
        Loop

        cboAccessRd.Close()
        cboAccessCm.Dispose()
        If shiftsMissing = True Or vehiclesMissing = True Then
            topMostMsgBox("This resource set referenced shifts and/or vehicle classes which no longer exist", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If
        If doShowWarning Then
            ' The SQL builder is reused here only to build the message text.
            sql.Clear()
            sql.Append("Dual Staffing rules have changed since this resource set was created.")
            sql.Append(vbCrLf)
            sql.Append("Conflicts are highlighted in the 'No Of' box:")
            sql.Append(vbCrLf)
            sql.Append(" - Yellow: can no longer be Dual Staffed - select a different shift")
            sql.Append(vbCrLf)
            sql.Append(" - Orange: now Dual Staffed")
            sql.Append(vbCrLf)
            sql.Append("Save the resource set to comply with current Dual Staffing rules.")
            topMostMsgBox(sql.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End If

    End Sub

    Private Sub dg_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg.CellValueChanged
        ' Header cells give a row index of -1 and are ignored.
        If e.RowIndex <> -1 Then
            ' Only a change of vehicle class or shift can break the dual staffing rule, so other
            ' columns are skipped.
            If e.ColumnIndex = 0 Or e.ColumnIndex = 1 Then
                Dim vehicleClass As String = CStr(dg.Rows(e.RowIndex).Cells(0).Value)
                Dim isDualStaffed As Boolean = _vehicleClasses.isDualStaffed(vehicleClass)
                If isDualStaffed Then
                    ' A dual staffed class forces the shift, so the user never needs to pick it.
                    dg.Rows(e.RowIndex).Cells(1).Value = gvDualStaffingText
                    dg.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.White
                Else
                    ' A class that is not dual staffed but still has the dual staffing shift is
                    ' marked yellow until a different shift is chosen; this matches the yellow
                    ' used when loading.
                    If dg.Rows(e.RowIndex).Cells(1).Value = gvDualStaffingText Then
                        dg.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.Yellow
                    Else
                        dg.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.White
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any resize marks the layout as changed so FormClosing saves it.
    ''' </summary>
    Private Sub frmResourceSets_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        _resized = True
    End Sub

    Private Sub dg_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dg.ColumnWidthChanged
        ' Capture when this changes as a result of user interaction 
        _resized = True
    End Sub
End Class
