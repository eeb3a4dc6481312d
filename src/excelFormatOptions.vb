' Holds chart formatting settings and a run-long cache of RGB colours for each incident category,
' read from an Access table. LoadIncidentCategoryRGB fills four parallel lists: category names
' plus their red, green and blue values. The R, G and B lookups find a name's position in the name
' list and read the same position from the matching colour list. Those lookups call IndexOf on the
' name list without checking for Nothing, so LoadIncidentCategoryRGB has to run before them. The
' count, index and defined checks return 0, "" or False before any load.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Public Class ExcelFormatOptions
    Private _outputStationNames As Boolean = False
    Private _rotateStationIds As Boolean = False
    Private _chartColourIndex1 As Integer = 17 ' light purple, fairly pale, too pale for actual viewing on a screen (but fine for screen grabs for a slide)
    Private _chartColourIndex2 As Integer = 18 ' 8532 dark purple
    Private _chartColourIndex3 As Integer = 21 ' 6295 blue
    Private _chartColourIndexHigher As Integer = 3 ' red for extremes
    Private _chartColourIndexHeading As Integer = 6 ' yellow for heading colour
    Private _chartWidth As Double = 800.0
    Private _chartHeight As Double = 400.0

    ' when a colour has been allocated it will be cached here for the remainder of the run
    Private _incidentCategory As List(Of String) = Nothing
    ''' <summary>
    ''' These three lists run parallel to _incidentCategory: position i in each belongs to the same
    ''' category, which holds only because the load adds to all four together.
    ''' </summary>
    Private _incidentCategoryR As List(Of Integer) = Nothing
    Private _incidentCategoryG As List(Of Integer) = Nothing
    Private _incidentCategoryB As List(Of Integer) = Nothing

    Public Property OutputStationNames() As Boolean
        Get
            Return _outputStationNames
        End Get
        Set(ByVal value As Boolean)
            _outputStationNames = value
        End Set
    End Property

    Public Property RotateStationIds() As Boolean
        Get
            Return _rotateStationIds
        End Get
        Set(ByVal value As Boolean)
            _rotateStationIds = value
        End Set
    End Property

    Public Property ChartColourIndex1() As Integer
        Get
            Return _chartColourIndex1
        End Get
        Set(ByVal value As Integer)
            _chartColourIndex1 = value
        End Set
    End Property

    Public Property ChartColourIndex2() As Integer
        Get
            Return _chartColourIndex2
        End Get
        Set(ByVal value As Integer)
            _chartColourIndex2 = value
        End Set
    End Property

    Public Property ChartColourIndex3() As Integer
        Get
            Return _chartColourIndex3
        End Get
        Set(ByVal value As Integer)
            _chartColourIndex3 = value
        End Set
    End Property

    Public Property ChartColourIndexHigher() As Integer
        Get
            Return _chartColourIndexHigher
        End Get
        Set(ByVal value As Integer)
            _chartColourIndexHigher = value
        End Set
    End Property

    Public Property ChartColourIndexHeading() As Integer
        Get
            Return _chartColourIndexHeading
        End Get
        Set(ByVal value As Integer)
            _chartColourIndexHeading = value
        End Set
    End Property

    Public Property ChartWidth() As Double
        Get
            Return _chartWidth
        End Get
        Set(ByVal value As Double)
            _chartWidth = value
        End Set
    End Property

    Public Property ChartHeight() As Double
        Get
            Return _chartHeight
        End Get
        Set(ByVal value As Double)
            _chartHeight = value
        End Set
    End Property

    Public Sub LoadIncidentCategoryRGB()
        ' collect the incident category RGB information from the access database
        If IsNothing(_incidentCategory) Then
            ' The first call creates the lists and later calls clear them, so a reload replaces
            ' the cached colours rather than appending duplicates.
            _incidentCategory = New List(Of String)
            _incidentCategoryR = New List(Of Integer)
            _incidentCategoryG = New List(Of Integer)
            _incidentCategoryB = New List(Of Integer)
        Else
            _incidentCategory.Clear()
            _incidentCategoryR.Clear()
            _incidentCategoryG.Clear()
            _incidentCategoryB.Clear()
        End If

        ' The shared connection is opened only when closed, and this method leaves it open
        ' afterwards.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim conversionCommand As OleDbCommand
        Dim aReader As OleDb.OleDbDataReader
        ' If the query cannot run, a message is shown and the method exits, leaving the lists
        ' freshly created or cleared and empty.
        Try
            ' attempt to read the incident categories, and current RGB for each one, if previously stored, into separate lists
            conversionCommand = New OleDbCommand("SELECT IncidentCategoryPk, IncidentCategoryType, UuDayRGB FROM tblIncidentCategories ORDER BY IncidentCategoryType", gvAccessCn)
            aReader = conversionCommand.ExecuteReader()
        Catch ex As Exception
            modellingCommonCode.writeExclamation("Error getting incident category data" & vbCrLf & ex.Message, MessageBoxIcon.Error) ' shouldn't happen
            Exit Sub
        End Try

        Try
        While aReader.Read()
            ' Rows with a null RGB get no entry at all, so lookups for that category fall back to
            ' 128 and IncidentCategoryDefined returns False.
            If Not IsDBNull(aReader.Item("UuDayRGB")) Then
                Dim incidentCategoryType As String = CStr(aReader.Item("UuDayRGB"))
                ' Accepts exactly three groups of one to three digits separated by commas, with
                ' whitespace allowed only around the commas. For example "255, 0 ,12" matches,
                ' while " 255,0,12" or "255,0,12,0" does not.
                Dim aRegExp As New Regex("^(?<R>\d{1,3})\s*,\s*(?<G>\d{1,3})\s*,\s*(?<B>\d{1,3})$", RegexOptions.IgnoreCase)
                If aRegExp.IsMatch(incidentCategoryType) Then
                    Dim aMatch As Match = aRegExp.Match(incidentCategoryType)
                    Dim categoryR As Integer = CInt(aMatch.Groups("R").Value)
                    Dim categoryG As Integer = CInt(aMatch.Groups("G").Value)
                    Dim categoryB As Integer = CInt(aMatch.Groups("B").Value)

                    ' Because the pattern allows up to 999, a row such as "300,0,0" matches but is
                    ' dropped whole here rather than clamped.
                    If categoryR < 256 And categoryG < 256 And categoryB < 256 Then
                        ' Rows arrive ordered by IncidentCategoryType, so index-based enumeration
                        ' through IncidentCategory(index) is alphabetical. If a name repeats, only
                        ' its first entry is ever found by IndexOf.
                        _incidentCategory.Add(CStr(aReader.Item("IncidentCategoryType")))
                        _incidentCategoryR.Add(categoryR)
                        _incidentCategoryG.Add(categoryG)
                        _incidentCategoryB.Add(categoryB)
                    End If
                End If
            End If
        End While
        Finally
            ' Runs even if reading a row throws, so the reader is closed and the command disposed
            ' on every path that reached this block.
            aReader.Close()
            conversionCommand.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The result starts at the neutral 128 and is replaced only on an exact, case-sensitive name
    ''' match. An unknown category therefore yields 128,128,128 across the three lookups.
    ''' </summary>
    Public Function IncidentCategoryR(ByVal incidentCategory As String) As Integer
        ' return RGB for the supplied category, if been defined
        ' if not, pick something neutral
        IncidentCategoryR = 128
        Dim index As Integer = _incidentCategory.IndexOf(incidentCategory)
        If index <> -1 Then IncidentCategoryR = _incidentCategoryR.Item(index)
    End Function
    ''' <summary>
    ''' Same lookup as IncidentCategoryR, reading the green list at the matched position.
    ''' </summary>
    Public Function IncidentCategoryG(ByVal incidentCategory As String) As Integer
        IncidentCategoryG = 128
        Dim index As Integer = _incidentCategory.IndexOf(incidentCategory)
        If index <> -1 Then IncidentCategoryG = _incidentCategoryG.Item(index)
    End Function
    ''' <summary>
    ''' Same lookup again, reading the blue list.
    ''' </summary>
    Public Function IncidentCategoryB(ByVal incidentCategory As String) As Integer
        IncidentCategoryB = 128
        Dim index As Integer = _incidentCategory.IndexOf(incidentCategory)
        If index <> -1 Then IncidentCategoryB = _incidentCategoryB.Item(index)
    End Function

    ''' <summary>
    ''' Counts only the categories that had a valid RGB value, not every row in the table, and gives
    ''' 0 before any load.
    ''' </summary>
    Public ReadOnly Property IncidentCategoryCount() As Integer
        Get
            If IsNothing(_incidentCategory) Then
                IncidentCategoryCount = 0
            Else
                IncidentCategoryCount = _incidentCategory.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns "" for a negative or too-large index or before any load, so callers can loop from 0
    ''' to IncidentCategoryCount - 1.
    ''' </summary>
    Public Function IncidentCategory(ByVal index As Integer) As String
        ' return the incident category string for the supplied base-zero index
        IncidentCategory = ""
        If Not IsNothing(_incidentCategory) Then
            If index >= 0 And index < _incidentCategory.Count Then
                IncidentCategory = _incidentCategory(index)
            End If
        End If
    End Function

    ''' <summary>
    ''' True only for names that passed the RGB checks during the last load.
    ''' </summary>
    Public Function IncidentCategoryDefined(ByVal incidentCategory As String) As Boolean
        ' return true if this incident category has been defined
        IncidentCategoryDefined = False
        If Not IsNothing(_incidentCategory) Then
            IncidentCategoryDefined = (_incidentCategory.IndexOf(incidentCategory) > -1)
        End If
    End Function

End Class
