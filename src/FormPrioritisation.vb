''' <summary>
''' Lets the user create or edit a named turnout prioritisation rule set: a name, a comment, a limit
''' and a grid whose rows each pair a rule kind (incident type, life risk category or incident
''' number) with a value. The constructor fixes which set is being edited, and Load fills the two
''' combo boxes from database tables. In edit mode, Load also loads the set through
''' ClassPrioritisations and copies it into the controls. The add buttons append rows after a
''' duplicate check in AlreadyInGrid. Every grid row change and name or limit edit calls
''' setOkToCreate, and ButtonCreate_Click either saves a new set or updates the edited one.
''' </summary>
Public Class FormPrioritisation

    ''' <summary>
    ''' An empty name means create mode and any other value means edit mode for that set; it is set
    ''' only in the constructor and picks the branch in both Load and ButtonCreate_Click.
    ''' </summary>
    Private _name As String = ""
    ''' <summary>
    ''' Holds the loaded sets and performs the saving and updating for this form.
    ''' </summary>
    Private _ruleSets As ClassPrioritisations

    ''' <summary>
    ''' Omitting the name opens the form in create mode.
    ''' </summary>
    Public Sub New(Optional ByVal setName As String = "")

        MyBase.New()
        InitializeComponent()
        _name = setName ' name of set to edit
        _ruleSets = New ClassPrioritisations

    End Sub

    Private Sub FormPrioritisation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Exit Sub is needed because Close does not stop the rest of this handler from running
        ' against a closed database.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        PopulateComboBoxList(ComboBoxIncidentCodes, "SELECT IncidentType FROM tblIncidentTypeOriginal ORDER BY IncidentType")
        ' Risk categories follow the table's SortOrder, not alphabetical order.
        PopulateComboBoxList(ComboBoxRiskCategories, "SELECT Category FROM tblLifeRiskCategories ORDER BY SortOrder")

        If _name <> "" Then
            ' load rules
            Me.Text = "Edit Turnout Prioritisation"
            ' Relies on LoadSet leaving the requested set as the last item of Sets, which the
            ' following lines read.
            _ruleSets.LoadSet(_name)
            ' load form
            TextBoxName.Text = _name
            ' The name identifies the set being updated, so it cannot be changed in edit mode.
            TextBoxName.Enabled = False
            TextBoxComment.Text = _ruleSets.Sets(_ruleSets.Sets.Count - 1).Comment
            TextBoxLimit.Text = _ruleSets.Sets(_ruleSets.Sets.Count - 1).Limit
            ' Each element becomes one row with the kind text in column 0 and the value in column
            ' 1, the same layout the add buttons write and AlreadyInGrid reads; each added row
            ' also fires RowsAdded.
            For Each rowElement In _ruleSets.Sets(_ruleSets.Sets.Count - 1).elements
                With rowElement
                    Dim nrow As New DataGridViewRow
                    DataGridView1.Rows.Add(nrow) ' add new row
                    Dim rowIndex = DataGridView1.RowCount - 1
                    DataGridView1.Rows(rowIndex).Cells(0).Value = .AppliesToType
                    DataGridView1.Rows(rowIndex).Cells(1).Value = .AppliesToValue
                End With
            Next
            ButtonCreate.Text = "Save"
        Else
            Me.Text = "Create Turnout Prioritisation"
            TextBoxName.Enabled = True
        End If
        ' Sets the initial button state explicitly, since create mode adds no rows and fires no
        ' RowsAdded event here.
        setOkToCreate()


    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enables the Create/Save button only when the grid has at least one row and both name and
    ''' limit are non-blank; the limit is not checked to be numeric here.
    ''' </summary>
    Private Sub setOkToCreate()

        Dim OkToCreate As Boolean = False
        If DataGridView1.RowCount > 0 And Not String.IsNullOrWhiteSpace(TextBoxLimit.Text) And Not String.IsNullOrWhiteSpace(TextBoxName.Text) Then
            OkToCreate = True
        End If
        ButtonCreate.Enabled = OkToCreate

    End Sub

    Private Sub ButtonAddIncidentCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddIncidentCode.Click

        ' Uses the combo's Text, so a typed value that is not in the list is also accepted.
        If String.IsNullOrWhiteSpace(ComboBoxIncidentCodes.Text) Then
            topMostMsgBox("No incident type entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        If AlreadyInGrid(ClassPrioritisations.AppliesTo.IncidentType, ComboBoxIncidentCodes.Text) Then
            topMostMsgBox("Already entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim nrow As New DataGridViewRow
        DataGridView1.Rows.Add(nrow) ' add new row
        Dim rowIndex = DataGridView1.RowCount - 1
        ' Column 0 stores the display string from AppliesString, and AlreadyInGrid matches against
        ' that same string.
        DataGridView1.Rows(rowIndex).Cells(0).Value = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentType)
        DataGridView1.Rows(rowIndex).Cells(1).Value = ComboBoxIncidentCodes.Text

    End Sub

    Private Sub ButtonAddRiskCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddRiskCategory.Click

        If String.IsNullOrWhiteSpace(ComboBoxRiskCategories.Text) Then
            topMostMsgBox("No risk category selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        If AlreadyInGrid(ClassPrioritisations.AppliesTo.LifeRiskCategory, ComboBoxRiskCategories.Text) Then
            topMostMsgBox("Already entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim nrow As New DataGridViewRow
        DataGridView1.Rows.Add(nrow) ' add new row
        Dim rowIndex = DataGridView1.RowCount - 1
        DataGridView1.Rows(rowIndex).Cells(0).Value = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.LifeRiskCategory)
        DataGridView1.Rows(rowIndex).Cells(1).Value = ComboBoxRiskCategories.Text

    End Sub

    Private Sub ButtonAddIncidentNumbers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddIncidentNumbers.Click

        If String.IsNullOrWhiteSpace(TextBoxIncidentNumbers.Text) Then
            topMostMsgBox("No number(s) entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim Duplicates As New System.Text.StringBuilder

        ' Commas become spaces before splitting, so "12, 15 20" gives "12", "", "15" and "20"; the
        ' empty piece is skipped below, while tabs or line breaks are not separators and make a
        ' piece fail to parse.
        Dim numbers() As String = TextBoxIncidentNumbers.Text.Replace(",", " ").Split(" "c)
        For Each num In numbers
            If Not String.IsNullOrWhiteSpace(num) Then
                Dim i As Long = -1
                ' "abc" fails to parse, and "0" or "-3" parse but are rejected by the positive
                ' test; "007" becomes 7 and is stored as "7", so leading zeros cannot create a
                ' duplicate.
                If Long.TryParse(num, i) Then
                    If i > 0 Then
                        If AlreadyInGrid(ClassPrioritisations.AppliesTo.IncidentNumber, CStr(i)) Then
                            ' is in grid
                            If Duplicates.Length > 0 Then
                                Duplicates.Append(vbCrLf)
                            End If
                            ' Records the text as typed, not the parsed number, so the user sees
                            ' exactly what was rejected.
                            Duplicates.Append(num)
                        Else
                            Dim nrow As New DataGridViewRow
                            DataGridView1.Rows.Add(nrow) ' add new row
                            Dim rowIndex = DataGridView1.RowCount - 1
                            DataGridView1.Rows(rowIndex).Cells(0).Value = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentNumber)
                            DataGridView1.Rows(rowIndex).Cells(1).Value = CStr(i)
                        End If

                    Else
                        ' number isn't an incident number
                        If Duplicates.Length > 0 Then
                            Duplicates.Append(vbCrLf)
                        End If
                        Duplicates.Append(num)
                    End If
                Else
                    ' num is not an integer
                    If Not String.IsNullOrWhiteSpace(num) Then
                        If Duplicates.Length > 0 Then
                            Duplicates.Append(vbCrLf)
                        End If
                        Duplicates.Append(num)
                    End If
                End If

            End If
        Next

        ' Lists every rejected or duplicate entry in one message, one per line; valid numbers from
        ' the same entry have already been added.
        If Duplicates.Length > 0 Then
            topMostMsgBox(String.Format("The following were not added to the grid{0}{1}", vbCrLf, Duplicates.ToString), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If

    End Sub

    ''' <summary>
    ''' Scans every grid row and returns True at the first row whose column 0 equals the kind's
    ''' AppliesString and whose column 1 equals value, ignoring case; both cells must hold values,
    ''' which the form's own add paths always set.
    ''' </summary>
    Private Function AlreadyInGrid(appliesTo As ClassPrioritisations.AppliesTo, value As String) As Boolean

        Dim exists As Boolean = False
        For Each row In DataGridView1.Rows
            Dim r = DirectCast(row, DataGridViewRow)
            Dim p = r.Cells(0).Value.ToString
            Dim i = r.Cells(1).Value.ToString
            Select Case appliesTo
                Case ClassPrioritisations.AppliesTo.IncidentNumber
                    If p = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentNumber) AndAlso i.ToUpper = value.ToUpper Then
                        exists = True
                        Exit For
                    End If
                Case ClassPrioritisations.AppliesTo.IncidentType
                    If p = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentType) AndAlso i.ToUpper = value.ToUpper Then
                        exists = True
                        Exit For
                    End If
                Case ClassPrioritisations.AppliesTo.LifeRiskCategory
                    If p = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.LifeRiskCategory) AndAlso i.ToUpper = value.ToUpper Then
                        exists = True
                        Exit For
                    End If
                Case Else
                    ' An unrecognised kind raises an error only when the grid has at least one
                    ' row, because the check runs inside the loop.
                    Throw New Exception("AppliesTo value not recognised")
            End Select
        Next

        Return exists

    End Function

    ''' <summary>
    ''' Deleting rows can leave the grid empty, so the button state is rechecked.
    ''' </summary>
    Private Sub DataGridView1_NumRowsChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DataGridView1.RowsRemoved
        setOkToCreate()
    End Sub

    Private Sub DataGridView1_RowsAdded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataGridView1.RowsAdded
        setOkToCreate()
    End Sub

    Private Sub TextBoxName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxName.TextChanged
        setOkToCreate()
    End Sub

    Private Sub TextBoxLimit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxLimit.TextChanged
        setOkToCreate()
    End Sub

    Private Sub ButtonCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreate.Click

        ' The mode comes from the constructor's name, not from the text box.
        If _name = "" Then
            ' check name doesn't already exist
            If Not _ruleSets.NameExists(TextBoxName.Text) Then
                _ruleSets.SaveFromForm(TextBoxName.Text, TextBoxComment.Text, TextBoxLimit.Text, DataGridView1)
                topMostMsgBox(String.Format("'{0}' saved", TextBoxName.Text), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Else
                topMostMsgBox(String.Format("'{0}' already exists", TextBoxName.Text), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            End If

        Else
            ' The name box is disabled in edit mode, so its text still equals the name of the set
            ' being updated.
            _ruleSets.UpdateFromForm(TextBoxName.Text, TextBoxComment.Text, TextBoxLimit.Text, DataGridView1)
            topMostMsgBox("Saved", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If

    End Sub

End Class
