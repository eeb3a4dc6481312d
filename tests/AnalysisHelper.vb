Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

''' <summary>Drives frmResults when an analysis opens it: reads its list, exports it to a workbook, closes it.</summary>
Public Class ResultsReader
    Public ReadOnly Rows As New List(Of String())
    Public ReadOnly Workbook As String = TestHost.NewFile(".xlsx")
    Private ReadOnly _handled As New HashSet(Of Form)

    Public Sub OnDialog(f As Form)
        Dim results = TryCast(f, frmResults)
        If results IsNot Nothing AndAlso _handled.Add(results) Then
            For Each item As ListViewItem In results.lvData.Items
                Rows.Add(item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
            Next
            results.cmdExport.PerformClick()
            results.Close()
        ElseIf f.GetType().Name = "DialogForm" Then
            TestHost.FileDialogAnswer(Workbook)(f)
        End If
    End Sub

    Public Function Sheet(name As String) As ClosedXML.Excel.IXLWorksheet
        Return New ClosedXML.Excel.XLWorkbook(TestHost.LocalPath(Workbook)).Worksheet(name)
    End Function
End Class
