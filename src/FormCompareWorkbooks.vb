' Lets the user pick one base-case Excel workbook and a list of scenario workbooks, then either
' runs a comparison directly or, in batch setup/edit mode, hands the selection back to the batch
' form by closing as a dialog. Workbooks come from a file dialog (openWorkbook) or from the
' batch's own workbooks through FormBatchWorkbook, which returns its choice through BatchWorkbook.
' Every selection path ends in setEnabled, which gates adding a scenario on both workbooks having
' the same non-zero type. Duplicate and base-equals-scenario checks compare ToString values, and
' the Compare button needs a typed base case plus at least one listed scenario.
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.sisLib

Public Class FormCompareWorkbooks

    Private _sis As MapModeller = Nothing
    Private _baseCaseWorkbook As wmWorkbook = Nothing
    Private _scenarioWorkbook As wmWorkbook = Nothing
    ''' <summary>
    ''' Supplied only when the form is opened from the batch form; the Load handler and both link
    ''' handlers dereference it in batch modes.
    ''' </summary>
    Private _formBatch As FormBatch = Nothing
    ''' <summary>
    ''' Set from outside, by FormBatchWorkbook which is given this form; the link handlers read it
    ''' once that dialog returns OK.
    ''' </summary>
    Private _batchWorkbook As wmWorkbook = Nothing

    Public Sub New(ByVal sis As MapModeller, Optional ByVal formBatch As FormBatch = Nothing)
        InitializeComponent()
        _sis = sis
        If Not (IsNothing(formBatch)) Then _formBatch = formBatch
    End Sub

    Private Sub FormCompareWorkbooks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The retain-database option is only offered when the machine's host name matches one
        ' fixed name; elsewhere retainDatabase is always False.
        If ((System.Net.Dns.GetHostName = "devmachine.example")) Then
            CheckBoxRetainDatabase.Visible = True
        End If

        If (gvRunMode = RunMode.BatchSetup) Or (gvRunMode = RunMode.BatchEdit) Then
            ButtonCompare.Text = "Save to batch"
            Me.Text = "Compare operation in batch"

            'If there is the possibility that a comparison operation may be added to the batch
            'then add a link to show the workbooks which have already been added to the batch
            If _formBatch.NumComparableWorkbooks > 0 Then
                LinkLabelBaseFromBatch.Visible = True
                LinkLabelScenarioFromBatch.Visible = True
            End If
        End If

        If (gvRunMode = RunMode.BatchEdit) Then ' This form is being used to edit an existing batch operation
            ' Editing restores the previously saved output file name from the profile so the
            ' compare keeps writing to the same file.
            LabelExcelFileName.Text = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")

            'Set the base case and scenario lists
            If Not IsNothing(_formBatch.workbookBaseCase) Then
                _baseCaseWorkbook = _formBatch.workbookBaseCase
                TextBoxBaseCase.Text = _baseCaseWorkbook.fileLocation
                LabelBaseCase.Text = String.Format("( {0} )", _baseCaseWorkbook.workbookTypeCaption)
                LabelBaseCase.Visible = True
            End If

            If Not IsNothing(_formBatch.workbookScenarios) Then
                For Each workbook As wmWorkbook In _formBatch.workbookScenarios
                    ListBoxScenarios.Items.Add(workbook)
                Next
                ' Batch-edit restores skip setEnabled, so Compare is re-enabled here directly:
                ' base type must be non-zero and the list non-empty.
                ButtonCompare.Enabled = (CBool(_baseCaseWorkbook.workbookType) And (ListBoxScenarios.Items.Count > 0))
            End If
        End If
    End Sub

    Public Property BatchWorkbook() As wmWorkbook
        Get
            Return _batchWorkbook
        End Get
        Set(ByVal value As wmWorkbook)
            _batchWorkbook = value
        End Set
    End Property

    Public ReadOnly Property BaseCase() As wmWorkbook
        Get
            Return _baseCaseWorkbook
        End Get
    End Property

    ''' <summary>
    ''' Always returns a new wmWorkbook, even when the dialog is cancelled; callers treat a Nothing
    ''' fileLocation as "nothing chosen".
    ''' </summary>
    Private Function openWorkbook() As wmWorkbook
        'Get the location of the user selected Excel file that will be the workbook to use as a report model
        Dim workbook As New wmWorkbook
        Dim lastPath As String = _sis.GetProfileStr("WorkloadModeller::Excel::LastPath$", "")
        Using dlgFileLoad As New OpenFileDialog()
        With dlgFileLoad
            .CheckFileExists = True
            .CheckPathExists = True
            .Title = "Select a Workload Modeller Excel workbook"
            .Filter = "Excel Workbook|*.xls;*.xlsx"
            .Multiselect = False
            If (lastPath <> "") Then .InitialDirectory = lastPath
            If (.ShowDialog() = DialogResult.OK) Then
                Dim filePath As String = .FileName
                ' Stores only the folder part, e.g. C:\Data\Model.xlsx saves C:\Data, so the next
                ' dialog opens there.
                _sis.SetProfileStr("WorkloadModeller::Excel::LastPath$", filePath.Substring(0, filePath.LastIndexOf("\")))
                workbook.openWorkbook(filePath)
            End If
        End With
        End Using

        Return workbook
    End Function

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Close()
    End Sub

    Private Sub ButtonBrowseBaseCase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseBaseCase.Click
        _baseCaseWorkbook = openWorkbook()
        TextBoxBaseCase.Text = _baseCaseWorkbook.fileLocation

        ' A cancelled dialog leaves fileLocation Nothing, so the label is hidden and adding
        ' scenarios is blocked until a base case is chosen.
        If IsNothing(_baseCaseWorkbook.fileLocation) Then
            LabelBaseCase.Visible = False
            ButtonAddScenario.Enabled = False
            Exit Sub
        End If

        LabelBaseCase.Text = String.Format("( {0} )", _baseCaseWorkbook.workbookTypeCaption)
        LabelBaseCase.Visible = True
        ' Re-evaluated here because a scenario may already be pending and its type must match the
        ' new base case.
        setEnabled(ButtonAddScenario)

        ' check if the base case is already in the list
        For Each workbook As wmWorkbook In ListBoxScenarios.Items
            ' Only warns; the base case is kept and the matching scenario stays in the list.
            If workbook.ToString = _baseCaseWorkbook.ToString Then topMostMsgBox("Base case is in the list of scenarios", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        Next
    End Sub

    Private Sub ButtonBrowseScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseScenario.Click
        _scenarioWorkbook = openWorkbook()
        TextBoxScenario.Text = _scenarioWorkbook.fileLocation

        If (IsNothing(_scenarioWorkbook.fileLocation)) Then
            LabelScenario.Visible = False
            ButtonAddScenario.Enabled = False
            Exit Sub
        End If

        LabelScenario.Text = String.Format("( {0} )", _scenarioWorkbook.workbookTypeCaption)
        LabelScenario.Visible = True
        ' setEnabled must run before the checks below so their ButtonAddScenario.Enabled = False
        ' is not overwritten.
        setEnabled(ButtonAddScenario)

        ' check if the scenario is already in the list
        For Each workbook As wmWorkbook In ListBoxScenarios.Items
            ' Workbooks are matched on ToString, which is also the text the ListBox shows for each
            ' item.
            If workbook.ToString = _scenarioWorkbook.ToString Then
                topMostMsgBox("This scenario is already in the list of scenarios", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                ButtonAddScenario.Enabled = False
            End If
        Next
        ' check if the scenario is the same as the base case
        If Not IsNothing(_baseCaseWorkbook) AndAlso _baseCaseWorkbook.ToString = _scenarioWorkbook.ToString Then
            topMostMsgBox("This is the base case", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            ButtonAddScenario.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Enables the control only when both workbooks exist, both types are non-zero and the types
    ''' are equal; e.g. base type 2 and scenario type 2 enables, while scenario type 0 or 3
    ''' disables.
    ''' </summary>
    Private Sub setEnabled(ByVal formControl As Windows.Forms.Control)
        'If a base case and scenario have been specified and the workbook types
        'are the same then enable the specified control
        Dim enable As Boolean = False

        If (Not IsNothing(_baseCaseWorkbook) And Not IsNothing(_scenarioWorkbook)) Then
            ' test for existence of workbook types
            If CBool(_baseCaseWorkbook.workbookType) And CBool(_scenarioWorkbook.workbookType) Then
                enable = _baseCaseWorkbook.workbookType = _scenarioWorkbook.workbookType
            End If
        End If

        formControl.Enabled = enable
    End Sub

    Private Sub ButtonAddScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddScenario.Click
        ListBoxScenarios.Items.Add(_scenarioWorkbook)

        ' Clearing the pending scenario means another must be browsed or picked before Add becomes
        ' available again.
        _scenarioWorkbook = Nothing
        TextBoxScenario.Text = Nothing
        LabelScenario.Visible = False
        ButtonAddScenario.Enabled = False

        ButtonCompare.Enabled = (CBool(_baseCaseWorkbook.workbookType) And (ListBoxScenarios.Items.Count > 0))
    End Sub

    Private Sub ButtonRemoveScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveScenario.Click
        ' SelectedIndex is -1 when nothing is selected; the button is normally disabled then by
        ' ListBoxScenarios_SelectedIndexChanged.
        If ListBoxScenarios.SelectedIndex <> -1 Then
            ListBoxScenarios.Items.Remove(ListBoxScenarios.SelectedItem)
        Else
            topMostMsgBox("No scenario selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If
        ' Removing the last scenario disables Compare again.
        ButtonCompare.Enabled = (CBool(_baseCaseWorkbook.workbookType) And (ListBoxScenarios.Items.Count > 0))
    End Sub

    Private Sub ButtonCompare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCompare.Click
        'Compare workbooks
        Dim scenarios As New List(Of wmWorkbook)
        ' Copies the list items so Compare gets a plain List independent of the ListBox.
        For Each workbook As wmWorkbook In ListBoxScenarios.Items
            scenarios.Add(workbook)
        Next
        'promptForExcelFile (check if workbook already exists) and compare workbooks
        If promptForExcelFile(_sis, "", LabelExcelFileName) Then
            If (gvRunMode = RunMode.User) Then
                ' Disable the form buttons to prevent the user pressing "Close"
                ButtonCompare.Enabled = False
                ButtonClose.Enabled = False
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim compareSuccess As Boolean = False
                Try
                    ' Gives the workbook a reference to this form so it can drive setStatus during
                    ' the run.
                    _baseCaseWorkbook.UpdateForm = Me
                    compareSuccess = _baseCaseWorkbook.Compare(scenarios, LabelExcelFileName.Text)

                Catch ex As Exception
                    topMostMsgBox("An error as occurred: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                End Try

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                ButtonCompare.Enabled = True
                ButtonClose.Enabled = True

                ' If Compare threw, compareSuccess is still False, so the "failed" message follows
                ' the error message.
                If compareSuccess Then
                    topMostMsgBox("Comparison completed", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
                Else
                    topMostMsgBox("Comparison failed" & vbNewLine & vbNewLine & _baseCaseWorkbook.ErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                End If


            Else  ' gvRunMode is the run mode from a form launched from the batch form
                ' In batch modes nothing is compared; setting DialogResult closes the modal form
                ' so the batch form can read BaseCase and the chosen workbooks.
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If

    End Sub

    ''' <summary>
    ''' Null, empty or whitespace status hides the activity label instead of showing blank text.
    ''' </summary>
    Public Sub setStatus(ByVal status As String)
        If String.IsNullOrWhiteSpace(status) Then
            LabelActivity.Visible = False
        Else
            LabelActivity.Text = status
            LabelActivity.Visible = True
        End If
    End Sub


    Public ReadOnly Property retainDatabase() As Boolean
        Get
            ' Requires Visible as well as Checked, so a checked but hidden box never counts.
            If (CheckBoxRetainDatabase.Visible And CheckBoxRetainDatabase.Checked) Then
                retainDatabase = True
            Else
                retainDatabase = False
            End If

        End Get
    End Property

    Private Sub LinkLabelBaseFromBatch_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelBaseFromBatch.LinkClicked
        ' Offers the workbooks already in the batch rather than files on disk; the pick arrives
        ' via BatchWorkbook.
        Dim workbooks As List(Of wmWorkbook) = _formBatch.getComparableWorkbooks

        Dim formBatchWorkbook As New FormBatchWorkbook(Me, workbooks) With {.StartPosition = FormStartPosition.CenterParent}

        If formBatchWorkbook.ShowDialog = DialogResult.OK Then
            ' The same checks as the browse path follow, but there is no Nothing test, so an OK
            ' result relies on BatchWorkbook having been set.
            _baseCaseWorkbook = _batchWorkbook
            TextBoxBaseCase.Text = _baseCaseWorkbook.fileLocation
            LabelBaseCase.Text = String.Format("( {0} )", _baseCaseWorkbook.workbookTypeCaption)
            LabelBaseCase.Visible = True
            setEnabled(ButtonAddScenario)

            ' check if the base case is already in the list
            For Each workbook As wmWorkbook In ListBoxScenarios.Items
                If workbook.ToString = _baseCaseWorkbook.ToString Then topMostMsgBox("Base case is in the list of scenarios", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Next
        End If
    End Sub

    Private Sub LinkLabelScenarioFromBatch_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelScenarioFromBatch.LinkClicked
        Dim workbooks As List(Of wmWorkbook) = _formBatch.getComparableWorkbooks

        Dim formBatchWorkbook As New FormBatchWorkbook(Me, workbooks) With {.StartPosition = FormStartPosition.CenterParent}

        If formBatchWorkbook.ShowDialog = DialogResult.OK Then
            ' Mirrors ButtonBrowseScenario_Click for a workbook taken from the batch, including
            ' the ordering of setEnabled before the duplicate checks.
            _scenarioWorkbook = _batchWorkbook
            TextBoxScenario.Text = _scenarioWorkbook.fileLocation

            LabelScenario.Text = String.Format("( {0} )", _scenarioWorkbook.workbookTypeCaption)
            LabelScenario.Visible = True
            setEnabled(ButtonAddScenario)

            ' check if the scenario is already in the list
            For Each workbook As wmWorkbook In ListBoxScenarios.Items
                If workbook.ToString = _scenarioWorkbook.ToString Then
                    topMostMsgBox("This scenario is already in the list of scenarios", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    ButtonAddScenario.Enabled = False
                End If
            Next

            ' check if the scenario is the same as the base case
            If Not IsNothing(_baseCaseWorkbook) AndAlso _baseCaseWorkbook.ToString = _scenarioWorkbook.ToString Then
                topMostMsgBox("This is the base case", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                ButtonAddScenario.Enabled = False
            End If
        End If
    End Sub

    Private Sub ListBoxScenarios_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxScenarios.SelectedIndexChanged
        ' Keeps Remove usable only while a scenario is selected.
        ButtonRemoveScenario.Enabled = ListBoxScenarios.SelectedIndex <> -1
    End Sub
End Class
