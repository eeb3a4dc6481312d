' Part of the Excel stand-in: ranges over the ClosedXML cells. A value written is typed as Excel
' types an entry: "=" starts a formula, an apostrophe keeps text, numbers and times become
' numbers, "" or Nothing leaves the cell empty. Formatting is recorded on the range only.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel
    Public Class Range
        Private ReadOnly _sheet As _Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Friend ReadOnly LastRow As Integer
        Friend ReadOnly LastColumn As Integer
        Friend Property Kind As String = "Cells"
        Public Property HorizontalAlignment As Object
        Public Property Orientation As Object
        Public ReadOnly Property Interior As New Interior
        Public ReadOnly Property Font As New Font
        Private ReadOnly _borders As New Borders
        Private Shared ReadOnly TimePattern As New Regex("^\s*(?:(\d+)\.)?(\d{1,2}):(\d{2})(?::(\d{2}(?:\.\d+)?))?\s*$")

        Friend Sub New(sheet As _Worksheet, row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer)
            _sheet = sheet
            Me.Row = row
            Me.Column = column
            Me.LastRow = lastRow
            Me.LastColumn = lastColumn
        End Sub

        ''' <summary>An A1 reference ("B5", "$A$1:$C$9", "A:A"); of several areas, the first.</summary>
        Friend Shared Function Parse(sheet As _Worksheet, address As String) As Range
            Dim area = address.Split(","c)(0).Replace("$", "")
            Dim ends = area.Split(":"c)
            Dim a = Cell(ends(0), True), b = Cell(ends(ends.Length - 1), False)
            Return New Range(sheet, a(0), a(1), b(0), b(1))
        End Function

        Private Shared Function Cell(reference As String, first As Boolean) As Integer()
            Dim m = Regex.Match(reference.ToUpperInvariant(), "^([A-Z]*)(\d*)$")
            Dim col = If(m.Groups(1).Value = "", If(first, 1, XLHelper.MaxColumnNumber), XLHelper.GetColumnNumberFromLetter(m.Groups(1).Value))
            Dim row = If(m.Groups(2).Value = "", If(first, 1, XLHelper.MaxRowNumber), Integer.Parse(m.Groups(2).Value))
            Return {row, col}
        End Function

        Private ReadOnly Property Target As IXLRange
            Get
                Return _sheet.Sheet.Range(Row, Column, LastRow, LastColumn)
            End Get
        End Property

        Private ReadOnly Property FirstCell As IXLCell
            Get
                Return _sheet.Sheet.Cell(Row, Column)
            End Get
        End Property

        Private Iterator Function UsedCells() As IEnumerable(Of IXLCell)
            Dim used = _sheet.Sheet.RangeUsed()
            If used Is Nothing Then Return
            For r = Row To Math.Min(LastRow, used.LastRow().RowNumber())
                For c = Column To Math.Min(LastColumn, used.LastColumn().ColumnNumber())
                    Yield _sheet.Sheet.Cell(r, c)
                Next
            Next
        End Function

        Private Function Cells() As IEnumerable(Of IXLCell)
            ' A range reaching the sheet's last row or column is written only over the used area,
            ' where Excel fills every cell of it.
            If LastRow = XLHelper.MaxRowNumber OrElse LastColumn = XLHelper.MaxColumnNumber Then Return UsedCells()
            Return Target.Cells(False)
        End Function

        ''' <summary>The cell at (row, column) from this range's corner; on a Columns range, the n-th column.</summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                If TypeOf RowIndex Is String Then Return Parse(_sheet, CStr(RowIndex))
                If ColumnIndex Is Nothing OrElse TypeOf ColumnIndex Is System.Reflection.Missing Then
                    Dim n = CInt(RowIndex)
                    If Kind = "Columns" Then Return New Range(_sheet, Row, Column + n - 1, LastRow, Column + n - 1)
                    If Kind = "Rows" Then Return New Range(_sheet, Row + n - 1, Column, Row + n - 1, LastColumn)
                    Dim width = LastColumn - Column + 1
                    Return New Range(_sheet, Row + (n - 1) \ width, Column + (n - 1) Mod width, Row + (n - 1) \ width, Column + (n - 1) Mod width)
                End If
                Dim r = Row + CInt(RowIndex) - 1, c = Column + CInt(ColumnIndex) - 1
                Return New Range(_sheet, r, c, r, c)
            End Get
            Set(value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        Private Shared Function Read(cell As IXLCell) As Object
            Dim v = cell.Value
            If v.IsBlank Then Return Nothing
            If v.IsNumber Then Return v.GetNumber()
            If v.IsBoolean Then Return v.GetBoolean()
            If v.IsDateTime Then Return v.GetDateTime().ToOADate()
            If v.IsTimeSpan Then Return v.GetTimeSpan().TotalDays
            If v.IsError Then Return v.ToString()
            Return v.GetText()
        End Function

        Private Shared Sub Write(cell As IXLCell, value As Object)
            If TypeOf value Is Range Then value = CType(value, Range).Value
            If value Is Nothing OrElse IsDBNull(value) Then
                cell.Clear(XLClearOptions.Contents)
                Return
            End If
            If TypeOf value Is String Then
                Dim s = CStr(value)
                Dim number As Double
                Dim m = TimePattern.Match(s)
                If s = "" Then
                    cell.Clear(XLClearOptions.Contents)
                ElseIf s.StartsWith("=") Then
                    cell.FormulaA1 = s.Substring(1)
                ElseIf s.StartsWith("'") Then
                    cell.Value = s.Substring(1)
                ElseIf Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, number) AndAlso Not Double.IsNaN(number) AndAlso
                    Not Double.IsInfinity(number) Then
                    cell.Value = number
                ElseIf m.Success Then
                    ' A time typed in becomes a day fraction shown as a time, as Excel formats it.
                    Dim days = If(m.Groups(1).Success, Double.Parse(m.Groups(1).Value), 0)
                    Dim seconds = If(m.Groups(4).Success, Double.Parse(m.Groups(4).Value, CultureInfo.InvariantCulture), 0)
                    cell.Value = days + (CInt(m.Groups(2).Value) * 3600 + CInt(m.Groups(3).Value) * 60 + seconds) / 86400
                    If cell.Style.NumberFormat.Format = "" AndAlso cell.Style.NumberFormat.NumberFormatId = 0 Then
                        cell.Style.NumberFormat.Format = If(m.Groups(4).Success, "h:mm:ss", "h:mm")
                    End If
                Else
                    cell.Value = s
                End If
            ElseIf TypeOf value Is Boolean Then
                cell.Value = CBool(value)
            ElseIf TypeOf value Is Date Then
                cell.Value = CDate(value).ToOADate()
            ElseIf Double.IsNaN(CDbl(value)) OrElse Double.IsInfinity(CDbl(value)) Then
                cell.Value = CDbl(value).ToString(CultureInfo.InvariantCulture)
            Else
                cell.Value = CDbl(value)
            End If
        End Sub

        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                ' Only the first cell is read and dates come back as serial numbers, where Excel
                ' gives an array for several cells and a Date for a date cell; RangeValueDataType
                ' is ignored.
                Return Read(FirstCell)
            End Get
            Set(value As Object)
                For Each c In Cells()
                    ' The one value goes into every cell, and an array is not spread over the
                    ' cells as in Excel.
                    Write(c, value)
                Next
            End Set
        End Property

        Public Property Value2 As Object
            Get
                Return Read(FirstCell)
            End Get
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        Public Property Formula As Object
            Get
                Return If(FirstCell.HasFormula, "=" & FirstCell.FormulaA1, Read(FirstCell))
            End Get
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        Public Property Text As Object
            Get
                Return FirstCell.GetFormattedString()
            End Get
            Set(value As Object)
                ' Excel's Text is read-only, but here setting it writes the value.
                Me.Value = value
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return FirstCell.Style.NumberFormat.Format
            End Get
            Set(value As Object)
                Target.Style.NumberFormat.Format = CStr(value)
            End Set
        End Property

        ''' <summary>A style added to the workbook, applied by name: its interior colour fills the cells.</summary>
        Public Property Style As Object
            Get
                ' This is always Nothing here, while Excel returns the applied Style.
                Return Nothing
            End Get
            Set(value As Object)
                ' An unknown style name is ignored here, where Excel raises an error.
                Dim s = _sheet.Book.Styles.Find(CStr(value))
                If s IsNot Nothing AndAlso s.Interior.Color IsNot Nothing Then
                    Target.Style.Fill.BackgroundColor = XLColor.FromColor(Drawing.ColorTranslator.FromOle(CInt(s.Interior.Color)))
                End If
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If Kind = "Columns" Then Return LastColumn - Column + 1
                If Kind = "Rows" Then Return LastRow - Row + 1
                Return (LastColumn - Column + 1) * (LastRow - Row + 1)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(_sheet, Row, Column, LastRow, LastColumn) With {.Kind = "Rows"}
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(_sheet, Row, Column, LastRow, LastColumn) With {.Kind = "Columns"}
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(_sheet, 1, Column, XLHelper.MaxRowNumber, LastColumn) With {.Kind = "Columns"}
            End Get
        End Property

        Public Property ColumnWidth As Object
            Get
                Return _sheet.Sheet.Column(Column).Width
            End Get
            Set(value As Object)
                ' At most 256 columns are set, where Excel sets every column of the range.
                For c = Column To Math.Min(LastColumn, Column + 255)
                    _sheet.Sheet.Column(c).Width = CDbl(value)
                Next
            End Set
        End Property

        ''' <summary>Each column as wide as its longest text, estimated in characters.</summary>
        Public Function AutoFit() As Object
            Dim used = _sheet.Sheet.RangeUsed()
            If used Is Nothing Then Return True
            For c = Column To Math.Min(LastColumn, used.LastColumn().ColumnNumber())
                Dim longest = 0
                ' All used rows are measured, not only the range's own rows as in Excel.
                For r = 1 To used.LastRow().RowNumber()
                    longest = Math.Max(longest, _sheet.Sheet.Cell(r, c).GetFormattedString().Length)
                Next
                _sheet.Sheet.Column(c).Width = Math.Max(8.43, longest + 1)
            Next
            Return True
        End Function

        Public Function Merge(Optional Across As Object = Nothing) As Object
            ' Across is ignored, so the whole range is merged, where Excel with Across True merges
            ' each row apart.
            Target.Merge()
            Return True
        End Function

        Public ReadOnly Property Borders(Optional Index As Object = Nothing) As Object
            Get
                If Index Is Nothing OrElse TypeOf Index Is System.Reflection.Missing Then Return _borders
                Return _borders(CType(Index, XlBordersIndex))
            End Get
        End Property

        Public Function BorderAround2(Optional LineStyle As Object = Nothing, Optional Weight As Object = Nothing,
                                      Optional ColorIndex As Object = Nothing, Optional Color As Object = Nothing) As Object
            ' Only LineStyle is recorded, on the Borders object; Weight and the colours are
            ' ignored and no border reaches the cells, unlike Excel.
            _borders.LineStyle = LineStyle
            Return True
        End Function

        Public Function AddComment(Optional Text As Object = Nothing) As Comment
            FirstCell.CreateComment().AddText(CStr(Text))
            Return New Comment(CStr(Text))
        End Function

        Public ReadOnly Property Comment As Comment
            Get
                If Not FirstCell.HasComment Then Return Nothing
                Return New Comment(FirstCell.GetComment().Text)
            End Get
        End Property
    End Class
End Namespace
