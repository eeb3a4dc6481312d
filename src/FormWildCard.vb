''' <summary>
''' Edits a text value shared through the parent's xferBuffer, and writes it back only when OK is
''' pressed with non-blank, changed text.
''' </summary>
Public Class FormWildCard

    Private _parent As FormDeploymentRule
    Private _inputText As String = ""
    Public Sub New(ByVal parent As FormDeploymentRule)
        ' This call is required by the designer.
        InitializeComponent()
        _parent = parent
        ' Kept as the starting text so that OK can tell whether anything changed.
        _inputText = _parent.xferBuffer
    End Sub
    Private Sub FormWildCard_Load(sender As Object, e As EventArgs) Handles Me.Load
        If String.IsNullOrWhiteSpace(_inputText) = False Then
            TextBoxWildcard.Text = _inputText
            ' Puts the caret after the prefilled text.
            TextBoxWildcard.SelectionStart = TextBoxWildcard.Text.Length
        End If

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim wildresult As DialogResult = Windows.Forms.DialogResult.OK
        ' A blank or unchanged entry reports Cancel and leaves xferBuffer untouched, so callers
        ' see OK only for a real edit.
        If String.IsNullOrWhiteSpace(TextBoxWildcard.Text) Or TextBoxWildcard.Text = _inputText Then
            wildresult = Windows.Forms.DialogResult.Cancel
        Else
            _parent.xferBuffer = TextBoxWildcard.Text
        End If
        DialogResult = wildresult
        Close()
    End Sub
End Class
