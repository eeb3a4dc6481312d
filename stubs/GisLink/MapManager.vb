' Part of the host library stand-in: MapManager and MapModeller, the plug-in's handle on the one
' map document. Routing works from the items' coordinates (straight-line length), not from a road
' network; themes, styles and redraws draw nothing.
Imports System.Globalization

Namespace Talbenor.SIS.GisLink.Library
    Public Class MapManager
        Implements IDisposable
        Public ReadOnly Property Document As MapDocument

        Public Sub New(document As MapDocument)
            Me.Document = document
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function Inv(d As Double) As String
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End Function

        ' ---- properties of the application, view, overlays, datasets, schemas and the current item ----
        Private Function GetProperty(comType As Integer, index As Integer, name As String) As Object
            Dim d = Document
            Dim bare = MapItem.BareName(name).ToLowerInvariant()
            Select Case comType
                Case 0
                    Return If(d.Current Is Nothing, Nothing, d.Current.GetValue(name))
                Case 2
                    Select Case bare
                        Case "_versionmajor" : Return 8
                        Case "_versionminor" : Return 0
                        Case "_buildnumber" : Return 2000
                    End Select
                Case 4
                    Select Case bare
                        Case "_noverlay" : Return d.Overlays.Count
                        Case "_ndefaultoverlay" : Return d.DefaultOverlay
                        Case "_displayscale" : Return d.DisplayScale
                    End Select
                Case 5
                    Dim ov = d.Overlay(index)
                    If ov Is Nothing Then Return Nothing
                    Select Case bare
                        Case "_name" : Return ov.Name
                        Case "_ndataset" : Return If(ov.Dataset Is Nothing, 0, ov.Dataset.Id)
                        Case "_status" : Return ov.Status
                        Case "_nicon" : Return 0
                    End Select
                    Return If(ov.Properties.ContainsKey(bare), ov.Properties(bare), Nothing)
                Case 6
                    Dim ds As MapDataset = Nothing
                    If Not d.Datasets.TryGetValue(index, ds) Then Return Nothing
                    Select Case bare
                        Case "_class" : Return ds.DatasetClass
                        Case "_tables" : Return ds.Tables
                        Case "_nitems" : Return ds.Items.Count
                    End Select
                    Return If(ds.Properties.ContainsKey(bare), ds.Properties(bare), Nothing)
                Case 11
                    If bare = "_ncolumns" Then Return If(d.CurrentSchema Is Nothing, 0, d.CurrentSchema.Count)
                Case 12
                    If d.CurrentSchema Is Nothing OrElse index < 0 OrElse index >= d.CurrentSchema.Count Then Return Nothing
                    Dim col = d.CurrentSchema(index)
                    Select Case bare
                        Case "_formula" : Return col.Formula
                        Case "_description" : Return col.Description
                        Case "_type" : Return col.ColumnType
                    End Select
            End Select
            Return Nothing
        End Function

        Public Sub SetProperty(comType As Integer, index As Integer, name As String, value As Object)
            Dim d = Document
            Dim bare = MapItem.BareName(name).ToLowerInvariant()
            Select Case comType
                Case 0
                    If d.Current IsNot Nothing Then d.Current.SetValue(name, value)
                Case 4
                    If bare = "_ndefaultoverlay" Then d.DefaultOverlay = CInt(value)
                Case 5
                    Dim ov = d.Overlay(index)
                    If ov Is Nothing Then Return
                    Select Case bare
                        Case "_name" : ov.Name = CStr(value)
                        Case "_status" : ov.Status = CInt(value)
                        Case Else : ov.Properties(bare) = value
                    End Select
                Case 6
                    Dim ds As MapDataset = Nothing
                    If d.Datasets.TryGetValue(index, ds) Then ds.Properties(bare) = value
                Case 12
                    If d.CurrentSchema Is Nothing OrElse index < 0 OrElse index >= d.CurrentSchema.Count Then Return
                    If bare = "_description" Then d.CurrentSchema(index).Description = CStr(value)
            End Select
        End Sub

        Public Function GetInt(comType As Integer, index As Integer, name As String) As Integer
            Dim v = GetProperty(comType, index, name)
            If v Is Nothing Then Throw New InvalidOperationException($"Property {name} not found")
            If TypeOf v Is String Then Return CInt(Val(v))
            Return CInt(v)
        End Function

        Public Function GetStr(comType As Integer, index As Integer, name As String) As String
            Dim v = GetProperty(comType, index, name)
            If v Is Nothing Then Throw New InvalidOperationException($"Property {name} not found")
            If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
            Return CStr(v)
        End Function

        Public Function GetFlt(comType As Integer, index As Integer, name As String) As Double
            Dim v = GetProperty(comType, index, name)
            If v Is Nothing Then Throw New InvalidOperationException($"Property {name} not found")
            If TypeOf v Is String Then Return Val(v)
            Return CDbl(v)
        End Function

        Public Sub SetInt(comType As Integer, index As Integer, name As String, value As Long)
            SetProperty(comType, index, name, value)
        End Sub

        Public Sub SetStr(comType As Integer, index As Integer, name As String, value As String)
            SetProperty(comType, index, name, value)
        End Sub

        Public Sub SetFlt(comType As Integer, index As Integer, name As String, value As Double)
            SetProperty(comType, index, name, value)
        End Sub

        ' ---- profile ----
        Public Function GetProfileStr(key As String, defaultValue As String) As String
            Return Document.GetProfile(key, defaultValue)
        End Function

        Public Sub SetProfileStr(key As String, value As String)
            Document.SetProfile(key, value)
        End Sub

        ' ---- overlays ----
        Public Sub CreateInternalOverlay(name As String, position As Integer)
            Document.InsertOverlay(name, position, Document.NewDataset("AInternalDts"))
        End Sub

        Public Sub RemoveOverlay(overlay As Integer)
            If Document.Overlay(overlay) IsNot Nothing Then Document.Overlays.RemoveAt(overlay)
            If Document.DefaultOverlay >= Document.Overlays.Count Then Document.DefaultOverlay = -1
        End Sub

        Public Function DefineRecordset(name As String, connection As String, tables As String, fields As String,
                                        names As String, where As String) As Boolean
            Document.Recordsets(name) = New Recordset With {.Connection = connection, .Tables = tables, .Fields = fields,
                .Names = names, .Where = where}
            Return True
        End Function

        Public Function CreateDbPointOverlay(position As Integer, crs As String, recordset As String, kind As String,
                                             xColumn As Integer, yColumn As Integer, zColumn As Integer, a As Integer,
                                             b As Integer, c As Integer, scale As Double) As Boolean
            Dim rs As Recordset = Nothing
            If Not Document.Recordsets.TryGetValue(recordset, rs) Then Return False
            Dim ds = Document.NewDataset("ADbePointDts")
            ds.Tables = rs.Tables
            ds.RecordsetName = recordset
            ds.XColumn = xColumn
            ds.YColumn = yColumn
            Document.LoadRecordset(recordset, ds)
            Dim ov = Document.InsertOverlay(recordset, position, ds)
            For Each n In rs.Names.Split(","c)
                ov.Schema.Add(New SchemaColumn With {.Formula = n.Trim(), .Description = MapItem.BareName(n),
                    .ColumnType = If(n.Trim().EndsWith("#"), 5, If(n.Trim().EndsWith("&"), 3, 8))})
            Next
            Return True
        End Function

        Public Sub RefreshDataset(dataset As Integer)
            Dim ds As MapDataset = Nothing
            If Document.Datasets.TryGetValue(dataset, ds) AndAlso ds.RecordsetName <> "" Then
                Document.LoadRecordset(ds.RecordsetName, ds)
            End If
        End Sub

        ' ---- items ----
        Private Function DefaultDataset() As MapDataset
            Dim ov = Document.Overlay(Document.DefaultOverlay)
            If ov Is Nothing Then
                CreateInternalOverlay("Default", Document.Overlays.Count)
                Document.DefaultOverlay = Document.Overlays.Count - 1
                ov = Document.Overlay(Document.DefaultOverlay)
            End If
            Return ov.Dataset
        End Function

        Public Sub CreatePoint(x As Double, y As Double, z As Double, symbol As String, angle As Double, size As Double)
            Dim it As New MapItem With {.ItemClass = "Point"}
            it.Geometry.Add(New List(Of Double()) From {New Double() {x, y, z}})
            Document.Current = DefaultDataset().Add(it)
        End Sub

        Public Sub MoveTo(x As Double, y As Double, z As Double)
            Document.PendingLine = New List(Of Double()) From {New Double() {x, y, z}}
        End Sub

        Public Sub LineTo(x As Double, y As Double, z As Double)
            Document.PendingLine.Add(New Double() {x, y, z})
        End Sub

        Public Sub StoreAsLine()
            Dim it As New MapItem With {.ItemClass = "Line"}
            it.Geometry.Add(Document.PendingLine)
            Document.PendingLine = New List(Of Double())
            Document.Current = DefaultDataset().Add(it)
        End Sub

        Public Sub UpdateItem()
        End Sub

        Public Function GetDataset() As Integer
            Return If(Document.Current Is Nothing OrElse Document.Current.Dataset Is Nothing, 0, Document.Current.Dataset.Id)
        End Function

        Public Function GetNumGeom() As Integer
            Return If(Document.Current Is Nothing, 0, Document.Current.Geometry.Count)
        End Function

        Public Function GetGeomNumPt(geom As Integer) As Integer
            Return Document.Current.Geometry(geom).Count
        End Function

        Public Function GetGeomPt(geom As Integer, point As Integer) As String
            Dim p = Document.Current.Geometry(geom)(point)
            Return $"{Inv(p(0))},{Inv(p(1))},{Inv(p(2))}"
        End Function

        Public Sub SplitPos(ByRef x As Double, ByRef y As Double, ByRef z As Double, pos As String)
            Dim parts = pos.Split(","c)
            x = Double.Parse(parts(0), CultureInfo.InvariantCulture)
            y = Double.Parse(parts(1), CultureInfo.InvariantCulture)
            z = If(parts.Length > 2, Double.Parse(parts(2), CultureInfo.InvariantCulture), 0)
        End Sub

        Public Function EvaluateStr(comType As Integer, index As Integer, expression As String) As String
            Dim v = Document.Evaluate(expression, Document.Current)
            Return If(v Is Nothing, "", If(TypeOf v Is Double, CDbl(v).ToString(CultureInfo.InvariantCulture), CStr(v)))
        End Function

        Private Function AllItems(filter As String, locus As String) As IEnumerable(Of MapItem)
            Return Document.Overlays.Where(Function(o) o.Status > 0).SelectMany(Function(o) Document.VisibleItems(o)).
                Where(Function(i) Document.Passes(i, filter, locus))
        End Function

        Public Function Snap2D(x As Double, y As Double, radius As Double, flag As Boolean, mode As String, filter As String,
                               locus As String) As String
            Dim best As MapItem = Nothing
            Dim bestD = Double.MaxValue
            For Each it In AllItems(filter, locus)
                Dim isLine = it.ItemClass = "Line" OrElse it.ItemClass = "Link"
                If Not ((mode.Contains("L") AndAlso isLine) OrElse (mode.Contains("P") AndAlso Not isLine) OrElse mode.Contains("V")) Then Continue For
                For Each part In it.Geometry
                    For Each p In part
                        Dim dd = Math.Sqrt((p(0) - x) ^ 2 + (p(1) - y) ^ 2)
                        If dd <= radius AndAlso dd < bestD Then bestD = dd : best = it
                    Next
                Next
            Next
            If best Is Nothing Then Return ""
            Document.Current = best
            Return $"{Inv(best.X)},{Inv(best.Y)},0"
        End Function

        Public Function GetClosestVertex(x As Double, y As Double, radius As Double) As String
            Return Snap2D(x, y, radius, False, "V", "", "")
        End Function

        ''' <summary>
        ''' No map is shown in this stub, so nothing waits for an interactive click: each call takes
        ''' the next entry queued in PositionAnswers, sets z to 0 and returns 3. With the queue
        ''' empty it returns 0 and leaves x, y and z as they were.
        ''' </summary>
        Public Function GetPosEx(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Integer
            If Document.PositionAnswers.Count = 0 Then Return 0
            Dim p = Document.PositionAnswers.Dequeue()
            x = p(0) : y = p(1) : z = 0
            Return 3
        End Function

        ' ---- lists ----
        Private Function List(name As String) As List(Of MapItem)
            Dim l As List(Of MapItem) = Nothing
            If Not Document.Lists.TryGetValue(name, l) Then
                l = New List(Of MapItem)
                Document.Lists(name) = l
            End If
            Return l
        End Function

        Public Sub EmptyList(list As String)
            Document.Lists.Remove(list)
        End Sub

        Public Sub AddToList(list As String)
            If Document.Current IsNot Nothing Then Me.List(list).Add(Document.Current)
        End Sub

        Public Function GetListSize(list As String) As Integer
            Return Me.List(list).Count
        End Function

        Public Sub OpenList(list As String, index As Integer)
            Document.Current = Me.List(list)(index)
        End Sub

        Public Sub CreateListFromOverlay(overlay As Integer, list As String)
            Document.Lists(list) = Document.VisibleItems(Document.Overlay(overlay))
        End Sub

        Public Function ScanOverlay(list As String, overlay As Integer, filter As String, locus As String) As Integer
            Dim found = Document.VisibleItems(Document.Overlay(overlay)).Where(Function(i) Document.Passes(i, filter, locus)).ToList()
            Document.Lists(list) = found
            Return found.Count
        End Function

        Public Function Scan(list As String, mode As String, filter As String, locus As String) As Integer
            Dim found = AllItems(filter, locus).ToList()
            Document.Lists(list) = found
            Return found.Count
        End Function

        Public Function ScanList(outList As String, inList As String, filter As String, locus As String) As Integer
            Dim found = Me.List(inList).Where(Function(i) Document.Passes(i, filter, locus)).ToList()
            Document.Lists(outList) = found
            Return found.Count
        End Function

        ''' <summary>op 1 = items in both, 2 = A then B, 4 = A less B.</summary>
        Public Sub CombineLists(outList As String, listA As String, listB As String, op As Integer)
            Dim a = Me.List(listA), b = Me.List(listB)
            Select Case op
                Case 1 : Document.Lists(outList) = a.Where(Function(i) b.Contains(i)).ToList()
                Case 4 : Document.Lists(outList) = a.Where(Function(i) Not b.Contains(i)).ToList()
                Case Else : Document.Lists(outList) = a.Concat(b).ToList()
            End Select
        End Sub

        Public Sub CopyListItems(list As String)
            Dim target = DefaultDataset()
            Dim source = Me.List(list)
            Dim ov = Document.Overlay(Document.DefaultOverlay)
            If source.Count > 0 Then
                Dim sourceOverlay = Document.Overlays.FirstOrDefault(Function(o) o.Dataset Is source(0).Dataset)
                If sourceOverlay IsNot Nothing AndAlso sourceOverlay IsNot ov Then
                    For Each col In sourceOverlay.Schema
                        If Not ov.Schema.Any(Function(c) c.Formula.Equals(col.Formula, StringComparison.OrdinalIgnoreCase)) Then ov.Schema.Add(col.Clone())
                    Next
                End If
            End If
            Document.Lists(list) = source.Select(Function(i) target.Add(i.Copy(target))).ToList()
        End Sub

        Public Sub Delete(list As String)
            For Each it In Me.List(list)
                it.Dataset?.Items.Remove(it)
            Next
            Document.Lists.Remove(list)
        End Sub

        Public Sub MoveList(list As String, dx As Double, dy As Double, dz As Double, a As Double, b As Double)
            For Each it In Me.List(list)
                For Each part In it.Geometry
                    For Each p In part
                        p(0) += dx : p(1) += dy : p(2) += dz
                    Next
                Next
            Next
        End Sub

        Public Sub SetListInt(list As String, name As String, value As Long)
            For Each it In Me.List(list) : it.SetValue(name, value) : Next
        End Sub

        Public Sub SetListStr(list As String, name As String, value As String)
            For Each it In Me.List(list) : it.SetValue(name, value) : Next
        End Sub

        Public Sub SetListFlt(list As String, name As String, value As Double)
            For Each it In Me.List(list) : it.SetValue(name, value) : Next
        End Sub

        Public Sub SetListFormula(list As String, name As String, formula As String)
            Document.AttributeFormulas.Remove(name)
            Document.AttributeFormulas(name) = formula
            Dim e As New Expression(formula)
            For Each it In Me.List(list) : it.SetValue(name, e.Evaluate(Document, it)) : Next
        End Sub

        Public Sub RemoveListAtt(list As String, name As String)
            For Each it In Me.List(list) : it.Properties.Remove(MapItem.BareName(name)) : Next
        End Sub

        Public Function GetListExtent(list As String) As String
            Dim l = Me.List(list)
            If l.Count = 0 Then Return "0,0,0,0,0,0"
            Dim pts = l.SelectMany(Function(i) i.Geometry.SelectMany(Function(p) p)).ToList()
            Return String.Join(",", {pts.Min(Function(p) p(0)), pts.Min(Function(p) p(1)), 0.0,
                                     pts.Max(Function(p) p(0)), pts.Max(Function(p) p(1)), 0.0}.Select(Function(v) Inv(v)))
        End Function

        Public Sub SplitExtent(ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double, ByRef maxX As Double,
                               ByRef maxY As Double, ByRef maxZ As Double, extent As String)
            Dim v = extent.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
            minX = v(0) : minY = v(1) : minZ = v(2) : maxX = v(3) : maxY = v(4) : maxZ = v(5)
        End Sub

        ' ---- filters, loci and the selection ----
        Public Sub CreateClassTreeFilter(name As String, spec As String)
            Dim classes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each word In spec.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If word.StartsWith("+") Then classes.Add(word.Substring(1))
            Next
            Document.AddFilter(name, New MapFilter With {.Classes = classes})
        End Sub

        Public Sub CreatePropertyFilter(name As String, formula As String)
            Document.AddFilter(name, New MapFilter With {.Formula = New Expression(formula)})
        End Sub

        Public Sub CombineFilter(outFilter As String, filterA As String, filterB As String, op As Integer)
            Document.AddFilter(outFilter, New MapFilter With {.Parts = New List(Of String) From {filterA, filterB}})
        End Sub

        Public Sub SetOverlayFilter(overlay As Integer, filter As String)
            Document.Overlay(overlay).Filter = filter
        End Sub

        Public Sub SetOverlayLocus(overlay As Integer, locus As String)
            Document.Overlay(overlay).Locus = locus
        End Sub

        Public Sub CreateCircleLocus(name As String, x As Double, y As Double, radius As Double)
            Document.Loci(name) = New MapLocus With {.Kind = "Circle", .X = x, .Y = y, .Radius = radius}
        End Sub

        Public Function CreateBufferLocusFromItems(list As String, flag As Boolean, name As String, buffer As Double,
                                                   other As Double) As Boolean
            Dim l As New MapLocus With {.Radius = buffer}
            l.Items.AddRange(Me.List(list))
            Document.Loci(name) = l
            Return True
        End Function

        Public Function CreateLocusFromSelection(name As String) As Boolean
            If Document.Selection.Count = 0 Then Return False
            Dim l As New MapLocus With {.Mode = 1}
            l.Items.AddRange(Document.Selection)
            Document.Loci(name) = l
            Return True
        End Function

        Public Sub ChangeLocusTestMode(locus As String, mode As Integer, secondMode As Integer)
            Document.Loci(locus).Mode = mode
        End Sub

        Public Function NolCatalog(className As String, flag As Boolean) As String
            Return If(className.Equals("ALocus", StringComparison.OrdinalIgnoreCase), String.Join(vbTab, Document.Loci.Keys), "")
        End Function

        Public Function GetNumSel() As Integer
            Return Document.Selection.Count
        End Function

        ' ---- schemas ----
        Public Sub GetOverlaySchema(overlay As Integer, schemaName As String)
            Document.Schemas(schemaName) = Document.Overlay(overlay).Schema.Select(Function(c) c.Clone()).ToList()
        End Sub

        Public Sub LoadSchema(schemaName As String)
            If schemaName = "" Then
                Document.CurrentSchema = Document.SavedSchema
                Return
            End If
            Document.SavedSchema = Document.CurrentSchema
            Dim s As List(Of SchemaColumn) = Nothing
            If Not Document.Schemas.TryGetValue(schemaName, s) Then
                s = New List(Of SchemaColumn)
                Document.Schemas(schemaName) = s
            End If
            Document.CurrentSchema = s
        End Sub

        Public Sub InsertSchemaColumn(formula As String, position As Integer)
            Dim col As New SchemaColumn With {.Formula = formula, .Description = MapItem.BareName(formula)}
            Dim s = Document.CurrentSchema
            s.Insert(Math.Max(0, Math.Min(position, s.Count)), col)
        End Sub

        Public Sub RemoveSchemaColumn(position As Integer)
            Document.CurrentSchema.RemoveAt(position)
        End Sub

        Public Sub StoreSchema(schemaName As String)
            Document.Schemas(schemaName) = Document.CurrentSchema
        End Sub

        Public Sub SetOverlaySchema(overlay As Integer, schemaName As String)
            Document.Overlay(overlay).Schema = Document.Schemas(schemaName).Select(Function(c) c.Clone()).ToList()
        End Sub

        ' ---- cursors ----
        Public Sub OpenOverlayCursor(cursor As String, overlay As Integer, fields As String, flag As Integer)
            Document.Cursors(cursor) = New MapCursor With {.Rows = Document.VisibleItems(Document.Overlay(overlay)),
                .Fields = fields.Split(CChar(vbTab))}
        End Sub

        Public Sub OpenListCursor(cursor As String, list As String, fields As String)
            Document.Cursors(cursor) = New MapCursor With {.Rows = Me.List(list).ToList(), .Fields = fields.Split(CChar(vbTab))}
        End Sub

        Private Function FieldValue(c As MapCursor, row As Integer, field As Integer, nullText As String) As String
            Dim f = c.Fields(field).Trim()
            Dim v = Document.Evaluate(f, c.Rows(row))
            If v Is Nothing Then Return nullText
            If TypeOf v Is Double Then
                If f.EndsWith("&") Then Return CLng(v).ToString(CultureInfo.InvariantCulture)
                Return CDbl(v).ToString(CultureInfo.InvariantCulture)
            End If
            Return CStr(v)
        End Function

        Public Function GetCursorFieldValues(cursor As String, separator As String, nullText As String) As String
            Dim c = Document.Cursors(cursor)
            If c.Index >= c.Rows.Count Then Return ""
            Return String.Join(separator, Enumerable.Range(0, c.Fields.Length).Select(Function(f) FieldValue(c, c.Index, f, nullText)))
        End Function

        Public Function GetCursorValues(cursor As String, first As Integer, field As Integer, separator As String,
                                        nullText As String) As String
            Dim c = Document.Cursors(cursor)
            Return String.Join(separator, Enumerable.Range(0, c.Rows.Count).Select(Function(r) FieldValue(c, r, field, nullText)))
        End Function

        Public Function MoveCursor(cursor As String, steps As Integer) As Integer
            Dim c = Document.Cursors(cursor)
            If c.Index + steps >= c.Rows.Count Then
                c.Index = c.Rows.Count
                Return 0
            End If
            c.Index += steps
            Return 1
        End Function

        Public Sub CloseCursor(cursor As String)
            Document.Cursors.Remove(cursor)
        End Sub

        ''' <summary>
        ''' Costs from list item origin to the other items, "(index,cost)" each: the cost attribute of one
        ''' straight link between them, as no road network stands behind this stand-in. maxCost limits it.
        ''' </summary>
        Public Function MultiRoute(list As String, origin As Integer, count As Integer, maxCost As Double,
                                   snapDistance As Double, costAttribute As String, filter As String, noGo As String) As String
            Dim l = Me.List(list)
            Dim advanced = list.EndsWith("_ReturnAdvancedResults")
            Dim result As New Text.StringBuilder
            Dim from = l(origin)
            For i = 0 To l.Count - 1
                If i = origin Then Continue For
                Dim distance = Math.Sqrt((l(i).X - from.X) ^ 2 + (l(i).Y - from.Y) ^ 2)
                ' The route is one straight link: the attribute formulas the links were given apply to it.
                Dim route As New MapItem With {.ItemClass = "Link"}
                route.Properties("_length") = distance
                For Each f In Document.AttributeFormulas
                    route.Properties(MapItem.BareName(f.Key)) = Document.Evaluate(f.Value, route)
                Next
                Dim cost = CDbl(If(route.GetValue(costAttribute), distance))
                If cost > maxCost Then Continue For
                result.Append($"({i},{Inv(cost)}")
                If advanced Then result.Append($",{Inv(distance)}")
                result.Append(")")
            Next
            Return result.ToString()
        End Function

        ' ---- drawing: not rebuilt, nothing is drawn ----
        Public Sub CreateHotSpotGrid(list As String, s As String, a As Integer, b As Integer, c As Integer, d As Integer,
                                     cellSize As Double, originX As Double, originY As Double, originZ As Double,
                                     bandwidthX As Double, bandwidthY As Double, e As Integer)
            ' The grid itself is not computed; it becomes the current item with the range of its cell values.
            Dim grid As New MapItem With {.ItemClass = "Grid"}
            grid.Geometry.Add(New List(Of Double()) From {New Double() {originX, originY, originZ}})
            grid.Properties("_MinGridVal") = 0.0
            grid.Properties("_MaxGridVal") = CDbl(GetListSize(list))
            Document.Current = DefaultDataset().Add(grid)
        End Sub

        Public Sub CreateReliefTheme(colours As String)
        End Sub

        Public Sub CreateIndividualTheme(formula As String, entries As Integer)
        End Sub

        Public Sub CreateRangeTheme(formula As String, entries As Integer)
        End Sub

        Public Sub StoreTheme(name As String)
        End Sub

        Public Sub InsertOverlayTheme(overlay As Integer, theme As String, position As Integer)
        End Sub

        Public Sub EnableOverlayTheme(overlay As Integer, position As Integer, enable As Integer)
        End Sub

        Public Sub Redraw(flag As Integer)
        End Sub

        Public Sub EnsureOpenWithin(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double,
                                    scale As Double)
        End Sub

        Public Sub DoCommand(command As String)
        End Sub

        Public Sub SetDefaultPrj(crs As String)
        End Sub
    End Class

    Public Class MapModeller
        Inherits MapManager
        Public Sub New(document As MapDocument)
            MyBase.New(document)
        End Sub
    End Class
End Namespace
