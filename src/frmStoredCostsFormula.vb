Public Class frmStoredCostsFormula
    Private mparent As frmStoredCostsCreateDb

    'constructor
    Public Sub New(ByVal parentform As frmStoredCostsCreateDb)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        mparent = parentform
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' If either field is empty, the dialog stays open and the parent is not changed.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        'Both name and formula must be entered
        If TextBoxFormula.Text = "" Or TextBoxFormulaName.Text = "" Then
            MsgBox("Both the expression and its name must be entered", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        'Return the formula specified to the calling form
        mparent.FormulaName = TextBoxFormulaName.Text
        mparent.Formula = TextBoxFormula.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
