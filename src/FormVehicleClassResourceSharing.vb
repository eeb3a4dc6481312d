' Edits which vehicle class is resourced by which other class, stored as pk pairs in
' tblVehicleClassResourcedBy. On Load it fills both pick lists with every class whose pk is above
' zero, builds a listOfVehicleClasses, and fills the grid by turning each stored pk pair into
' names through that list. Editing a cell warns about duplicate pairs and rebuilds the pick lists,
' so a class used in one column is withheld from the other column's list. Save maps the names back
' to pks, drops incomplete and duplicate rows, and rewrites the whole table.
Imports System.Data.OleDb

Public Class FormVehicleClassResourceSharing
    ''' <summary>
    ''' Loaded once in Load and used for every name/pk lookup afterwards; it stays Nothing until
    ''' Load reaches that step, which is why RowsRemoved checks it.
    ''' </summary>
    Private _vehicleClasses As listOfVehicleClasses
    ''' <summary>
    ''' Collects one text line per stored pair that could not be matched to loaded classes, and is
    ''' reset on every grid reload.
    ''' </summary>
    Private _messages As New List(Of String)
    Private Sub FormVehicleClassResourceSharing_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Source: tblVehicleClasses, provided Pk is greater than zero and VehicleClass is not a resource elsewhere
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, vbExclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        Dim ResViaNoStaff As New ArrayList
        PopulateArrayListFromDatabase(ResViaNoStaff, "SELECT VehicleClass FROM tblVehicleClasses WHERE (VehicleClassPk<>0 And VehicleClassPk Not In (SELECT ResourcedBy FROM tblVehicleClassResourcedBy GROUP BY ResourcedBy)) ORDER BY VehicleClass")
        ' Source: tblVehicleClasses, provided Pk is greater than zero and VehicleClass has not been resourced by another VehicleClass
        Dim ResourcesOnly As New ArrayList
        PopulateArrayListFromDatabase(ResourcesOnly, "SELECT VehicleClass FROM tblVehicleClasses WHERE (VehicleClassPk<>0 And VehicleClassPk Not In (SELECT VehicleClassPk FROM tblVehicleClassResourcedBy GROUP BY VehicleClassPk)) ORDER BY VehicleClass")

        ' Now get the whole list
        ResViaNoStaff.Clear()
        ResourcesOnly.Clear()
        ' Both pick lists end up holding the same full set of classes with a pk above zero,
        ' ordered by name; the narrowing between the two columns happens later, in
        ' keepCombosUpdated.
        PopulateArrayListFromDatabase(ResViaNoStaff, "SELECT VehicleClass FROM tblVehicleClasses WHERE VehicleClassPk>0 ORDER BY VehicleClass")
        PopulateArrayListFromDatabase(ResourcesOnly, "SELECT VehicleClass FROM tblVehicleClasses WHERE VehicleClassPk>0 ORDER BY VehicleClass")

        ComboBoxVehicleClass.Items.Clear()
        Dim item As String
        For Each item In ResViaNoStaff
            ComboBoxVehicleClass.Items.Add(item)
        Next

        ComboBoxResourcedBy.Items.Clear()
        For Each item In ResourcesOnly
            ComboBoxResourcedBy.Items.Add(item)
        Next

        ' This must run before populateDataGridFromDatabase, because the grid rows are built by
        ' resolving stored pks through this list.
        _vehicleClasses = New listOfVehicleClasses()
        populateDataGridFromDatabase()
    End Sub

    Private Sub ButtonClose_Click(sender As System.Object, e As System.EventArgs) Handles ButtonClose.Click
        ' Closing this way returns Cancel, so nothing is written unless Save was used.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub populateDataGridFromDatabase()
        DataGridViewResourceSharing.Rows.Clear()
        _messages.Clear()

        ' Shares the global connection, opening it only if it is closed; it is left open
        ' afterwards for other code.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim sqlResource As String = "SELECT VehicleClassPk, ResourcedBy FROM tblVehicleClassResourcedBy"
        Dim cmdResource As New OleDbCommand(sqlResource, gvAccessCn)
        Dim drResource As OleDbDataReader = Nothing

        Try
            drResource = cmdResource.ExecuteReader
        Catch ex As Exception
            ' If the query fails, the grid stays empty and no invalid-row report is shown.
            topMostMsgBox("Error executing " & sqlResource & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle & " / " & "populateDataGridFromDatabase()")
            cmdResource.Dispose()
            Exit Sub
        End Try

        If drResource.HasRows Then
            While drResource.Read
                Dim vehicleClassPk As Integer = drResource("VehicleClassPk")
                Dim resourcedBy As Integer = drResource("ResourcedBy")
                ' is this a Vehicle Class to be resourced ?
                Dim vcName As String = _vehicleClasses.getNameFromPk(vehicleClassPk)
                ' is this the resource for this vehicle class ?
                Dim resName As String = _vehicleClasses.getNameFromPk(resourcedBy)
                ' getNameFromPk returns "" for a pk not in the loaded list, for example a pair 5,9
                ' where class 9 has been deleted, so that pair is recorded for the report instead
                ' of being shown.
                If vcName = "" Or resName = "" Then
                    _messages.Add(String.Format("VehicleClassPk={0}, ResourcedBy={1}", vehicleClassPk, resourcedBy))
                    Continue While
                End If

                Dim newRow As DataGridViewRow = New DataGridViewRow

                DataGridViewResourceSharing.Rows.Add(newRow)
                ' Rows.Count - 2 assumes the grid keeps its trailing new-row placeholder, so the
                ' row just added sits directly above it.
                Dim rowtoset As Integer = DataGridViewResourceSharing.Rows.Count - 2
                ' A pk with no loaded class has been reported and skipped above.
                DataGridViewResourceSharing.Rows(rowtoset).Cells("ComboBoxVehicleClass").Value = vcName
                DataGridViewResourceSharing.Rows(rowtoset).Cells("ComboBoxResourcedBy").Value = resName
            End While
        End If

        drResource.Close()
        cmdResource.Dispose()

        ' All unmatched pairs are reported together in one box after loading; they are not deleted
        ' here, but a later Save rewrites the table without them.
        If _messages.Count > 0 Then
            Dim msg As New Text.StringBuilder
            If _messages.Count = 1 Then
                msg.Append("tblVehicleClassResourcedBy has 1 invalid row which has been ignored:")
            Else
                msg.Append(String.Format("tblVehicleClassResourcedBy has {0} invalid rows  which have been ignored:", _messages.Count))
            End If

            msg.Append(vbCrLf)
            For Each m As String In _messages
                msg.Append(vbCrLf)
                msg.Append(m)
            Next
            topMostMsgBox(msg.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If
    End Sub

    Private Sub ButtonSave_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSave.Click
        ' Compile list of rows
        Dim vcPks As New List(Of Integer)
        Dim resources As New List(Of Integer)

        ' Grid cells hold names, so each row is mapped back to pks; a cell that matches no loaded
        ' class name gives -1, and the > 0 test then drops rows left empty or incomplete, such as
        ' the placeholder row.
        For Each row As DataGridViewRow In Me.DataGridViewResourceSharing.Rows
            Dim vcName As String = CType(row.Cells(0).Value, String)
            Dim resourcesFrom As String = CType(row.Cells(1).Value, String)
            Dim vcPk As Integer = _vehicleClasses.getPkFromName(vcName)
            Dim resourcesFromPk As Integer = _vehicleClasses.getPkFromName(resourcesFrom)

            If vcPk > 0 And resourcesFromPk > 0 Then
                ' Check for dups
                Dim isDuplicate As Boolean = False
                Dim i As Integer
                For i = 0 To vcPks.Count - 1
                    ' vcPks and resources are parallel lists, so index i is one saved pair; rows
                    ' (A,B), (A,B), (A,C) therefore save only two pairs.
                    If vcPks(i) = vcPk And resources(i) = resourcesFromPk Then
                        isDuplicate = True
                        Exit For
                    End If
                Next

                If Not isDuplicate Then
                    vcPks.Add(vcPk)
                    resources.Add(resourcesFromPk)
                End If
            End If

        Next

        ' Remove all existing entries from table
        ExecuteSql("DELETE FROM tblVehicleClassResourcedBy", True, 0)
        ' Save all rows of data-grid
        For i As Integer = 0 To vcPks.Count - 1
            ' The table is cleared first and then refilled only from the grid, so pairs that are
            ' not in the grid are removed. The pks are integers formatted straight into the
            ' statement.
            Dim sql As String = String.Format("INSERT INTO tblVehicleClassResourcedBy (VehicleClassPk, ResourcedBy) VALUES ( {0}, {1} )", vcPks(i), resources(i))
            ExecuteSql(sql, True, 0)
        Next

        ' The count is of distinct, complete pairs written, which can be fewer than the grid rows.
        topMostMsgBox(String.Format("{0} rows saved", vcPks.Count), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, gvMsgBoxTitle)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fires after a cell edit is committed; row index -1 is the header and is ignored.
    ''' </summary>
    Private Sub DataGridViewResourceSharing_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewResourceSharing.CellValueChanged
        ' Check if duplicate row has been changed
        If e.RowIndex <> -1 Then
            Dim vcName As String = CType(DataGridViewResourceSharing.Rows(e.RowIndex).Cells(0).Value, String)
            Dim resourcesFrom As String = CType(DataGridViewResourceSharing.Rows(e.RowIndex).Cells(1).Value, String)
            Dim isDuplicate As Boolean = False
            ' A duplicate is only possible once both cells of the row are filled; the row is
            ' merely flagged here and is left in the grid, and Save drops the repeat.
            If Not String.IsNullOrWhiteSpace(vcName) And Not String.IsNullOrWhiteSpace(resourcesFrom) Then
                For i As Integer = 0 To DataGridViewResourceSharing.Rows.Count - 1
                    If (i <> e.RowIndex) AndAlso (DataGridViewResourceSharing.Rows(i).Cells(0).Value = vcName And DataGridViewResourceSharing.Rows(i).Cells(1).Value = resourcesFrom) Then
                        isDuplicate = True
                        Exit For
                    End If
                Next
            End If

            If isDuplicate Then
                topMostMsgBox("Duplicate row detected - it will be ignored during Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            End If

            ' The pick lists are rebuilt after every edit, duplicate or not.
            keepCombosUpdated()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds both lists from the loaded classes: the ResourcedBy list loses every name already
    ''' used in column 0, and the VehicleClass list loses every name used in column 1. With classes
    ''' A, B and C and a grid row (A,B), ResourcedBy offers B and C, and VehicleClass offers A and
    ''' C.
    ''' </summary>
    Private Sub keepCombosUpdated()
        ComboBoxResourcedBy.Items.Clear()
        For Each v In _vehicleClasses.items
            ComboBoxResourcedBy.Items.Add(v.name)
        Next

        ' remove vehicle classes in grid view
        For Each row As DataGridViewRow In DataGridViewResourceSharing.Rows
            Dim vehicleClassName As String = CType(row.Cells(0).Value, String)
            If vehicleClassName <> "" Then
                ComboBoxResourcedBy.Items.Remove(vehicleClassName)
            End If
        Next
        ' Sorting is switched on after the items are added, so each list is shown alphabetically
        ' whatever the load order.
        ComboBoxResourcedBy.Sorted = True

        ComboBoxVehicleClass.Items.Clear()
        For Each v In _vehicleClasses.items
            ComboBoxVehicleClass.Items.Add(v.name)
        Next

        ' remove vehicle classes in grid view
        For Each row As DataGridViewRow In DataGridViewResourceSharing.Rows
            Dim resourceFrom As String = CType(row.Cells(1).Value, String)
            If resourceFrom <> "" Then
                ComboBoxVehicleClass.Items.Remove(resourceFrom)
            End If
        Next
        ComboBoxVehicleClass.Sorted = True
    End Sub

    ''' <summary>
    ''' Because a handler is attached, the grid raises no default error dialog; with this empty
    ''' body, data errors on cells are silently ignored.
    ''' </summary>
    Private Sub DataGridViewResourceSharing_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridViewResourceSharing.DataError

    End Sub

    Private Sub DataGridViewResourceSharing_RowsRemoved(sender As Object, e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DataGridViewResourceSharing.RowsRemoved
        ' Deleting a row frees its classes, so they must be offered in the combos again. Mono's grid
        ' also removes its new row while InitializeComponent adds the columns, before Load has run.
        If _vehicleClasses IsNot Nothing Then keepCombosUpdated()
    End Sub

End Class
