' Part of the host library stand-in: the one in-memory map document behind every MapManager.
' Overlays of datasets of items with typed properties and point/line geometry, named lists,
' filters, loci, schemas, cursors and the profile strings (kept in a file between runs).
' Drawing (themes, styles, redraw) is not rebuilt.
Imports System.Globalization
Imports System.IO
Imports System.Data.SQLite

Namespace Talbenor.SIS.GisLink.Library
    Public Class MapItem
        Public Property Id As Integer
        Public Property ItemClass As String = "Point"
        Public Property Dataset As MapDataset
        ''' <summary>Parts, each a list of vertices (x, y, z).</summary>
        Public ReadOnly Property Geometry As New List(Of List(Of Double()))
        Public ReadOnly Property Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Shared Function BareName(name As String) As String
            name = name.Trim()
            If name.Length > 0 AndAlso "&$#@".IndexOf(name(name.Length - 1)) >= 0 Then Return name.Substring(0, name.Length - 1)
            Return name
        End Function

        Public ReadOnly Property X As Double
            Get
                Return If(Geometry.Count = 0 OrElse Geometry(0).Count = 0, 0, Geometry(0)(0)(0))
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return If(Geometry.Count = 0 OrElse Geometry(0).Count = 0, 0, Geometry(0)(0)(1))
            End Get
        End Property

        Public Function Length() As Double
            Dim total = 0.0
            For Each part In Geometry
                For i = 1 To part.Count - 1
                    total += Math.Sqrt((part(i)(0) - part(i - 1)(0)) ^ 2 + (part(i)(1) - part(i - 1)(1)) ^ 2)
                Next
            Next
            Return total
        End Function

        Public Function HasProperty(name As String) As Boolean
            Return GetValue(name) IsNot Nothing
        End Function

        ''' <summary>A property read by its typed name ("IncidentNo&amp;", "_ox#", "Assigned@").</summary>
        Public Function GetValue(name As String) As Object
            Dim bare = BareName(name)
            Dim value As Object = Nothing
            Select Case bare.ToLowerInvariant()
                Case "_id" : value = Id
                Case "_ox" : value = X
                Case "_oy" : value = Y
                Case "_oz" : value = 0.0
                Case "_class" : value = ItemClass
                Case "_length" : value = If(Properties.ContainsKey("_length"), Properties("_length"), Length())
                Case Else
                    If Not Properties.TryGetValue(bare, value) Then Return Nothing
            End Select
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Select Case name.Trim().Last()
                Case "$"c
                    If TypeOf value Is Date Then Return CDate(value).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                    If TypeOf value Is Double Then Return CDbl(value).ToString(CultureInfo.InvariantCulture)
                    Return CStr(value)
                Case "&"c
                    If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
                    If TypeOf value Is String Then
                        Dim l As Long
                        If Long.TryParse(value, l) Then Return l
                        Return Nothing
                    End If
                    Return CLng(Math.Round(CDbl(value)))
                Case "#"c
                    If TypeOf value Is Date Then Return CDate(value).ToOADate()
                    Dim d As Double
                    If TypeOf value Is String Then Return If(Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, d), d, Nothing)
                    Return CDbl(value)
                Case "@"c
                    If TypeOf value Is Date Then Return CDate(value).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                    If TypeOf value Is Double Then Return Date.FromOADate(value).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                    Return CStr(value)
            End Select
            Return value
        End Function

        Public Sub SetValue(name As String, value As Object)
            Dim bare = BareName(name)
            If bare.Equals("_length", StringComparison.OrdinalIgnoreCase) OrElse Not bare.StartsWith("_") Then
                Properties(bare) = value
            End If
        End Sub

        Public Function Copy(target As MapDataset) As MapItem
            Dim c As New MapItem With {.ItemClass = ItemClass, .Dataset = target}
            For Each part In Geometry
                c.Geometry.Add(part.Select(Function(p) CType(p.Clone(), Double())).ToList())
            Next
            For Each kv In Properties
                c.Properties(kv.Key) = kv.Value
            Next
            Return c
        End Function
    End Class

    Public Class MapDataset
        Public Property Id As Integer
        Public Property DatasetClass As String = "AInternalDts"
        Public Property Tables As String = ""
        Public Property RecordsetName As String = ""
        Public Property XColumn As Integer
        Public Property YColumn As Integer
        Public ReadOnly Property Items As New List(Of MapItem)
        Public ReadOnly Property Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _nextId As Integer = 1

        Public Function Add(item As MapItem) As MapItem
            item.Dataset = Me
            item.Id = _nextId
            _nextId += 1
            Items.Add(item)
            Return item
        End Function
    End Class

    Public Class SchemaColumn
        Public Property Formula As String = ""
        Public Property Description As String = ""
        Public Property ColumnType As Integer = 1
        Public Function Clone() As SchemaColumn
            Return New SchemaColumn With {.Formula = Formula, .Description = Description, .ColumnType = ColumnType}
        End Function
    End Class

    Public Class MapOverlay
        Public Property Name As String = ""
        Public Property Status As Integer = 1
        Public Property Dataset As MapDataset
        Public Property Filter As String = ""
        Public Property Locus As String = ""
        Public Property Schema As New List(Of SchemaColumn)
        ''' <summary>Styles and themes: recorded only.</summary>
        Public ReadOnly Property Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    End Class

    Public Class MapLocus
        Public Property Kind As String = "Items"
        Public Property X As Double
        Public Property Y As Double
        Public Property Radius As Double
        Public Property Mode As Integer = 2
        Public ReadOnly Property Items As New List(Of MapItem)
    End Class

    Friend Class MapFilter
        Public Property Classes As HashSet(Of String)
        Public Property Formula As Expression
        Public Property Parts As New List(Of String)
    End Class

    Friend Class MapCursor
        Public Property Rows As List(Of MapItem)
        Public Property Fields As String()
        Public Property Index As Integer
    End Class

    Friend Class Recordset
        Public Property Connection As String
        Public Property Tables As String
        Public Property Fields As String
        Public Property Names As String
        Public Property Where As String
    End Class

    Public Class MapDocument
        Public ReadOnly Property Overlays As New List(Of MapOverlay)
        Public ReadOnly Property Datasets As New Dictionary(Of Integer, MapDataset)
        Public ReadOnly Property Lists As New Dictionary(Of String, List(Of MapItem))(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Loci As New Dictionary(Of String, MapLocus)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Selection As New List(Of MapItem)
        Public ReadOnly Property Schemas As New Dictionary(Of String, List(Of SchemaColumn))(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The formulas list attributes were last given (SetListFormula), by attribute name.</summary>
        Public ReadOnly Property AttributeFormulas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Filters As New Dictionary(Of String, MapFilter)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Cursors As New Dictionary(Of String, MapCursor)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Recordsets As New Dictionary(Of String, Recordset)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _profile As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _profileFile As String
        Private _nextDataset As Integer = 1
        Public Property Current As MapItem
        Public Property DefaultOverlay As Integer = -1
        Public Property DisplayScale As Double = 10000
        Friend CurrentSchema As List(Of SchemaColumn)
        Friend SavedSchema As List(Of SchemaColumn)
        Friend PendingLine As New List(Of Double())
        ''' <summary>The answers an interactive map click (GetPosEx) gives, in order.</summary>
        Public ReadOnly Property PositionAnswers As New Queue(Of Double())

        Public Sub New(profileFile As String)
            _profileFile = profileFile
            If File.Exists(profileFile) Then
                For Each line In File.ReadAllLines(profileFile)
                    Dim tab = line.IndexOf(vbTab)
                    If tab > 0 Then _profile(line.Substring(0, tab)) = Unescape(line.Substring(tab + 1))
                Next
            End If
        End Sub

        Private Shared Function Unescape(s As String) As String
            Return Text.RegularExpressions.Regex.Replace(s, "\\[\\rnt]",
                Function(m) If(m.Value = "\r", vbCr, If(m.Value = "\n", vbLf, If(m.Value = "\t", vbTab, "\"))))
        End Function

        Public Function GetProfile(key As String, defaultValue As String) As String
            Dim value As String = Nothing
            Return If(_profile.TryGetValue(key, value), value, defaultValue)
        End Function

        Public Sub SetProfile(key As String, value As String)
            _profile(key) = If(value, "")
            If _profileFile = "" Then Return
            File.WriteAllLines(_profileFile, _profile.Select(Function(kv) kv.Key & vbTab &
                kv.Value.Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")))
        End Sub

        Public Function NewDataset(datasetClass As String) As MapDataset
            Dim ds As New MapDataset With {.Id = _nextDataset, .DatasetClass = datasetClass}
            _nextDataset += 1
            Datasets(ds.Id) = ds
            Return ds
        End Function

        Public Function InsertOverlay(name As String, position As Integer, ds As MapDataset) As MapOverlay
            Dim ov As New MapOverlay With {.Name = name, .Dataset = ds}
            position = Math.Max(0, Math.Min(position, Overlays.Count))
            Overlays.Insert(position, ov)
            Return ov
        End Function

        Public Function Overlay(index As Integer) As MapOverlay
            Return If(index >= 0 AndAlso index < Overlays.Count, Overlays(index), Nothing)
        End Function

        ''' <summary>The items of an overlay that its own filter and locus let through.</summary>
        Public Function VisibleItems(ov As MapOverlay) As List(Of MapItem)
            If ov Is Nothing OrElse ov.Dataset Is Nothing Then Return New List(Of MapItem)
            Return ov.Dataset.Items.Where(Function(i) Passes(i, ov.Filter, ov.Locus)).ToList()
        End Function

        Public Function Passes(item As MapItem, filter As String, locus As String) As Boolean
            If Not String.IsNullOrEmpty(filter) Then
                Dim f As MapFilter = Nothing
                If Filters.TryGetValue(filter, f) AndAlso Not PassesFilter(item, f) Then Return False
            End If
            If Not String.IsNullOrEmpty(locus) Then
                Dim l As MapLocus = Nothing
                If Loci.TryGetValue(locus, l) AndAlso Not PassesLocus(item, l) Then Return False
            End If
            Return True
        End Function

        Private Function PassesFilter(item As MapItem, f As MapFilter) As Boolean
            If f.Classes IsNot Nothing AndAlso Not f.Classes.Contains(item.ItemClass) Then Return False
            If f.Formula IsNot Nothing AndAlso Not Expression.IsTrue(f.Formula.Evaluate(Me, item)) Then Return False
            For Each part In f.Parts
                Dim inner As MapFilter = Nothing
                If Filters.TryGetValue(part, inner) AndAlso Not PassesFilter(item, inner) Then Return False
            Next
            Return True
        End Function

        Friend Sub AddFilter(name As String, f As MapFilter)
            Filters(name) = f
        End Sub

        Private Shared Function Inside(item As MapItem, l As MapLocus) As Boolean
            If l.Kind = "Circle" Then
                If item.ItemClass = "Area" OrElse item.ItemClass = "MultiArea" OrElse item.ItemClass = "QZone" Then
                    Return Contains(item, l.X, l.Y)
                End If
                Return (item.X - l.X) ^ 2 + (item.Y - l.Y) ^ 2 <= l.Radius ^ 2
            End If
            For Each area In l.Items
                If area Is item Then Return True
                If area.Geometry.Count > 0 AndAlso area.Geometry(0).Count > 2 AndAlso Contains(area, item.X, item.Y) Then Return True
                If l.Radius > 0 AndAlso (area.X - item.X) ^ 2 + (area.Y - item.Y) ^ 2 <= l.Radius ^ 2 Then Return True
            Next
            Return False
        End Function

        Private Shared Function PassesLocus(item As MapItem, l As MapLocus) As Boolean
            ' Test mode 1 keeps what lies outside the locus; every other mode keeps what lies inside.
            Return Inside(item, l) Xor l.Mode = 1
        End Function

        ''' <summary>Point in polygon over the first part of an area item.</summary>
        Public Shared Function Contains(area As MapItem, x As Double, y As Double) As Boolean
            If area.Geometry.Count = 0 Then Return False
            Dim pts = area.Geometry(0)
            Dim result = False
            Dim j = pts.Count - 1
            For i = 0 To pts.Count - 1
                If (pts(i)(1) > y) <> (pts(j)(1) > y) AndAlso
                    x < (pts(j)(0) - pts(i)(0)) * (y - pts(i)(1)) / (pts(j)(1) - pts(i)(1)) + pts(i)(0) Then result = Not result
                j = i
            Next
            Return result
        End Function

        ''' <summary>The area item of the named overlay that contains the item's origin.</summary>
        Friend Function FindContainer(overlayName As String, item As MapItem) As MapItem
            If item Is Nothing Then Return Nothing
            Dim ov = Overlays.FirstOrDefault(Function(o) String.Equals(o.Name, overlayName, StringComparison.OrdinalIgnoreCase))
            If ov Is Nothing Then Return Nothing
            Return VisibleItems(ov).FirstOrDefault(Function(a) a.Geometry.Count > 0 AndAlso a.Geometry(0).Count > 2 AndAlso
                                                        Contains(a, item.X, item.Y))
        End Function

        Public Function Evaluate(formula As String, item As MapItem) As Object
            Return New Expression(formula).Evaluate(Me, item)
        End Function

        ''' <summary>Reads the rows of a recordset from the SQLite file its connection string names.</summary>
        Friend Function LoadRecordset(rsName As String, ds As MapDataset) As Integer
            Dim rs As Recordset = Nothing
            If Not Recordsets.TryGetValue(rsName, rs) Then Return 0
            Dim dataSource = System.Text.RegularExpressions.Regex.Match(rs.Connection, "Data Source=([^;]+)",
                System.Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            Dim tables = rs.Tables.Split(","c).Select(Function(t) t.Trim()).ToArray()
            Dim fields = rs.Fields.Split(","c).Select(Function(t) t.Trim()).ToArray()
            Dim names = rs.Names.Split(","c).Select(Function(t) t.Trim()).ToArray()
            Dim columns = Enumerable.Range(0, fields.Length).Select(Function(i) $"[{tables(Math.Min(i, tables.Length - 1))}].[{fields(i)}]")
            Dim sql = $"SELECT {String.Join(",", columns)} FROM {String.Join(",", tables.Distinct(StringComparer.OrdinalIgnoreCase).Select(Function(t) "[" & t & "]"))}"
            If Not String.IsNullOrEmpty(rs.Where) Then sql &= " WHERE " & rs.Where
            ds.Items.Clear()
            Using cn As New SQLiteConnection("Data Source=" & dataSource.Replace("\"c, Path.DirectorySeparatorChar))
                cn.Open()
                Using cmd As New SQLiteCommand(sql, cn), r = cmd.ExecuteReader()
                    While r.Read()
                        Dim it As New MapItem
                        For i = 0 To names.Length - 1
                            Dim v As Object = Nothing
                            Select Case r.GetFieldAffinity(i)
                                Case TypeAffinity.Int64 : v = r.GetInt64(i)
                                Case TypeAffinity.Double : v = r.GetDouble(i)
                                Case TypeAffinity.Text : v = r.GetString(i)
                            End Select
                            If names(i).EndsWith("@") AndAlso (TypeOf v Is Double OrElse TypeOf v Is Long) Then v = Date.FromOADate(CDbl(v))
                            it.Properties(MapItem.BareName(names(i))) = v
                        Next
                        Dim x = it.GetValue(names(ds.XColumn).TrimEnd("&$#@".ToCharArray()) & "#")
                        Dim y = it.GetValue(names(ds.YColumn).TrimEnd("&$#@".ToCharArray()) & "#")
                        it.Geometry.Add(New List(Of Double()) From {New Double() {If(x, 0.0), If(y, 0.0), 0}})
                        ds.Add(it)
                    End While
                End Using
            End Using
            Return ds.Items.Count
        End Function
    End Class
End Namespace
