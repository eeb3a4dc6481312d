' Stand-in for Excel (Microsoft.Office.Interop.Excel), which has no COM here. Cells live in a
' ClosedXML workbook, so formulas give values when read back; SaveAs writes a real .xlsx file
' (whatever the extension) and Open reads it again.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel
    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks
        ''' <summary>
        ''' Does nothing in this stub, while the real Quit shuts down the Excel application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>
        ''' Template is ignored, and the new workbook always gets Sheet1 to Sheet3, while real Excel
        ''' builds the workbook from a given template.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Return New Workbook(New XLWorkbook(), True)
        End Function

        ''' <summary>
        ''' UpdateLinks and ReadOnly are ignored here, while real Excel opens the workbook read-only
        ''' when ReadOnly is True.
        ''' </summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing,
                             Optional [ReadOnly] As Object = Nothing) As Workbook
            Using fs = File.OpenRead(Filename.Replace("\"c, Path.DirectorySeparatorChar))
                Return New Workbook(New XLWorkbook(fs), False)
            End Using
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Book As XLWorkbook
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Styles As New Styles

        Friend Sub New(book As XLWorkbook, isNew As Boolean)
            Me.Book = book
            Worksheets = New Sheets(Me)
            If isNew Then
                For i = 1 To 3
                    book.Worksheets.Add("Sheet" & i)
                Next
            End If
            Worksheets.Active = Worksheets.Wrap(book.Worksheets.First())
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property

        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing,
                          Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                          Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                          Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange,
                          Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing,
                          Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                          Optional Local As Object = Nothing)
            Using fs = File.Create(CStr(Filename).Replace("\"c, Path.DirectorySeparatorChar))
                Book.SaveAs(fs)
            End Using
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, while real Excel closes the workbook and saves it when
        ''' SaveChanges is True.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly _book As Workbook
        Private ReadOnly _wrappers As New Dictionary(Of IXLWorksheet, Worksheet)
        Private _next As Integer = 4
        Friend Property Active As Worksheet

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        Friend Function Wrap(ws As IXLWorksheet) As Worksheet
            If Not _wrappers.ContainsKey(ws) Then _wrappers(ws) = New Worksheet(ws, _book)
            Return _wrappers(ws)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _book.Book.Worksheets.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return Wrap(_book.Book.Worksheet(CStr(Index)))
                Return Wrap(_book.Book.Worksheet(CInt(Index)))
            End Get
        End Property

        ''' <summary>Inserts before Before, after After, or else before the active sheet; the new sheet becomes active.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing,
                            Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim position As Integer
            If TypeOf After Is _Worksheet Then
                position = CType(After, _Worksheet).Sheet.Position + 1
            ElseIf TypeOf Before Is _Worksheet Then
                position = CType(Before, _Worksheet).Sheet.Position
            Else
                position = If(Active Is Nothing, 1, Active.Sheet.Position)
            End If
            Dim name As String
            Do
                name = "Sheet" & _next
                _next += 1
            Loop While _book.Book.Worksheets.Contains(name)
            Dim ws = _book.Book.Worksheets.Add(name, position)
            Active = Wrap(ws)
            Return Active
        End Function

        Friend Sub Remove(ws As Worksheet)
            _wrappers.Remove(ws.Sheet)
            ws.Sheet.Delete()
            If Active Is ws Then Active = If(Count > 0, Wrap(_book.Book.Worksheet(1)), Nothing)
        End Sub
    End Class

    Public Class _Worksheet
        Friend ReadOnly Sheet As IXLWorksheet
        Friend ReadOnly Book As Workbook
        Private ReadOnly _charts As New ChartObjects

        Friend Sub New(sheet As IXLWorksheet, book As Workbook)
            Me.Sheet = sheet
            Me.Book = book
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber) With {.Kind = "Columns"}
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber) With {.Kind = "Rows"}
            End Get
        End Property

        ''' <summary>From A1 to the last used cell.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                ' The range always starts at A1 here, while real Excel's UsedRange starts at the
                ' first used cell.
                Dim used = Sheet.RangeUsed()
                If used Is Nothing Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, 1, 1, used.LastRow().RowNumber(), used.LastColumn().ColumnNumber())
            End Get
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim first = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Excel.Range.Parse(Me, CStr(Cell1)))
            If Cell2 Is Nothing OrElse TypeOf Cell2 Is System.Reflection.Missing Then Return first
            Dim last = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Excel.Range.Parse(Me, CStr(Cell2)))
            Return New Range(Me, Math.Min(first.Row, last.Row), Math.Min(first.Column, last.Column),
                             Math.Max(first.LastRow, last.LastRow), Math.Max(first.LastColumn, last.LastColumn))
        End Function

        ''' <summary>
        ''' Index is ignored and the whole collection comes back, while real Excel returns a single
        ''' chart object when Index is given.
        ''' </summary>
        Public Function ChartObjects(Optional Index As Object = Nothing) As Object
            Return _charts
        End Function

        Public Sub Activate()
            Book.Worksheets.Active = Me
        End Sub

        Public Sub Delete()
            Book.Worksheets.Remove(Me)
        End Sub
    End Class

    Public Class Worksheet
        Inherits _Worksheet
        Friend Sub New(sheet As IXLWorksheet, book As Workbook)
            MyBase.New(sheet, book)
        End Sub
    End Class

    Public Class Styles
        Private ReadOnly _styles As New Dictionary(Of String, Style)(StringComparer.OrdinalIgnoreCase)
        Public Function Add(Name As String, Optional BasedOn As Object = Nothing) As Style
            Dim s As New Style With {.Name = Name}
            _styles(Name) = s
            Return s
        End Function
        Friend Function Find(name As String) As Style
            Dim s As Style = Nothing
            Return If(_styles.TryGetValue(name, s), s, Nothing)
        End Function
    End Class

    Public Class Style
        Public Property Name As String
        Public ReadOnly Property Interior As New Interior
    End Class

    Public Class Interior
        Public Property Color As Object
        Public Property ColorIndex As Object
    End Class

    Public Class Font
        Public Property Color As Object
        Public Property ColorIndex As Object
        Public Property Bold As Object
        Public Property Italic As Object
        Public Property Size As Object
    End Class

    Public Class Border
        Public Property LineStyle As Object
    End Class

    Public Class Borders
        Private ReadOnly _edges As New Dictionary(Of Integer, Border)
        Public Property LineStyle As Object
        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                If Not _edges.ContainsKey(Index) Then _edges(Index) = New Border
                Return _edges(Index)
            End Get
        End Property
    End Class

    Public Class Comment
        Private ReadOnly _text As String
        Friend Sub New(text As String)
            _text = text
        End Sub
        ''' <summary>
        ''' Arguments are ignored, so the text is never changed, while real Excel replaces or
        ''' inserts text when String is given.
        ''' </summary>
        Public Function Text(Optional [String] As Object = Nothing, Optional Start As Object = Nothing,
                             Optional Overwrite As Object = Nothing) As String
            Return _text
        End Function
    End Class
End Namespace
