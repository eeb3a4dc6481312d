' Wraps one overlay of a map that is read through a MapModeller, together with the dataset class
' and schema columns behind it. The map-based constructor reads the name and icon first, and reads
' status, dataset and schema only when the overlay is not marked as unopenable. Schema columns are
' read in a fixed order: the overlay's schema is copied into the named schema "OverlaySchema",
' that schema is loaded, and one SchemaColumn is created per column index, each reading from the
' loaded schema. AddSchemaColumn follows the same path, writes the edited schema back to the
' overlay and rebuilds the in-memory list. An Overlay built with the second constructor has no
' map, so its schema operations do nothing.
Imports Talbenor.SIS.GisLink.Library

Public Class Overlay
    ''' <summary>
    ''' Source of every map read. It is Nothing when the object comes from the name/status
    ''' constructor, and then getSchemaColumns and AddSchemaColumn skip all work.
    ''' </summary>
    Private _sis As MapModeller
    Private _overlayNo As Integer = -1
    Private _name As String = Nothing
    Private _status As Integer = 0
    Private _dataset As Integer = 0
    Private _class As String = Nothing
    ''' <summary>
    ''' Stays Nothing unless the map-based constructor reaches a dataset number above 0, so callers
    ''' of SchemaColumns must allow for Nothing.
    ''' </summary>
    Private _schemaColumns As List(Of SchemaColumn) = Nothing
    ''' <summary>
    ''' Both constructors set this to Me.
    ''' </summary>
    Private _ThisObject As Overlay

    Public Property ThisObject() As Overlay
        Get
            Return _ThisObject
        End Get
        Set(ByVal value As Overlay)
            _ThisObject = value
        End Set
    End Property

    Public Sub New(ByVal sis As MapModeller, ByVal overlayNo As Integer)
        _sis = sis
        ' The name is read before anything else because its text decides whether the rest of the
        ' overlay is read at all.
        _name = _sis.GetStr(5, overlayNo, "_name$")
        Dim nIcon As Integer = _sis.GetInt(5, overlayNo, "_nIcon&")
        ' ToUpper makes the text match case-insensitive. If the name contains it, or the icon
        ' value is 24, status, dataset and class keep their defaults of 0, 0 and Nothing and no
        ' schema is read. The overlay number is still stored below.
        If (Not _name.ToUpper.Contains("UNABLE TO OPEN DATASET")) And (Not nIcon = 24) Then
            _status = _sis.GetInt(5, overlayNo, "_status&")
            _dataset = _sis.GetInt(5, overlayNo, "_nDataset&")
            If _dataset > 0 Then
                ' The class is looked up by dataset number under selector 6, not by overlay
                ' number.
                _class = _sis.GetStr(6, _dataset, "_class$")
                getSchemaColumns(overlayNo)
            End If
        End If
        ' This is assigned only after the reads, so getSchemaColumns is given overlayNo as a
        ' parameter while _overlayNo is still -1.
        _overlayNo = overlayNo
        ThisObject = Me
    End Sub

    Public Sub New(ByVal overlayNo As Integer, ByVal name As String, ByVal status As Integer)
        ' used when not taking from a sis map, such as in allocateDemands
        _overlayNo = overlayNo
        _name = name
        _status = status
        ThisObject = Me
    End Sub

    Public Property OverlayNo() As Integer
        Get
            Return _overlayNo
        End Get
        Set(ByVal value As Integer)
            _overlayNo = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return _status
        End Get
        Set(ByVal value As Integer)
            _status = value
        End Set
    End Property

    Public Property DatasetNo() As Integer
        Get
            Return _dataset
        End Get
        Set(ByVal value As Integer)
            _dataset = value
        End Set
    End Property

    Public Property DatasetClass() As String
        Get
            Return _class
        End Get
        Set(ByVal value As String)
            _class = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return _name
    End Function

    Public ReadOnly Property SchemaColumns() As List(Of SchemaColumn)
        Get
            Return _schemaColumns
        End Get
    End Property

    Private Sub getSchemaColumns(ByVal overlayNo As Integer)
        ' A fresh list on each call keeps a rebuild from appending to the old columns.
        _schemaColumns = New List(Of SchemaColumn)
        If Not IsNothing(_sis) Then
            ' Copying into "OverlaySchema" and then loading it must come first, because the column
            ' count and each SchemaColumn read from whichever schema is currently loaded.
            _sis.GetOverlaySchema(overlayNo, "OverlaySchema")
            _sis.LoadSchema("OverlaySchema")
            Dim nColumns As Integer = _sis.GetInt(11, 0, "_nColumns&")
            ' A column count of 0 leaves the list empty rather than Nothing.
            For idx As Integer = 0 To nColumns - 1
                Dim schemaColumn As New SchemaColumn(_sis, idx)
                _schemaColumns.Add(schemaColumn)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a column with the given formula unless one with an equal formula string already exists,
    ''' in which case it returns without touching the map.
    ''' </summary>
    Public Sub AddSchemaColumn(ByVal formula As String)
        If Not IsNothing(_sis) Then
            _sis.GetOverlaySchema(_overlayNo, "OverlaySchema")
            _sis.LoadSchema("OverlaySchema")
            Dim cols As Int32 = _sis.GetInt(11, 0, "_nColumns&")
            Dim foundCol As Boolean = False
            For i As Integer = 0 To cols - 1
                ' A match ends the sub at once, so the schema is neither stored nor reloaded.
                If _sis.GetStr(12, i, "_formula$") = formula Then
                    foundCol = True
                    Exit Sub
                End If
            Next i

            ' if we got to here, then we need to insert the new column
            If Not foundCol Then
                ' insert the schema Column
                _sis.InsertSchemaColumn(formula, cols)
                ' Storing and then setting the schema pushes the inserted column back to the
                ' overlay. Without these calls only the loaded copy would change. The column goes
                ' at index cols, after the last one, so with 3 columns (0 to 2) it lands at index
                ' 3.
                _sis.StoreSchema("OverlaySchema")
                _sis.SetOverlaySchema(_overlayNo, "OverlaySchema")

                ' also add it to the class in memory
                If Not IsNothing(_schemaColumns) Then _schemaColumns.Clear()
                ' Re-reading from the map makes the list match the stored schema, including the
                ' new column.
                getSchemaColumns(_overlayNo)
            End If
        End If
    End Sub
End Class

''' <summary>
''' Holds one schema column's formula, description and numeric type code, read from the schema
''' currently loaded in the map.
''' </summary>
Public Class SchemaColumn

    Private _columnNo As Integer = -1
    Private _formula As String = Nothing
    Private _description As String = Nothing
    Private _type As Integer = 0
    Private _ThisObject As SchemaColumn

    Public Property ThisObject() As SchemaColumn
        Get
            Return _ThisObject
        End Get
        Set(ByVal value As SchemaColumn)
            _ThisObject = value
        End Set
    End Property

    Public Sub New(ByVal sis As MapManager, ByVal columnNo As Integer)
        ' Any exception leaves the defaults in place: column -1, formula and description Nothing,
        ' type 0. All three numeric-type properties then return False.
        Try
            _formula = sis.GetStr(12, columnNo, "_formula$")
            _description = sis.GetStr(12, columnNo, "_description$")
            _type = sis.GetInt(12, columnNo, "_type&")
            _columnNo = columnNo
        Catch ex As Exception
        End Try

        ThisObject = Me
    End Sub

    ''' <summary>
    ''' The description is set to "" so that ToString returns an empty string, while the formula
    ''' stays Nothing and the type stays 0.
    ''' </summary>
    Public Sub New()
        ' used in analysis for a field that doesn't exist but is added to output
        _description = ""
        ThisObject = Me
    End Sub

    Public ReadOnly Property Formula() As String
        Get
            Return _formula
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property IsInt() As Boolean
        ' integer is 2 or 3
        Get
            Return _type = 2 Or _type = 3
        End Get
    End Property

    Public ReadOnly Property IsFloat() As Boolean
        ' type is float, single 4, float 5, double 6, percent 14
        Get
            Return _type = 4 Or _type = 5 Or _type = 6 Or _type = 14
        End Get

    End Property

    Public ReadOnly Property IsIntOrFloat() As Boolean
        Get
            ' Covers the same codes as IsInt and IsFloat together.
            Return _type = 2 Or _type = 3 Or _type = 4 Or _type = 5 Or _type = 6 Or _type = 14
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Returns the description, so lists and combo boxes of columns show it as their text.
        Return _description
    End Function

End Class
