Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

''' <summary>Drives frmResults when an analysis opens it: reads its list, exports it to a workbook, closes it.</summary>
Public Class ResultsReader
    Public ReadOnly Rows As New List(Of String())
    ''' <summary>The code's default extension: the workbook is written as xlsx content all the same.</summary>
    Public ReadOnly Workbook As String = TestHost.NewFile(".xls")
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
        Using stream = IO.File.OpenRead(TestHost.LocalPath(Workbook))
            Return New ClosedXML.Excel.XLWorkbook(stream).Worksheet(name)
        End Using
    End Function
End Class
