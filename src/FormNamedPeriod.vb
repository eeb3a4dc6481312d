''' <summary>
''' A dialog that creates a new named period or edits an existing one, with the period's time
''' elements entered row by row in a grid. The constructor stores an optional name and comment, and
''' Load uses the name to choose the mode: empty means create, anything else means edit. In edit
''' mode, a namedPeriod is built from the stored name and the grid. Saving builds a namedPeriod from
''' the text boxes, calls loadFromGrid and then InsertIntoDatabase, and closes the form only when
''' both return True.
''' </summary>
Public Class FormNamedPeriod
    ''' <summary>
    ''' An empty name selects create mode and a non-empty one selects edit mode, both here in Load
    ''' and in ButtonCreate_Click.
    ''' </summary>
    Private _name As String = ""
    Private _comment As String = ""

    Public Sub New(Optional ByVal periodName As String = "", Optional ByVal periodComment As String = "")
        InitializeComponent()
        _name = periodName
        _comment = periodComment
    End Sub

    Private Sub FormNamedPeriod_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form cannot work without an open database, so it warns the user and closes at once.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, vbExclamation, gvMsgBoxTitle)
            Me.Close()
        Else
            If _name <> "" Then
                ' editing an existing named period
                Me.Text = "Edit a Named Period"
                TextBoxName.Text = _name
                ' The name is locked while editing, so the period is saved back under the name it
                ' was opened with.
                TextBoxName.Enabled = False
                TextBoxComment.Text = _comment
                ButtonCreate.Text = "Save"
                Dim Period As New namedPeriod(_name, DataGridViewElements)
            Else
                Me.Text = "Create a Named Period"
                'always allow a name to be chosen
                TextBoxName.Enabled = True
            End If
        End If
    End Sub
    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub DataGridViewElements_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewElements.CellClick
        ' A RowIndex of -1 is the header row, so header clicks are ignored.
        If e.RowIndex <> -1 Then
            ' Column 9 sets cells 2 to 8 of the clicked row, seven cells in all, to True, and
            ' column 10 sets them to False.
            If e.ColumnIndex = 9 Then
                ' select all
                For i As Integer = 2 To 8 Step 1
                    DataGridViewElements.Rows.Item(e.RowIndex).Cells(i).Value = True
                Next
            ElseIf e.ColumnIndex = 10 Then
                'de-select all
                For i As Integer = 2 To 8 Step 1
                    DataGridViewElements.Rows.Item(e.RowIndex).Cells(i).Value = False
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new grid row starts with start and end times of zero, every day ticked, and captions on
    ''' the two button cells.
    ''' </summary>
    Private Sub DataGridViewElements_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridViewElements.DefaultValuesNeeded
        With e.Row
            .Cells("startTime").Value = "00:00:00"
            .Cells("endTime").Value = "00:00:00"
            .Cells("chkMonday").Value = True
            .Cells("chkTuesday").Value = True
            .Cells("chkWednesday").Value = True
            .Cells("chkThursday").Value = True
            .Cells("chkFriday").Value = True
            .Cells("chkSaturday").Value = True
            .Cells("chkSunday").Value = True
            .Cells("cmdSelectAllDays").Value = "All"
            .Cells("cmdSelectNoDays").Value = "None"
        End With
    End Sub

    Private Sub ButtonCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreate.Click
        If _name <> "" Then
            ' edit existing named period
            Dim newperiod As New Talbenor.WorkloadModeller.namedPeriod()
            newperiod.Name = TextBoxName.Text
            newperiod.Comment = TextBoxComment.Text
            ' Nothing is deleted unless the grid loads. The delete runs before the insert, so if
            ' the insert fails the old reference is already gone and the form stays open.
            If newperiod.loadFromGrid(DataGridViewElements) Then
                ' delete any existing reference to this name from the Modelling Set tables
                deleteModellingSetEntityByName(ModellingSet.NamedPeriods, newperiod.Name)
                If newperiod.InsertIntoDatabase() Then
                    Me.Close()
                End If
            End If
        Else
            'first check a name has been entered
            If String.IsNullOrWhiteSpace(TextBoxName.Text) Then
                topMostMsgBox("No name entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If

            'first, check that this name has not already been used
            Dim arrName As New ArrayList
            'populate the arraylist with the named periods from the table
            PopulateArrayListFromDatabase(arrName, "SELECT entName FROM tblNamedPeriods")
            ' The typed name is compared with every entName in tblNamedPeriods, and a match keeps
            ' the form open for a new name.
            If IsInArrayList(arrName, TextBoxName.Text) Then
                topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If
            'create an instance of a namedPeriod class
            Dim newperiod As New Talbenor.WorkloadModeller.namedPeriod()

            newperiod.Name = TextBoxName.Text
            newperiod.Comment = TextBoxComment.Text
            If newperiod.loadFromGrid(DataGridViewElements) Then
                ' The form closes only after a successful insert, so on failure the user can still
                ' correct the entries.
                If newperiod.InsertIntoDatabase() Then
                    Me.Close()
                End If
            End If
        End If
    End Sub
End Class
