''' <summary>
''' Dialog that collects a name and optional comment for a copy of a modelling set, checks the name
''' against existing sets of the kind chosen at construction, and hands the accepted values back
''' through the parent form's newSetName and newSetComment fields. Loading clears those two fields
''' first, so they stay empty if the user cancels or any check fails. Only a successful OK fills
''' them before closing.
''' </summary>
Public Class FormCopySet
    Dim _parent As frmManageModellingSet            'reference to the parent
    Dim _setType As ModellingSet

    Sub New(ByVal parent As frmManageModellingSet, ByVal setType As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _parent = parent
        ' The integer is cast to the enum without a range check, so a value outside the supported
        ' cases is only caught by the Case Else when OK is pressed.
        _setType = CType(setType, ModellingSet)
    End Sub

    Private Sub FormCopySet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelDescription.Text = "Create a copy of " + _parent.setName
        'clear out any old names from parent form
        _parent.newSetName = ""
        _parent.newSetComment = ""
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim alSetNames As ArrayList

        ' Only a completely empty name is rejected here; a name made of spaces passes this test.
        If TextBoxName.Text = "" Then
            topMostMsgBox("No name has been entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        'check for another set with the same name
        Select Case _setType
            ' Appliance and Station copies are checked by TableNameOk as well as for duplicates,
            ' and their duplicate check is against a list of tables rather than a name column.
            Case ModellingSet.Appliances
                If TableNameOk(TextBoxName.Text) = False Then
                    topMostMsgBox("Table name is not valid" & vbCrLf & "(Can contain alphanumeric and _ characters only)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
                alSetNames = New ArrayList
                GetArrayListOfRSTTables(alSetNames)
                If IsInArrayList(alSetNames, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            ' Shifts, named periods, deployment rules and prioritisation sets each check for
            ' duplicates against the name column of their own table.
            Case ModellingSet.Shifts
                alSetNames = New ArrayList
                PopulateArrayListFromDatabase(alSetNames, "SELECT ShiftName FROM tblShiftSystems")
                If IsInArrayList(alSetNames, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            Case ModellingSet.NamedPeriods
                alSetNames = New ArrayList
                PopulateArrayListFromDatabase(alSetNames, "SELECT entName FROM tblNamedPeriods")
                If IsInArrayList(alSetNames, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            Case ModellingSet.DeploymentRules
                alSetNames = New ArrayList
                PopulateArrayListFromDatabase(alSetNames, "SELECT entName FROM tblDeploymentRules")
                If IsInArrayList(alSetNames, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            Case ModellingSet.Stations
                If TableNameOk(TextBoxName.Text) = False Then
                    topMostMsgBox("Table name is not valid" & vbCrLf & "(Can contain alphanumeric and _ characters only)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
                alSetNames = New ArrayList
                GetArrayListOfSSTTables(alSetNames)
                If IsInArrayList(alSetNames, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            Case ModellingSet.Prioritisation
                alSetNames = New ArrayList
                PopulateArrayListFromDatabase(alSetNames, "SELECT entName FROM tblPrioritisationRules")
                If IsInArrayList(alSetNames, TextBoxName.Text) Then
                    topMostMsgBox(TextBoxName.Text & " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            ' Any other set type is refused with an error, leaving the parent's fields empty.
            Case Else
                topMostMsgBox("Modelling set not supported", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                Exit Sub
        End Select

        'put the name and comment back on the parent form
        _parent.newSetName = TextBoxName.Text
        ' An empty comment leaves newSetComment as the empty string set on load.
        If TextBoxComment.Text <> "" Then
            ' Longer comments are cut to 255 characters, so a 300-character comment keeps only its
            ' first 255.
            If TextBoxComment.Text.Length > 255 Then
                _parent.newSetComment = Strings.Left(TextBoxComment.Text, 255)
            Else
                _parent.newSetComment = TextBoxComment.Text
            End If
        End If
        ' No DialogResult is set before closing, so OK and Cancel are told apart only by whether
        ' newSetName is empty.
        Me.Close()
    End Sub
End Class
