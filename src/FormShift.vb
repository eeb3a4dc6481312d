' Provides the dialog for creating a new shift or editing an existing one, where each grid row
' gives a day, a start and end time, a percentage availability and a reaction value. The shift
' name passed to the constructor chooses the mode: empty means create, anything else means edit.
' The load handler builds the grid columns and then, in edit mode, fills them from the stored
' shift. Saving hands the grid to the shared ClassShifts object, which parses it and then writes a
' new shift or updates the existing one. The copy feature replaces the rows of a target day or day
' group with copies of one source day's rows, by first removing the targets and then cloning the
' source.
Option Explicit On

Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Public Class FormShift

    ''' <summary>
    ''' Empty selects create mode, and any other value selects edit mode, in both the load and the
    ''' save handlers.
    ''' </summary>
    Private _shiftName As String = ""
    Private _shiftComment As String = ""
    ''' <summary>
    ''' Holds the shift parsed from the grid; the save handler fills it with loadShiftFromGrid
    ''' before asking it to write to the database.
    ''' </summary>
    Private _shifts As New ClassShifts
    ''' <summary>
    ''' String snapshot of one grid row, so the source day's values can be collected before any rows
    ''' are added.
    ''' </summary>
    Private Structure rowVals
        Dim startTime As String
        Dim endTime As String
        Dim reactionTime As String
        Dim availability As String
    End Structure

    ''' <summary>
    ''' Both arguments default to empty, which opens the form in create mode; the caller passes the
    ''' stored name and comment to edit an existing shift.
    ''' </summary>
    Public Sub New(Optional ByVal shiftName As String = "", _
                   Optional ByVal shiftComment As String = "")

        ' This method is required by the Windows Form Designer.
        InitializeComponent()

        _shiftName = shiftName
        _shiftComment = shiftComment

    End Sub

    Private Sub FormShift_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Without an open database nothing can be loaded or saved, so the form closes itself right
        ' after the warning.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        'Set dgv column definitions
        Dim column1 As New DataGridViewComboBoxColumn
        ' Only these seven names can be chosen in the Day column, and they are the exact strings
        ' that the copy routines compare against.
        column1.Items.Add("Monday")
        column1.Items.Add("Tuesday")
        column1.Items.Add("Wednesday")
        column1.Items.Add("Thursday")
        column1.Items.Add("Friday")
        column1.Items.Add("Saturday")
        column1.Items.Add("Sunday")

        column1.SortMode = DataGridViewColumnSortMode.Automatic
        column1.HeaderText = "Day"
        ' Column names, not header texts, are the keys used by every Cells(...) lookup in this
        ' form, so renaming a column breaks those lookups.
        column1.Name = "Day"
        DataGridViewShiftElements.Columns.Add(column1)

        ' Start and End use the custom time column; addSetDay notes that their values can be read
        ' back only as time strings.
        Dim column2 As New GridTimeControl()
        column2.SortMode = DataGridViewColumnSortMode.Automatic
        column2.Width = 80
        column2.HeaderText = "Start"
        column2.Name = "Start"
        DataGridViewShiftElements.Columns.Add(column2)

        Dim column3 As New GridTimeControl()
        column3.SortMode = DataGridViewColumnSortMode.Automatic
        column3.Width = 80
        column3.HeaderText = "End"
        column3.Name = "End"
        DataGridViewShiftElements.Columns.Add(column3)

        Dim column4 As New DataGridViewTextBoxColumn
        column4.SortMode = DataGridViewColumnSortMode.Automatic
        column4.Width = 70
        column4.HeaderText = "% Avail"
        column4.Name = "Availability"
        DataGridViewShiftElements.Columns.Add(column4)

        Dim column5 As New DataGridViewTextBoxColumn
        column5.SortMode = DataGridViewColumnSortMode.Automatic
        column5.Width = 70
        column5.HeaderText = "Reaction"
        column5.Name = "Reaction"
        DataGridViewShiftElements.Columns.Add(column5)

        ' The columns must exist before loadNamedShiftIntoGrid fills the grid, which is why this
        ' comes after the column setup.
        If _shiftName <> "" Then
            'We're editing an existing shift
            Me.Text = "Edit a Shift"
            TextBoxShiftName.Text = _shiftName
            ' The name identifies the shift being updated, so it stays locked while editing.
            TextBoxShiftName.Enabled = False
            TextBoxShiftComment.Text = _shiftComment
            ButtonCreate.Text = "Save"

            _shifts.loadNamedShiftIntoGrid(_shiftName, DataGridViewShiftElements)
        Else
            'We're creating a new shift
            Me.Text = "Create a Shift"
            TextBoxShiftName.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Closes without saving; grid edits reach the database only through the Create/Save button.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click

        Me.Close()

    End Sub

    Private Sub ButtonCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreate.Click

        ' In edit mode the grid is parsed under the same name and the stored shift is updated;
        ' when loadShiftFromGrid returns anything but True, the form stays open so the user can
        ' correct the rows.
        If _shiftName <> "" Then
            If _shifts.loadShiftFromGrid(TextBoxShiftName.Text, TextBoxShiftComment.Text, DataGridViewShiftElements) = True Then
                _shifts.updateExistingShiftInDatabase(TextBoxShiftName.Text, TextBoxShiftComment.Text)
                Me.Close()
            End If
        Else
            'Do we have a valid new shift name?
            If Regex.IsMatch(TextBoxShiftName.Text, "#") Then
                ' The pattern is a literal '#', so a name containing it anywhere, such as "Day#2",
                ' is rejected.
                topMostMsgBox("'#' can only be used in the names of system-defined shifts", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation, _
                                gvMsgBoxTitle)
                Exit Sub
            End If

            'Does shift name already exist (amongst system shifts)?
            Dim shiftsList As New ArrayList
            ' The duplicate check compares the typed name with every ShiftName in tblShiftSystems
            ' before anything is written.
            PopulateArrayListFromDatabase(shiftsList, "SELECT ShiftName FROM tblShiftSystems")
            If IsInArrayList(shiftsList, TextBoxShiftName.Text) = True Then
                topMostMsgBox(TextBoxShiftName.Text & " already exists", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation, _
                                gvMsgBoxTitle)
                Exit Sub
            End If

            ' Clearing first means the new shift holds only what this parse produces, even after
            ' an earlier parse on this form returned False.
            _shifts.clear()     'Make sure the _shifts object is clear
            If _shifts.loadShiftFromGrid(TextBoxShiftName.Text, TextBoxShiftComment.Text, DataGridViewShiftElements) = True Then
                _shifts.writeNewShiftToDatabase()
                Me.Close()
            End If
        End If
    End Sub

    Private Sub DataGridViewShiftElements_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridViewShiftElements.DefaultValuesNeeded

        ' A new row starts as a whole-day entry, from 00:00:00 to 23:59:59, with reaction 0 and
        ' 100 percent availability.
        e.Row.Cells("Start").Value = "00:00:00"
        e.Row.Cells("End").Value = "23:59:59"
        e.Row.Cells("Reaction").Value = 0
        e.Row.Cells("Availability").Value = 100

    End Sub

    Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click

        ' Three checks guard the copy: Set is filled in, From is filled in, and the two do not
        ' name the same single day. A group such as "Weekdays" with From "Monday" passes, because
        ' the source day is excluded later on.
        If ComboBoxSet.Text = "" Then
            topMostMsgBox("'Set' day(s) not specified", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation, _
                            gvMsgBoxTitle)
            Exit Sub
        End If
        If ComboBoxFrom.Text = "" Then
            topMostMsgBox("'From' day not specified", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation, _
                            gvMsgBoxTitle)
            Exit Sub
        End If
        If ComboBoxFrom.Text = ComboBoxSet.Text Then
            topMostMsgBox("'From' and 'Set' are the same", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation, _
                            gvMsgBoxTitle)
            Exit Sub
        End If

        'Make sure something in the 'From:' day
        Dim somethingInFrom As Boolean = False
        ' Copying from a day with no rows would only delete the target days' rows, so that case
        ' stops here.
        For Each myRow As DataGridViewRow In DataGridViewShiftElements.Rows
            If myRow.Cells("Day").Value = ComboBoxFrom.Text Then
                somethingInFrom = True
                Exit For
            End If
        Next
        If somethingInFrom = False Then
            topMostMsgBox("No entries for " & ComboBoxFrom.Text, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation, _
                            gvMsgBoxTitle)
            Exit Sub
        End If

        ' Removal must come first, because adding and then removing would delete the fresh copies.
        ' The From day is excluded from removal, so its rows survive for addSet to read. For
        ' example, Set "Whole week" with From "Tuesday" deletes the other six days' rows and
        ' refills each of them with Tuesday's rows.
        removeSet(ComboBoxSet.Text, ComboBoxFrom.Text)
        addSet(ComboBoxSet.Text, ComboBoxFrom.Text)

    End Sub

    ''' <summary>
    ''' Maps a single day name, or one of the groups "Weekdays", "Weekend" and "Whole week", to the
    ''' days whose rows are deleted, never including excludeDay.
    ''' </summary>
    Private Sub removeSet(ByVal setCriteria As String, ByVal excludeDay As String)

        Select Case setCriteria
            Case "Monday"
                If excludeDay <> "Monday" Then
                    removeSetDay("Monday")
                End If
            Case "Tuesday"
                If excludeDay <> "Tuesday" Then
                    removeSetDay("Tuesday")
                End If
            Case "Wednesday"
                If excludeDay <> "Wednesday" Then
                    removeSetDay("Wednesday")
                End If
            Case "Thursday"
                If excludeDay <> "Thursday" Then
                    removeSetDay("Thursday")
                End If
            Case "Friday"
                If excludeDay <> "Friday" Then
                    removeSetDay("Friday")
                End If
            Case "Saturday"
                If excludeDay <> "Saturday" Then
                    removeSetDay("Saturday")
                End If
            Case "Sunday"
                If excludeDay <> "Sunday" Then
                    removeSetDay("Sunday")
                End If
            ' Weekdays covers Monday to Friday and Weekend covers Saturday and Sunday; within a
            ' group, only the excluded day is skipped.
            Case "Weekdays"
                If excludeDay <> "Monday" Then removeSetDay("Monday")
                If excludeDay <> "Tuesday" Then removeSetDay("Tuesday")
                If excludeDay <> "Wednesday" Then removeSetDay("Wednesday")
                If excludeDay <> "Thursday" Then removeSetDay("Thursday")
                If excludeDay <> "Friday" Then removeSetDay("Friday")
            Case "Weekend"
                If excludeDay <> "Saturday" Then removeSetDay("Saturday")
                If excludeDay <> "Sunday" Then removeSetDay("Sunday")
            Case "Whole week"
                If excludeDay <> "Monday" Then removeSetDay("Monday")
                If excludeDay <> "Tuesday" Then removeSetDay("Tuesday")
                If excludeDay <> "Wednesday" Then removeSetDay("Wednesday")
                If excludeDay <> "Thursday" Then removeSetDay("Thursday")
                If excludeDay <> "Friday" Then removeSetDay("Friday")
                If excludeDay <> "Saturday" Then removeSetDay("Saturday")
                If excludeDay <> "Sunday" Then removeSetDay("Sunday")

            ' Any other Set text, such as a value typed freely into the box, deletes nothing and
            ' only reports the error.
            Case Else
                topMostMsgBox("setCriteria not recognised", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error, _
                                gvMsgBoxTitle)
        End Select

    End Sub

    Private Sub removeSetDay(ByVal dayName As String)

        ' Counts down so that RemoveAt does not shift rows not yet visited. It starts at Count -
        ' 2, so the last row, which addSetDay also treats as the trailing new-entry row, is never
        ' tested. For example, with 4 rows, r runs 2, 1, 0.
        For r As Integer = DataGridViewShiftElements.Rows.Count - 2 To 0 Step -1
            If DataGridViewShiftElements.Rows(r).Cells("Day").Value = dayName Then
                DataGridViewShiftElements.Rows.RemoveAt(r)
            End If
        Next

    End Sub

    ''' <summary>
    ''' First snapshots the copyDay rows into a list, so rows added later are never read back as
    ''' source rows. Then it adds one copy of the list for each target day, using the same day
    ''' mapping as removeSet.
    ''' </summary>
    Private Sub addSet(ByVal setCriteria As String, ByVal copyDay As String)

        Dim rowColn As New List(Of rowVals) 'A 'collection' from which the addSetDay routine can add a single, new row
        Dim rowVal As rowVals

        ' Keeps only the first h:m:s run of the cell's text, so "01/01/2000 08:30:00" gives
        ' "08:30:00"; with no match, the group yields an empty string.
        Dim reTimeOfDay As New Regex("(?<time>\d+:\d+:\d+)")
        Dim reMatch As Match

        For Each myRow As DataGridViewRow In DataGridViewShiftElements.Rows
            If myRow.Cells("Day").Value = copyDay Then
                rowVal = New rowVals

                reMatch = reTimeOfDay.Match(CStr(myRow.Cells("Start").Value))
                rowVal.startTime = reMatch.Groups("time").ToString
                reMatch = reTimeOfDay.Match(CStr(myRow.Cells("End").Value))
                rowVal.endTime = reMatch.Groups("time").ToString

                ' Reaction and availability are copied as their text forms, with no parsing or
                ' range check.
                rowVal.reactionTime = CStr(myRow.Cells("Reaction").Value)
                rowVal.availability = CStr(myRow.Cells("Availability").Value)

                rowColn.Add(rowVal)
            End If
        Next

        Select Case setCriteria
            Case "Monday"
                If copyDay <> "Monday" Then
                    addSetDay("Monday", rowColn)
                End If
            Case "Tuesday"
                If copyDay <> "Tuesday" Then
                    addSetDay("Tuesday", rowColn)
                End If
            Case "Wednesday"
                If copyDay <> "Wednesday" Then
                    addSetDay("Wednesday", rowColn)
                End If
            Case "Thursday"
                If copyDay <> "Thursday" Then
                    addSetDay("Thursday", rowColn)
                End If
            Case "Friday"
                If copyDay <> "Friday" Then
                    addSetDay("Friday", rowColn)
                End If
            Case "Saturday"
                If copyDay <> "Saturday" Then
                    addSetDay("Saturday", rowColn)
                End If
            Case "Sunday"
                If copyDay <> "Sunday" Then
                    addSetDay("Sunday", rowColn)
                End If
            Case "Weekdays"
                If copyDay <> "Monday" Then addSetDay("Monday", rowColn)
                If copyDay <> "Tuesday" Then addSetDay("Tuesday", rowColn)
                If copyDay <> "Wednesday" Then addSetDay("Wednesday", rowColn)
                If copyDay <> "Thursday" Then addSetDay("Thursday", rowColn)
                If copyDay <> "Friday" Then addSetDay("Friday", rowColn)
            Case "Weekend"
                If copyDay <> "Saturday" Then addSetDay("Saturday", rowColn)
                If copyDay <> "Sunday" Then addSetDay("Sunday", rowColn)
            Case "Whole week"
                If copyDay <> "Monday" Then addSetDay("Monday", rowColn)
                If copyDay <> "Tuesday" Then addSetDay("Tuesday", rowColn)
                If copyDay <> "Wednesday" Then addSetDay("Wednesday", rowColn)
                If copyDay <> "Thursday" Then addSetDay("Thursday", rowColn)
                If copyDay <> "Friday" Then addSetDay("Friday", rowColn)
                If copyDay <> "Saturday" Then addSetDay("Saturday", rowColn)
                If copyDay <> "Sunday" Then addSetDay("Sunday", rowColn)

            ' An unknown Set value still builds the snapshot but adds no rows.
            Case Else
                topMostMsgBox("setCriteria not recognised", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error, _
                                gvMsgBoxTitle)
        End Select

    End Sub

    ''' <summary>
    ''' Appends one row per snapshot entry, in list order; an empty list adds nothing.
    ''' </summary>
    Private Sub addSetDay(ByVal dayName As String, ByVal rowColn As List(Of rowVals))

        For Each rowVal As rowVals In rowColn
            Dim newRow As New DataGridViewRow()
            DataGridViewShiftElements.Rows.Add(newRow)
            ' A row added with Rows.Add lands just before the trailing new-entry row, so Count - 2
            ' is its index; for example, with 5 rows after the add, the copy is row 3.
            Dim row As Integer = DataGridViewShiftElements.Rows.Count - 2
            DataGridViewShiftElements.Rows(row).Cells("Day").Value = dayName

            'N.B. Value in the 'Start' cell was stored as a Date when read out of the RSD,
            '     but only the time is displayed/significant (and accessible)
            '     Read via the grid only returns the time value
            'So cannot be used to 'directly' initialise the new 'start' cell value
            'Likewise, the new row's cell value for 'Start' is only accessible as a time-precision, String 
            '  - hence the odd coding necessary below
            DataGridViewShiftElements.Rows(row).Cells("Start").Value = rowVal.startTime
            ' End is restored from its extracted time string, for the same reason as Start.
            DataGridViewShiftElements.Rows(row).Cells("End").Value = rowVal.endTime

            DataGridViewShiftElements.Rows(row).Cells("Reaction").Value = rowVal.reactionTime
            DataGridViewShiftElements.Rows(row).Cells("Availability").Value = rowVal.availability
        Next

    End Sub

    Private Sub ComboBoxFrom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxFrom.Click
        'Populate the combo-box with the names of any_ days in the shift
        ComboBoxFrom.Items.Clear()
        ' Rebuilt on every click, so the From list offers only days that currently have rows, in
        ' week order from Monday.
        If dayInGrid("Monday") Then
            ComboBoxFrom.Items.Add("Monday")
        End If
        If dayInGrid("Tuesday") Then
            ComboBoxFrom.Items.Add("Tuesday")
        End If
        If dayInGrid("Wednesday") Then
            ComboBoxFrom.Items.Add("Wednesday")
        End If
        If dayInGrid("Thursday") Then
            ComboBoxFrom.Items.Add("Thursday")
        End If

        If dayInGrid("Friday") Then
            ComboBoxFrom.Items.Add("Friday")
        End If

        If dayInGrid("Saturday") Then
            ComboBoxFrom.Items.Add("Saturday")
        End If

        If dayInGrid("Sunday") Then
            ComboBoxFrom.Items.Add("Sunday")
        End If
    End Sub

    ''' <summary>
    ''' Returns True at the first row whose Day matches, comparing upper-cased forms so that
    ''' differences in case don't matter; an empty grid gives False.
    ''' </summary>
    Private Function dayInGrid(ByVal dayName As String) As Boolean

        For Each myRow As DataGridViewRow In DataGridViewShiftElements.Rows
            If UCase(myRow.Cells("Day").Value) = dayName.ToUpper Then
                Return True
            End If
        Next
        Return False

    End Function

End Class
