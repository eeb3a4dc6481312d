' Part of the host library stand-in: sisLib, the module of sis* calls, each handing on to the
' MapManager member of the same name, and the few helpers that combine them.
Imports System.Windows.Forms

Namespace Talbenor.SIS.GisLink.Library
    ''' <summary>
    ''' Most routines pass their arguments unchanged to the MapManager member of the same name and
    ''' return what it returns, so they hold no state of their own. The helpers from
    ''' GetOverlayNoFromName onward instead work on the MapManager's Document directly. They search
    ''' its overlays by name, append an internal overlay and make it the default, find an item's
    ''' position in a named list by item and dataset id, and fill combo boxes with overlay names or
    ''' schema formulas.
    ''' </summary>
    Public Module sisLib
        Public Function sisGetProfileStr(sis As MapManager, key As String, defaultValue As String) As String
            Return sis.GetProfileStr(key, defaultValue)
        End Function

        Public Sub sisSetProfileStr(sis As MapManager, key As String, value As String)
            sis.SetProfileStr(key, value)
        End Sub

        Public Function sisGetInt(sis As MapManager, comType As Integer, index As Integer, name As String) As Integer
            Return sis.GetInt(comType, index, name)
        End Function

        Public Function sisGetStr(sis As MapManager, comType As Integer, index As Integer, name As String) As String
            Return sis.GetStr(comType, index, name)
        End Function

        Public Function sisGetFlt(sis As MapManager, comType As Integer, index As Integer, name As String) As Double
            Return sis.GetFlt(comType, index, name)
        End Function

        Public Sub sisSetInt(sis As MapManager, comType As Integer, index As Integer, name As String, value As Long)
            sis.SetInt(comType, index, name, value)
        End Sub

        Public Sub sisSetStr(sis As MapManager, comType As Integer, index As Integer, name As String, value As String)
            sis.SetStr(comType, index, name, value)
        End Sub

        Public Sub sisSetFlt(sis As MapManager, comType As Integer, index As Integer, name As String, value As Double)
            sis.SetFlt(comType, index, name, value)
        End Sub

        Public Sub sisSetProperty(sis As MapManager, comType As Integer, index As Integer, name As String, value As Object)
            sis.SetProperty(comType, index, name, value)
        End Sub

        Public Function sisDefineRecordset(sis As MapManager, name As String, connection As String, tables As String, fields As String, names As String, where As String) As Boolean
            Return sis.DefineRecordset(name, connection, tables, fields, names, where)
        End Function

        Public Function sisCreateDbPointOverlay(sis As MapManager, position As Integer, crs As String, recordset As String, kind As String, xColumn As Integer, yColumn As Integer, zColumn As Integer, a As Integer, b As Integer, c As Integer, scale As Double) As Boolean
            Return sis.CreateDbPointOverlay(position, crs, recordset, kind, xColumn, yColumn, zColumn, a, b, c, scale)
        End Function

        Public Sub sisRefreshDataset(sis As MapManager, dataset As Integer)
            sis.RefreshDataset(dataset)
        End Sub

        Public Sub sisAddToList(sis As MapManager, list As String)
            sis.AddToList(list)
        End Sub

        Public Sub sisEmptyList(sis As MapManager, list As String)
            sis.EmptyList(list)
        End Sub

        Public Function sisGetListSize(sis As MapManager, list As String) As Integer
            Return sis.GetListSize(list)
        End Function

        Public Sub sisOpenList(sis As MapManager, list As String, index As Integer)
            sis.OpenList(list, index)
        End Sub

        Public Sub sisCreateListFromOverlay(sis As MapManager, overlay As Integer, list As String)
            sis.CreateListFromOverlay(overlay, list)
        End Sub

        Public Sub sisCopyListItems(sis As MapManager, list As String)
            sis.CopyListItems(list)
        End Sub

        Public Sub sisDelete(sis As MapManager, list As String)
            sis.Delete(list)
        End Sub

        Public Sub sisMoveList(sis As MapManager, list As String, dx As Double, dy As Double, dz As Double, a As Double, b As Double)
            sis.MoveList(list, dx, dy, dz, a, b)
        End Sub

        Public Sub sisSetListInt(sis As MapManager, list As String, name As String, value As Long)
            sis.SetListInt(list, name, value)
        End Sub

        Public Sub sisSetListStr(sis As MapManager, list As String, name As String, value As String)
            sis.SetListStr(list, name, value)
        End Sub

        Public Sub sisSetListFlt(sis As MapManager, list As String, name As String, value As Double)
            sis.SetListFlt(list, name, value)
        End Sub

        Public Sub sisSetListFormula(sis As MapManager, list As String, name As String, formula As String)
            sis.SetListFormula(list, name, formula)
        End Sub

        Public Sub sisRemoveListAtt(sis As MapManager, list As String, name As String)
            sis.RemoveListAtt(list, name)
        End Sub

        Public Function sisScanOverlay(sis As MapManager, list As String, overlay As Integer, filter As String, locus As String) As Integer
            Return sis.ScanOverlay(list, overlay, filter, locus)
        End Function

        Public Function sisScan(sis As MapManager, list As String, mode As String, filter As String, locus As String) As Integer
            Return sis.Scan(list, mode, filter, locus)
        End Function

        Public Function sisScanList(sis As MapManager, outList As String, inList As String, filter As String, locus As String) As Integer
            Return sis.ScanList(outList, inList, filter, locus)
        End Function

        Public Sub sisCreateClassTreeFilter(sis As MapManager, name As String, spec As String)
            sis.CreateClassTreeFilter(name, spec)
        End Sub

        Public Sub sisCreatePropertyFilter(sis As MapManager, name As String, formula As String)
            sis.CreatePropertyFilter(name, formula)
        End Sub

        Public Sub sisSetOverlayFilter(sis As MapManager, overlay As Integer, filter As String)
            sis.SetOverlayFilter(overlay, filter)
        End Sub

        Public Sub sisCreateCircleLocus(sis As MapManager, name As String, x As Double, y As Double, radius As Double)
            sis.CreateCircleLocus(name, x, y, radius)
        End Sub

        Public Function sisCreateBufferLocusFromItems(sis As MapManager, list As String, flag As Boolean, name As String, buffer As Double, other As Double) As Boolean
            Return sis.CreateBufferLocusFromItems(list, flag, name, buffer, other)
        End Function

        Public Sub sisChangeLocusTestMode(sis As MapManager, locus As String, mode As Integer, secondMode As Integer)
            sis.ChangeLocusTestMode(locus, mode, secondMode)
        End Sub

        Public Sub sisSetOverlayLocus(sis As MapManager, overlay As Integer, locus As String)
            sis.SetOverlayLocus(overlay, locus)
        End Sub

        Public Function sisNolCatalog(sis As MapManager, className As String, flag As Boolean) As String
            Return sis.NolCatalog(className, flag)
        End Function

        Public Sub sisCreateInternalOverlay(sis As MapManager, name As String, position As Integer)
            sis.CreateInternalOverlay(name, position)
        End Sub

        Public Sub sisRemoveOverlay(sis As MapManager, overlay As Integer)
            sis.RemoveOverlay(overlay)
        End Sub

        Public Sub sisCreatePoint(sis As MapManager, x As Double, y As Double, z As Double, symbol As String, angle As Double, size As Double)
            sis.CreatePoint(x, y, z, symbol, angle, size)
        End Sub

        Public Sub sisMoveTo(sis As MapManager, x As Double, y As Double, z As Double)
            sis.MoveTo(x, y, z)
        End Sub

        Public Sub sisLineTo(sis As MapManager, x As Double, y As Double, z As Double)
            sis.LineTo(x, y, z)
        End Sub

        Public Sub sisStoreAsLine(sis As MapManager)
            sis.StoreAsLine()
        End Sub

        Public Sub sisUpdateItem(sis As MapManager)
            sis.UpdateItem()
        End Sub

        Public Function sisGetDataset(sis As MapManager) As Integer
            Return sis.GetDataset()
        End Function

        Public Function sisGetNumGeom(sis As MapManager) As Integer
            Return sis.GetNumGeom()
        End Function

        Public Function sisGetNumSel(sis As MapManager) As Integer
            Return sis.GetNumSel()
        End Function

        Public Function sisEvaluateStr(sis As MapManager, comType As Integer, index As Integer, expression As String) As String
            Return sis.EvaluateStr(comType, index, expression)
        End Function

        Public Function sisSnap2D(sis As MapManager, x As Double, y As Double, radius As Double, flag As Boolean, mode As String, filter As String, locus As String) As String
            Return sis.Snap2D(x, y, radius, flag, mode, filter, locus)
        End Function

        Public Function sisGetClosestVertex(sis As MapManager, x As Double, y As Double, radius As Double) As String
            Return sis.GetClosestVertex(x, y, radius)
        End Function

        Public Sub sisSplitPos(sis As MapManager, ByRef x As Double, ByRef y As Double, ByRef z As Double, pos As String)
            sis.SplitPos(x, y, z, pos)
        End Sub

        Public Function sisMultiRoute(sis As MapManager, list As String, origin As Integer, count As Integer, maxCost As Double, snapDistance As Double, costAttribute As String, filter As String, noGo As String) As String
            Return sis.MultiRoute(list, origin, count, maxCost, snapDistance, costAttribute, filter, noGo)
        End Function

        Public Sub sisGetOverlaySchema(sis As MapManager, overlay As Integer, schemaName As String)
            sis.GetOverlaySchema(overlay, schemaName)
        End Sub

        Public Sub sisLoadSchema(sis As MapManager, schemaName As String)
            sis.LoadSchema(schemaName)
        End Sub

        Public Sub sisStoreSchema(sis As MapManager, schemaName As String)
            sis.StoreSchema(schemaName)
        End Sub

        Public Sub sisSetOverlaySchema(sis As MapManager, overlay As Integer, schemaName As String)
            sis.SetOverlaySchema(overlay, schemaName)
        End Sub

        Public Sub sisInsertSchemaColumn(sis As MapManager, formula As String, position As Integer)
            sis.InsertSchemaColumn(formula, position)
        End Sub

        Public Sub sisRemoveSchemaColumn(sis As MapManager, position As Integer)
            sis.RemoveSchemaColumn(position)
        End Sub

        Public Sub sisOpenOverlayCursor(sis As MapManager, cursor As String, overlay As Integer, fields As String, flag As Integer)
            sis.OpenOverlayCursor(cursor, overlay, fields, flag)
        End Sub

        Public Sub sisOpenListCursor(sis As MapManager, cursor As String, list As String, fields As String)
            sis.OpenListCursor(cursor, list, fields)
        End Sub

        Public Function sisGetCursorFieldValues(sis As MapManager, cursor As String, separator As String, nullText As String) As String
            Return sis.GetCursorFieldValues(cursor, separator, nullText)
        End Function

        Public Function sisGetCursorValues(sis As MapManager, cursor As String, first As Integer, field As Integer, separator As String, nullText As String) As String
            Return sis.GetCursorValues(cursor, first, field, separator, nullText)
        End Function

        Public Function sisMoveCursor(sis As MapManager, cursor As String, steps As Integer) As Integer
            Return sis.MoveCursor(cursor, steps)
        End Function

        Public Sub sisCloseCursor(sis As MapManager, cursor As String)
            sis.CloseCursor(cursor)
        End Sub

        Public Sub sisCreateIndividualTheme(sis As MapManager, formula As String, entries As Integer)
            sis.CreateIndividualTheme(formula, entries)
        End Sub

        Public Sub sisStoreTheme(sis As MapManager, name As String)
            sis.StoreTheme(name)
        End Sub

        Public Sub sisInsertOverlayTheme(sis As MapManager, overlay As Integer, theme As String, position As Integer)
            sis.InsertOverlayTheme(overlay, theme, position)
        End Sub

        Public Sub sisRedraw(sis As MapManager, flag As Integer)
            sis.Redraw(flag)
        End Sub

        Public Sub SisCombineLists(sis As MapManager, outList As String, listA As String, listB As String, op As Integer)
            sis.CombineLists(outList, listA, listB, op)
        End Sub

        Public Sub SisCombineFilter(sis As MapManager, outFilter As String, filterA As String, filterB As String, op As Integer)
            sis.CombineFilter(outFilter, filterA, filterB, op)
        End Sub

        Public Function SisGetGeomNumPt(sis As MapManager, geom As Integer) As Integer
            Return sis.GetGeomNumPt(geom)
        End Function

        Public Function SisGetGeomPt(sis As MapManager, geom As Integer, point As Integer) As String
            Return sis.GetGeomPt(geom, point)
        End Function

        Public Function CreateLocusFromSelection(sis As MapManager, name As String) As Boolean
            Return sis.CreateLocusFromSelection(name)
        End Function

        ''' <summary>The first overlay of that name, or -1.</summary>
        Public Function GetOverlayNoFromName(sis As MapManager, overlayName As String, flag As Boolean) As Integer
            For i = 0 To sis.Document.Overlays.Count - 1
                If sis.Document.Overlays(i).Name = overlayName Then Return i
            Next
            Return -1
        End Function

        ''' <summary>A new internal overlay at the end of the list, made the default for new items.</summary>
        Public Function createInternalOverlay(sis As MapManager, name As String) As Integer
            Dim n = sis.Document.Overlays.Count
            sis.CreateInternalOverlay(name, n)
            sis.Document.DefaultOverlay = n
            Return n
        End Function

        ''' <summary>Position in the list of the item with that id in that dataset, or -1.</summary>
        Public Function getListIndex(sis As MapManager, list As String, itemId As Integer, datasetId As Integer) As Integer
            Dim items As List(Of MapItem) = Nothing
            If Not sis.Document.Lists.TryGetValue(list, items) Then Return -1
            Return items.FindIndex(Function(i) i.Id = itemId AndAlso i.Dataset IsNot Nothing AndAlso i.Dataset.Id = datasetId)
        End Function

        Public Sub PopulateSchemaComboWithFormula(sis As MapManager, cb As ComboBox, overlay As Integer, flag As Boolean)
            cb.Items.Clear()
            Dim ov = sis.Document.Overlay(overlay)
            If ov Is Nothing Then Return
            For Each col In ov.Schema
                cb.Items.Add(col.Formula)
            Next
        End Sub

        Public Sub PopulateOverlayCombo(sis As MapManager, cb As ComboBox, selectName As String)
            cb.Items.Clear()
            For Each ov In sis.Document.Overlays
                cb.Items.Add(ov.Name)
            Next
            If cb.Items.Contains(selectName) Then cb.SelectedItem = selectName
        End Sub

        ''' <summary>The map document is always open in this stand-in.</summary>
        Public Function CheckSwdOpen(sis As MapManager, flag As Boolean) As Boolean
            Return True
        End Function
    End Module
End Namespace
