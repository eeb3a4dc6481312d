''' <summary>
''' Display only: nothing here updates its labels or progress bar.
''' </summary>
Public Class frmStoredCostsProgress

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
