' Edits the table that links vehicle classes to incident types, with optional must-accompany,
' qualifier, parameter and named-period settings. On load it checks that a database is open, fills
' the combo lists from lookup tables, then reads the joined association rows into the grid and
' reports stored qualifier or named-period values it could not show. Save checks each filled row,
' empties the table and inserts one row per filled grid row. The constructor restores the form's
' position, size and column widths from a profile string, and FormClosing writes them back only
' after a resize. _messages collects problem lines for both loading and validation, and each of
' them clears it first.
Imports System.Data.OleDb
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

Public Class FormVehicleIncidentMapping

    ''' <summary>
    ''' Created in Load and used by Save to turn a class name shown in the grid into its primary key
    ''' through getPkFromName.
    ''' </summary>
    Private _vehicleClasses As listOfVehicleClasses
    Private _messages As New List(Of String)
    ''' <summary>
    ''' Set by a form size change or a column width change. Moving the form alone does not set it,
    ''' so a new location is only saved together with a resize.
    ''' </summary>
    Private _resized As Boolean = False
    Private _sis As Talbenor.SIS.GisLink.Library.MapModeller
    ''' <summary>
    ''' Shown in the MustAccompany combo and grid cells, but stored in the database as -1. Load and
    ''' Save convert between the two.
    ''' </summary>
    Private _anyGenPurpVeh As String = "- Any general purpose vehicle -"

    Public Sub New(ByVal sis As Talbenor.SIS.GisLink.Library.MapModeller)
        InitializeComponent()
        _sis = sis
        ' Set the start pos of the form to the center of the screen.
        Me.StartPosition = FormStartPosition.CenterScreen
        ' Set up any previously remembered position and size for this form.
        Dim profstr As String = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::FormParas::VehicleIncidentMapping$", "")
        If profstr <> "" Then
            Dim paras() As String = profstr.Split(","c)
            If paras.GetUpperBound(0) >= 1 Then
                ' At least the position values are there.
                Dim pos As New Point
                pos.X = paras(0)
                pos.Y = paras(1)
                Dim rect As Rectangle = Screen.PrimaryScreen.Bounds
                ' Check that the form is not off screen.
                If pos.X < rect.Left Or pos.Y < rect.Top Or pos.X >= rect.Right Or pos.Y >= rect.Bottom Then
                    ' Set it to some arbitrary values.
                    pos.X = 100
                    pos.Y = 100
                End If
                Me.Location = pos
                ' Manual start position is needed so that Location is used instead of the
                ' CenterScreen value set above.
                Me.StartPosition = FormStartPosition.Manual
            End If
            If paras.GetUpperBound(0) >= 3 Then
                ' Dimensions are present.
                Me.Width = paras(2)
                Me.Height = paras(3)
            End If
            ' Column widths start at field index 4. With six fields the upper bound is 5, so i
            ' runs from 0 to 1. Each index i must be an existing grid column.
            If paras.GetUpperBound(0) > 3 Then
                ' Some column widths are given
                For i As Integer = 0 To paras.GetUpperBound(0) - 4
                    Me.DataGridViewElements.Columns(i).Width = paras(i + 4)
                Next
            End If
        End If
    End Sub

    Private Sub FormVehicleIncidentMapping_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _resized Then
            'Add the profile string contents.
            Dim profstr As New StringBuilder(String.Format("{0},{1},{2},{3}",
                                                   Me.Location.X, Me.Location.Y, Me.Width, Me.Height))
            For Each column As DataGridViewColumn In DataGridViewElements.Columns
                profstr.Append(",")
                profstr.Append(column.Width.ToString)
            Next
            sisLib.sisSetProfileStr(_sis, "WorkloadModeller::FormParas::VehicleIncidentMapping$", profstr.ToString)
        End If
    End Sub

    Private Sub FormVehicleIncidentMapping_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' With no database named, the form reports this and closes before any query runs.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        'Populate the combos.
        Dim voc As New ArrayList
        ' The MustAccompany combo gets a blank entry, then the any-vehicle label, then the same
        ' class names as the vehicle class combo.
        PopulateArrayListFromDatabase(voc, "SELECT VehicleClass FROM tblVehicleClasses WHERE VehicleClassPk > 0 ORDER BY VehicleClass")
        ComboBoxVc.Items.Clear()
        ComboBoxMustAccompany.Items.Clear()
        ComboBoxMustAccompany.Items.Add("")
        ComboBoxMustAccompany.Items.Add(_anyGenPurpVeh)
        For Each vc As String In voc
            ComboBoxVc.Items.Add(vc)
            ComboBoxMustAccompany.Items.Add(vc)
        Next
        PopulateArrayListFromDatabase(voc, "SELECT IncidentType FROM tblIncidentTypeOriginal ORDER BY IncidentType")
        ComboBoxIncidentCode.Items.Clear()
        For Each inc As String In voc
            ComboBoxIncidentCode.Items.Add(inc)
        Next
        PopulateArrayListFromDatabase(voc, "SELECT entName FROM tblNamedPeriods ORDER BY entName")
        ComboBoxNamedPeriod.Items.Clear()
        ComboBoxNamedPeriod.Items.Add("")
        For Each np As String In voc
            ComboBoxNamedPeriod.Items.Add(np)
        Next
        ' A fixed list. The grid loader only accepts stored qualifiers that match one of these
        ' entries.
        ComboBoxQualifier.Items.Clear()
        ComboBoxQualifier.Items.Add("")
        ComboBoxQualifier.Items.Add("Min")
        ComboBoxQualifier.Items.Add("Ratio")
        ComboBoxQualifier.Items.Add("Rep N")

        ' Must exist before the grid is filled and before Save looks up keys.
        _vehicleClasses = New listOfVehicleClasses()
        populateDataGridFromDatabase()
    End Sub

    Private Sub ButtonClose_Click(sender As System.Object, e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub populateDataGridFromDatabase()
        DataGridViewElements.Rows.Clear()
        _messages.Clear()

        ' The shared connection is created and opened on demand and left open afterwards.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Result columns 0 to 5 map directly to grid cells 0 to 5. The inner join leaves out
        ' association rows whose VehicleClassPk has no matching class.
        Dim sqlString As String = "SELECT tblVehicleClasses.VehicleClass, tblVehicleIncidentAssociation.OriginalIncidentType, tblVehicleIncidentAssociation.MustAccompany, tblVehicleIncidentAssociation.Qualifier, tblVehicleIncidentAssociation.Para1, tblVehicleIncidentAssociation.NamedPeriod FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk ORDER BY tblVehicleClasses.VehicleClass, tblVehicleIncidentAssociation.OriginalIncidentType"
        Dim command As OleDbCommand = New OleDbCommand(sqlString, gvAccessCn)
        Dim dataReader As OleDbDataReader = Nothing
        Try
            dataReader = command.ExecuteReader
        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle & " / populateDataGridFromDatabase()")
            ' Save is disabled because it deletes the whole table. Saving from this empty grid
            ' would leave the table empty.
            ButtonSave.Enabled = False
            Return
        End Try

        If dataReader.HasRows Then
            While dataReader.Read
                ' Rows with a null class or incident type are not shown. Because Save rewrites the
                ' table from the grid alone, such rows do not survive a save.
                If Not IsDBNull(dataReader.Item(0)) And Not IsDBNull(dataReader.Item(1)) Then
                    Dim newRow As New DataGridViewRow
                    DataGridViewElements.Rows.Add(newRow)
                    ' Count - 2 addresses the row just added, which sits in front of the grid's
                    ' trailing blank new row.
                    Dim rowIndex As Integer = DataGridViewElements.Rows.Count - 2
                    DataGridViewElements.Rows.Item(rowIndex).Cells(0).Value = dataReader.Item(0)
                    DataGridViewElements.Rows.Item(rowIndex).Cells(1).Value = dataReader.Item(1)
                    If Not IsDBNull(dataReader.Item(2)) Then
                        ' -1 is the stored form of the any-vehicle label.
                        If dataReader.Item(2) = -1 Then
                            DataGridViewElements.Rows.Item(rowIndex).Cells(2).Value = _anyGenPurpVeh
                        Else
                            Dim nullInt As Double = 0
                            Dim nullLong As Boolean = False
                            ' The cell value is passed by reference, so the call can write a value
                            ' back into it. The remaining arguments receive values that are thrown
                            ' away.
                            GetVehicleClassDetails(dataReader.Item(2), DataGridViewElements.Rows.Item(rowIndex).Cells(2).Value, nullInt, nullInt, nullLong, nullInt)
                        End If
                    End If
                    If Not IsDBNull(dataReader.Item(3)) Then
                        ' A value that is not in the combo list is left out of the cell. It is
                        ' reported instead, using a 1-based row number.
                        If ComboBoxQualifier.Items.Contains(dataReader.Item(3)) Then
                            DataGridViewElements.Rows.Item(rowIndex).Cells(3).Value = dataReader.Item(3)
                        Else
                            _messages.Add(String.Format("row {0}, Qualifier: '{1}'", rowIndex + 1, dataReader.Item(3).ToString))
                        End If
                    End If
                    If Not IsDBNull(dataReader.Item(4)) Then
                        DataGridViewElements.Rows.Item(rowIndex).Cells(4).Value = dataReader.Item(4)
                    End If
                    If Not IsDBNull(dataReader.Item(5)) Then
                        If ComboBoxNamedPeriod.Items.Contains(dataReader.Item(5)) Then
                            DataGridViewElements.Rows.Item(rowIndex).Cells(5).Value = dataReader.Item(5)
                        Else
                            _messages.Add(String.Format("row {0}, Named Period: '{1}'", rowIndex + 1, dataReader.Item(5).ToString))
                        End If
                    End If
                End If
            End While
        End If

        dataReader.Close()
        command.Dispose()

        If _messages.Count > 0 Then
            Dim sb As New StringBuilder
            sb.Append("tblVehicleIncidentAssociation contains data. Some field values have not been loaded:")
            sb.Append(vbCrLf)
            For Each str1 As String In _messages
                sb.Append(vbCrLf)
                sb.Append(str1)
            Next
            topMostMsgBox(sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If
    End Sub

    Private Sub DataGridViewElements_ColumnWidthChanged(sender As Object, e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridViewElements.ColumnWidthChanged
        _resized = True
    End Sub

    ''' <summary>
    ''' An empty handler stops the grid from showing its default data error dialog.
    ''' </summary>
    Private Sub DataGridViewElements_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridViewElements.DataError
    End Sub

    Private Function validateGridData() As Boolean
        _messages.Clear()
        Dim errorsFound As Boolean = False
        Dim rowCount As Integer = 0

        ' rowCount is 1-based and also counts the trailing new row, so message row numbers match
        ' the grid's visible rows.
        For Each row As DataGridViewRow In DataGridViewElements.Rows
            rowCount += 1
            ' Blank rows are skipped, including the trailing new row: its Nothing value does not
            ' compare unequal to "".
            If row.Cells(0).Value <> "" Then

                Dim must As Boolean = row.Cells("ComboBoxMustAccompany").Value <> ""
                Dim qual As Boolean = row.Cells("ComboBoxQualifier").Value <> ""
                Dim para As Boolean = row.Cells("textPara1").Value <> ""
                ' All three set is valid only with a positive integer parameter. For example,
                ' "Car","Min","3" passes, while "0" or "x" fails. Any mix of set and blank fails
                ' the all-or-nothing rule below.
                If must And qual And para Then
                    If Not isInteger(row.Cells("textPara1").Value) Then
                        _messages.Add(String.Format("row {0}, Parameter is not a +ve integer", rowCount))
                        errorsFound = True
                    ElseIf CType(row.Cells("textPara1").Value, Integer) <= 0 Then
                        _messages.Add(String.Format("row {0}, Parameter is not a +ve integer", rowCount))
                        errorsFound = True
                    End If
                    Continue For
                End If
                If must Or qual Or para Then
                    _messages.Add(String.Format("row {0}, Accompany/Replace, Qualifier and Parameter must all be set or all blank", rowCount))
                    errorsFound = True
                End If
            End If

        Next

        If _messages.Count > 0 Then
            Dim sb As New StringBuilder("Grid contains invalid rows:")
            sb.Append(vbCrLf)
            For Each str1 As String In _messages
                sb.Append(vbCrLf)
                sb.Append(str1)
            Next
            topMostMsgBox(sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If

        ' Returns True only when no row produced an error. All errors have already been shown
        ' together in one message.
        Return Not errorsFound
    End Function

    Private Sub ButtonSave_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSave.Click
        If validateGridData() Then
            ' The table is emptied first, so afterwards it holds exactly the rows saved from the
            ' grid.
            ExecuteSql("DELETE FROM tblVehicleIncidentAssociation", True, 0)
            Dim rowCount As Integer = 0
            For Each row As DataGridViewRow In DataGridViewElements.Rows
                If row.Cells(0).Value <> "" Then
                    Dim vcls As Integer = _vehicleClasses.getPkFromName(row.Cells(0).Value)
                    Dim inct As String = row.Cells(1).Value
                    Dim sqlh As New StringBuilder
                    Dim sqlf As New StringBuilder
                    sqlh.Append("INSERT INTO tblVehicleIncidentAssociation (VehicleClassPk, OriginalIncidentType")
                    ' Single quotes are doubled so text values stay valid SQL literals. An
                    ' incident type of A'B is written as 'A''B'.
                    sqlf.Append(String.Format("VALUES ( {0}, '{1}'", vcls, Replace(inct, "'", "''")))
                    Dim vclsm As Integer = 0
                    ' A must-accompany value also writes the qualifier and parameter, which
                    ' validation has already required. Para1 is inserted unquoted as a number. For
                    ' example, key 3, incident X, any vehicle, Min, 2 gives "VALUES ( 3, 'X', -1,
                    ' 'Min', 2)".
                    If Not String.IsNullOrWhiteSpace(row.Cells(2).Value) Then
                        sqlh.Append(", MustAccompany, Qualifier, Para1")
                        If row.Cells(2).Value = _anyGenPurpVeh Then
                            vclsm = -1
                            sqlf.Append(", -1")
                        Else
                            vclsm = _vehicleClasses.getPkFromName(row.Cells(2).Value)
                            sqlf.Append(String.Format(", {0}", vclsm))
                        End If
                        sqlf.Append(String.Format(", '{0}', {1}", Replace(CStr(row.Cells(3).Value), "'", "''"), row.Cells(4).Value))
                    End If
                    ' The named period is independent of the must-accompany group and is only
                    ' added when set.
                    If Not String.IsNullOrWhiteSpace(row.Cells(5).Value) Then
                        sqlh.Append(", NamedPeriod")
                        sqlf.Append(String.Format(", '{0}'", Replace(CStr(row.Cells(5).Value), "'", "''")))
                    End If
                    Dim sql As String = sqlh.ToString & ") " & sqlf.ToString & ")"
                    ExecuteSql(sql, True, 0)
                    rowCount += 1
                End If
            Next
            ' Reports how many non-blank rows were inserted, then closes the form. Closing runs
            ' FormClosing, which saves the layout if a resize happened.
            topMostMsgBox(String.Format("{0} rows saved", rowCount), MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Any size change, including the restore in the constructor, marks the layout for saving on
    ''' close.
    ''' </summary>
    Private Sub FormVehicleIncidentMapping_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        _resized = True
    End Sub
End Class
