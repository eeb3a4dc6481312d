''' <summary>
''' A dialog that lets the user choose one workbook from a list supplied by a FormCompareWorkbooks
''' parent and returns the choice through the parent's BatchWorkbook property. On load it clears
''' that property, lists each workbook's file location in a combo box, preselects the only entry
''' when there is exactly one, and enables OK only while something is selected. The combo index is
''' used directly as the list index, so both must stay in the same order. Closing without pressing
''' OK leaves BatchWorkbook as Nothing.
''' </summary>
Public Class FormBatchWorkbook

    Private _workbooks As List(Of wmWorkbook) = Nothing
    Private _parent As FormCompareWorkbooks = Nothing

    Public Sub New(ByVal parent As FormCompareWorkbooks, ByVal workbooks As List(Of wmWorkbook))
        InitializeComponent()
        _parent = parent
        _workbooks = workbooks
    End Sub

    Private Sub FormBatchWorkbook_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _parent.BatchWorkbook = Nothing

        For Each wk As wmWorkbook In _workbooks
            ComboBoxWorkBooks.Items.Add(wk.fileLocation)
        Next
        If ComboBoxWorkBooks.Items.Count = 1 Then
            ComboBoxWorkBooks.SelectedIndex = 0
        End If
        ButtonOk.Enabled = (Not ComboBoxWorkBooks.SelectedIndex = -1)
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        _parent.BatchWorkbook = _workbooks.Item(ComboBoxWorkBooks.SelectedIndex)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ComboBoxWorkBooks_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxWorkBooks.SelectedIndexChanged
        ButtonOk.Enabled = (Not ComboBoxWorkBooks.SelectedIndex = -1)
    End Sub

End Class
