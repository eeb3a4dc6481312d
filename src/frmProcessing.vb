''' <summary>
''' The shared modeless progress dialog. Callers show it, step prgBar while they work, read
''' CancelClicked between steps and close it themselves.
''' </summary>
Public Class frmProcessing
    ''' <summary>Latched by Cancel; the form stays open until its caller closes it.</summary>
    Public CancelClicked As Boolean = False

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        CancelClicked = True
    End Sub
End Class
