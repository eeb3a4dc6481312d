' Works out which kind of published analysis report an Excel file holds, then reads its model
' name, model inputs and filter settings from the title sheet. openWorkbook opens the file
' read-only through Excel interop and compares the title in cell A1 of the first sheet with known
' report titles. It then checks the sheet layout, sets the workbook type, and passes the title
' sheet and a starting row to _readFilters. _readFilters fills the model-input and filter fields
' that the read-only properties expose, and the Model properties strip table prefixes from those
' values when they are read. openWorkbook must run before these properties are read; until then
' they return Nothing or the constructor defaults.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO

Partial Public Class wmWorkbook

#Region "File Format Constants used to extract data from published worksheets"

    Private Const _att_startColumnForBaseCase As Integer = 4
    Private Const _att_startColumnForScenarios As Integer = 9

    ''' <summary>
    ''' Number of standard report columns in base case cases
    ''' </summary>
    ''' <remarks></remarks>
    Private Const _att_numColumnsInBaseCase As Integer = 5

    ''' <summary>
    ''' Number of standard report columns in scenario cases
    ''' </summary>
    ''' <remarks></remarks>
    Private Const _att_numScenarioCols As Integer = 9

#End Region

#Region "Private Data Members"

    ''' <summary>
    ''' Stays NotRecognized until openWorkbook matches both a known title and the expected sheet
    ''' layout; openWorkbook also returns this value.
    ''' </summary>
    Private _workbookType As wmWorkbookType
    Private _fileLocation As String
    Private _modelName As String
    Private _errorMessage As String

    ''' <summary>
    ''' Set only for coalesced-target workbooks, from cell B6 of the title sheet.
    ''' </summary>
    Private _startFrom As String

    Private _listStations As List(Of String) = Nothing
    Private _listVehicleClasses As List(Of String) = Nothing
    Private _listHistoricAppliances As List(Of String) = Nothing
    Private _listShifts As List(Of String) = Nothing

    Private _databaseName As String
    Private _formCallingMe As FormCompareWorkbooks = Nothing

    ' List of baseline attendance targets, each containing a collaction of zones - used when comparing UtilisationByStation workbooks
    Private _baseCaseAttendanceTargets As List(Of attendanceTarget) = Nothing

    ' This is a total hack, it contains a list of the scopes (zone codes) that were in the WMDB but then removed by the user,
    '  so while the target dialog is still open the user can put the zones back in and we can produce the correct figures
    Private _scopesNotInWmdb As List(Of String)

#Region "Workbook Filters"

    ''' <summary>
    ''' Copied as they stand from column B of the title sheet by _readFilters; each stays Nothing if
    ''' the sheet was never read or the read stopped before reaching it.
    ''' </summary>
    Private _filterDateRange As String = Nothing
    Private _filterSpatial As String = Nothing
    Private _filterActualIncidentType As String = Nothing
    Private _filterOriginalIncidentType As String = Nothing
    Private _filterVehicleClass As String = Nothing
    Private _filterStations As String = Nothing
    Private _filterLifeRisks As String = Nothing

#End Region

#Region "Model Inputs"

    ''' <summary>
    ''' Filled only when the title sheet has a "Model Inputs" heading in column A on the row just
    ''' above the filter start row.
    ''' </summary>
    Private _modelCallouts As String = Nothing
    Private _modelAppliances As String = Nothing
    Private _modelStations As String = Nothing
    Private _modelRouting As String = Nothing

    ''' <summary>
    ''' Set only for AnalysisAttendanceByTargets workbooks, and true only when cell H1 of the
    ''' Results sheet reads "Mean".
    ''' </summary>
    Private _hasStatsColumns As Boolean = False

#End Region

#End Region

    ''' <summary>
    ''' Leaves the object unrecognised with no file, so openWorkbook has to be called before any
    ''' workbook values exist.
    ''' </summary>
    Sub New()
        Me._workbookType = wmWorkbookType.NotRecognized
        Me._fileLocation = Nothing
        Me._modelName = Nothing
        Me._errorMessage = ""
        Me._databaseName = Nothing
        Me._startFrom = Nothing
    End Sub

    ''' <summary>
    ''' Records the caller's type and path without opening the file, so the filters and model values
    ''' stay Nothing; openWorkbook resets the type when it runs.
    ''' </summary>
    Sub New(ByVal wworkbookType As wmWorkbookType,
            ByVal fileLocation As String)
        Me._workbookType = wworkbookType
        Me._fileLocation = fileLocation
        Me._modelName = Nothing
        Me._errorMessage = ""
        Me._databaseName = Nothing
        Me._startFrom = Nothing
    End Sub

#Region "Public Properties"

    Public ReadOnly Property workbookType As wmWorkbookType
        Get
            Return Me._workbookType
        End Get
    End Property

    Public ReadOnly Property workbookTypeCaption As String
        Get
            ' Only the three comparable workbook types get a descriptive caption; NotRecognized
            ' and any other value get the not-supported text.
            Select Case Me._workbookType
                Case wmWorkbookType.AnalysisAttendanceByTargets
                    Return "Attendance analysis against targets"
                Case wmWorkbookType.UtilisationByStation
                    Return "Unit utilisation by station"
                Case wmWorkbookType.AnalysisAttendanceByCoalescedTargets
                    Return "Attendance analysis against coalesced targets"
                Case Else
                    Return "Workbook compare not supported"
            End Select
        End Get
    End Property

    Public ReadOnly Property fileLocation As String
        Get
            Return Me._fileLocation
        End Get
    End Property

    Public ReadOnly Property modelName As String
        Get

            ' Removes the six-character "tblMO_" prefix and writes the result back to the field,
            ' so later reads skip the work; for example "tblMO_Base" becomes "Base".
            If Not IsNothing(Me._modelName) AndAlso _
               Me._modelName.StartsWith("tblMO_") Then
                Me._modelName = Me._modelName.Substring(6, Me._modelName.Length - 6)
            End If

            Return Me._modelName

        End Get
    End Property

    Public ReadOnly Property FilterDateRange As String
        Get
            Return _filterDateRange
        End Get
    End Property

    Public ReadOnly Property FilterLifeRisks As String
        Get
            Return _filterLifeRisks
        End Get
    End Property

    Public ReadOnly Property FilterOriginalIncidentType As String
        Get
            Return _filterOriginalIncidentType
        End Get
    End Property

    Public ReadOnly Property FilterActualIncidentType As String
        Get
            Return _filterActualIncidentType
        End Get
    End Property

    Public ReadOnly Property FilterSpatial As String
        Get
            Return _filterSpatial
        End Get
    End Property

    Public ReadOnly Property FilterStations As String
        Get
            Return _filterStations
        End Get
    End Property

    Public ReadOnly Property FilterVehicleClass As String
        Get
            Return _filterVehicleClass
        End Get
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            Return Me._errorMessage
        End Get
    End Property

    Public Property UpdateForm As FormCompareWorkbooks
        Get
            Return Me._formCallingMe
        End Get
        Set(value As FormCompareWorkbooks)
            Me._formCallingMe = value
        End Set
    End Property

    Public ReadOnly Property StartFrom As String
        Get
            Return Me._startFrom
        End Get
    End Property

#Region "Private Properties"

    Private ReadOnly Property ModelCallouts As String
        Get

            ' When the model name is exactly "Historic data", the callouts value read from the
            ' sheet is replaced by that same text, so no prefix stripping applies.
            If Not IsNothing(Me._modelName) AndAlso _
               Me._modelName = "Historic data" Then
                Me._modelCallouts = "Historic data"
            End If

            ' Strips the seven-character "tblART_" prefix in place; IsNullOrWhiteSpace keeps an
            ' unset or blank cell value away from StartsWith.
            If Not String.IsNullOrWhiteSpace(Me._modelCallouts) AndAlso _
               Me._modelCallouts.StartsWith("tblART_") Then
                Me._modelCallouts = Me._modelCallouts.Substring(7, Me._modelCallouts.Length - 7)
            End If

            Return Me._modelCallouts

        End Get
    End Property

    Private ReadOnly Property ModelAppliances As String
        Get

            ' Same override and prefix handling as ModelCallouts, here with the "tblRST_" prefix.
            If Not IsNothing(Me._modelName) AndAlso _
               Me._modelName = "Historic data" Then
                Me._modelAppliances = "Historic data"
            End If

            If Not String.IsNullOrWhiteSpace(Me._modelAppliances) AndAlso _
               Me._modelAppliances.StartsWith("tblRST_") Then
                Me._modelAppliances = Me._modelAppliances.Substring(7, Me._modelAppliances.Length - 7)
            End If

            Return Me._modelAppliances

        End Get
    End Property

    Private ReadOnly Property ModelStations As String
        Get

            ' Same override and prefix handling as ModelCallouts, here with the "tblSST_" prefix.
            If Not IsNothing(Me._modelName) AndAlso _
               Me._modelName = "Historic data" Then
                Me._modelStations = "Historic data"
            End If

            If Not String.IsNullOrWhiteSpace(Me._modelStations) AndAlso _
               Me._modelStations.StartsWith("tblSST_") Then
                Me._modelStations = Me._modelStations.Substring(7, Me._modelStations.Length - 7)
            End If

            Return Me._modelStations

        End Get
    End Property

    Private ReadOnly Property ModelRouting As String
        Get

            ' Routing only gets the historic-data override; no table prefix is removed from it.
            If Not IsNothing(Me._modelName) AndAlso _
               Me._modelName = "Historic data" Then
                Me._modelRouting = "Historic data"
            End If

            Return Me._modelRouting

        End Get
    End Property

    Public ReadOnly Property HasStatsColumns As Boolean
        Get
            Return _hasStatsColumns
        End Get
    End Property

#End Region

#End Region

#Region "Public Methods"

    Public Overrides Function ToString() As String
        ' Returns the path, which is Nothing after openWorkbook has been given a missing file.
        Return Me._fileLocation
    End Function

    '---------------------------------------------------------------------------------
    ' Opens a workbook for class wmWorkbook
    '---------------------------------------------------------------------------------
    Public Function openWorkbook(ByVal fileLocation As String) As wmWorkbookType

        ' The type is reset before any check, so a failed or unmatched open reports NotRecognized
        ' rather than a result from an earlier call.
        Me._fileLocation = fileLocation
        Me._workbookType = wmWorkbookType.NotRecognized

        openWorkbook = wmWorkbookType.NotRecognized

        Try
            If File.Exists(Me._fileLocation) = True Then

                ' A new Excel instance starts on each call, and the Finally block below always
                ' shuts it down.
                Dim xlApp As New Application             ' Excel
                Dim xlWorkBook As Workbook = Nothing     ' Excel's workbook

                Try

                    ' The Open arguments are the path, UpdateLinks False and ReadOnly True, so
                    ' external links are not refreshed and the file is opened read-only.
                    xlWorkBook = xlApp.Workbooks.Open(fileLocation, False, True)

                    ' If we get two or more sheets  ...
                    If xlWorkBook.Worksheets.Count >= 2 Then

                        ' Get the 1st sheet name and depending on what it is ...
                        If xlWorkBook.Worksheets(1).name = "Title" Then

                            ' The Title sheet's A1 text alone chooses which layout checks and
                            ' filter start row apply below.
                            Dim mainTitle As String = xlWorkBook.Worksheets(1).Range("A1").Value

                            Select Case mainTitle

                                ' Both title spellings count as the same report.
                                Case "Unit Utilisation Analsyis By Station",
                                     "Unit Utilisation Analysis By Station"

                                    ' We get following format if we don't split by incident type for Unit Utilisation By Station
                                    ' 'workbookType' sheet(s) is Sunday to Saturday, followed by 'Composite' sheet

                                    ' If we get 9  worksheets and they are named as above ...
                                    If xlWorkBook.Worksheets.Count = 9 AndAlso (xlWorkBook.Worksheets(2).Name = "Sunday" And xlWorkBook.Worksheets(3).Name = "Monday" And xlWorkBook.Worksheets(4).Name = "Tuesday" And _
                                       xlWorkBook.Worksheets(5).Name = "Wednesday" And xlWorkBook.Worksheets(6).Name = "Thursday" And xlWorkBook.Worksheets(7).Name = "Friday" And xlWorkBook.Worksheets(8).Name = "Saturday" And xlWorkBook.Worksheets(9).Name = "Composite") Then

                                        ' Only reached with exactly nine sheets: Title, the seven
                                        ' day sheets and Composite in that order; any other layout
                                        ' leaves the type NotRecognized even though the title
                                        ' matched.
                                        _workbookType = wmWorkbookType.UtilisationByStation

                                        ' The filters normally start at row 6; when A5 holds
                                        ' "Table:", the model name is in B5 and the filter block
                                        ' moves down to row 8.
                                        Dim filterStartRow As Integer = (5 + 1)

                                        Try
                                            If xlWorkBook.Worksheets(1).Range("A5").Value = "Table:" Then
                                                Me._modelName = xlWorkBook.Worksheets(1).Range("B5").Value
                                                filterStartRow = 5 + 3
                                            End If
                                        Catch ex As Exception
                                            ' A failed cell read only clears the model name, and
                                            ' type detection still goes ahead.
                                            Me._modelName = Nothing
                                        End Try

                                        _readFilters(xlWorkBook.Sheets(1), filterStartRow)

                                    End If

                                ' These titles are recognised but set no type, so openWorkbook
                                ' returns NotRecognized for them.
                                Case "Unit Utilisation Analsyis",
                                     "Unit Utilisation Analysis",
                                     "Analysis of number of incidents assigned by Station Ground",
                                     "Analysis of number of callouts/mobilisations per station",
                                     "Analysis of 1st and 2nd Appliance Attendance Times"

                                    ' Known report, not supported for comparison

                                Case "Analysis of attendance by Incident Category targets",
                                     "Analysis of attendance by Life Risk targets"

                                    ' Expected workbook type to compare (other workbook types have first sheet name 'workbookType') ...
                                    If xlWorkBook.Worksheets(2).Name = "Results" Then

                                        ' Requires the second sheet to be named "Results";
                                        ' otherwise the type stays NotRecognized. The Mean check
                                        ' on H1 of that sheet sets HasStatsColumns.
                                        Me._workbookType = wmWorkbookType.AnalysisAttendanceByTargets

                                        ' We get following format if we don't split by incident type for Life Risk targets
                                        ' identify if this workbookType has "Stats by Appliance" columns in the results sheet
                                        Me._hasStatsColumns = (xlWorkBook.Worksheets(2).Range("H1").Value = "Mean")

                                        ' The model name is always taken from B5 here, with no
                                        ' "Table:" check, and a failed read is ignored; the filter
                                        ' block then starts at row 8.
                                        Try
                                            Me._modelName = xlWorkBook.Worksheets(1).Range("B5").Value
                                        Catch ex As Exception
                                        End Try

                                        ' This filter start row is constant for 'workbookType' and 'UtilisationByStation' workbook
                                        _readFilters(xlWorkBook.Sheets(1), 5 + 3)

                                    End If

                                Case "Analysis of attendance by coalesced Incident Category targets",
                                     "Analysis of attendance by coalesced Life Risk targets"

                                    ' Coalesced reports also carry a start-from value in B6, which
                                    ' puts the filter block one row lower than for the other
                                    ' types, at row 9.
                                    If xlWorkBook.Worksheets(2).Name = "Results" Then

                                        Me._workbookType = wmWorkbookType.AnalysisAttendanceByCoalescedTargets

                                        Try
                                            Me._modelName = xlWorkBook.Worksheets(1).Range("B5").Value
                                        Catch ex As Exception
                                        End Try

                                        Try
                                            Me._startFrom = xlWorkBook.Worksheets(1).Range("B6").Value

                                        Catch ex As Exception
                                        End Try

                                        _readFilters(xlWorkBook.Sheets(1), 5 + 4)

                                    End If

                                ' An unknown title leaves the type NotRecognized. A first sheet
                                ' not named Title, or fewer than two sheets, skips this Select
                                ' altogether with the same result.
                                Case Else
                                    ' Well then, what sort of workbook does that correspond to!
                                    Me._workbookType = wmWorkbookType.NotRecognized

                            End Select
                        End If

                    End If

                Catch ex As Exception

                Finally

                    ' The finally block closes the workbook, if it opened, without saving and always
                    ' quits Excel. It also releases the COM reference and forces collection so that
                    ' the Excel process does not stay running after the read.
                    If xlWorkBook IsNot Nothing Then xlWorkBook.Close(SaveChanges:=False)

                    ' Quit and FinalReleaseComObject run even when Open threw, because xlApp is
                    ' created before the inner Try.
                    xlApp.Quit()
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlApp)
                    xlApp = Nothing

                    ' Collecting, then waiting for finalizers, then collecting again lets COM
                    ' wrappers that are freed by finalizers be reclaimed in the second pass.
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    GC.Collect()

                End Try

            Else
                ' For a missing file, no Excel instance is started; the path is cleared and the
                ' reason is kept for ErrorMessage.
                Me._errorMessage = String.Format("File does not exist: {0}", Me._fileLocation)
                Me._fileLocation = Nothing
            End If

        Catch ex As Exception

        End Try

        ' Exceptions raised during the read are caught without a message, so the result is
        ' whatever type had been set when reading stopped.
        openWorkbook = Me._workbookType

    End Function

    '---------------------------------------------------------------------------------
    ' Read scenario filters from the title worksheet. This routine is _specific_ to the formatting of that 
    ' sheet ...   Don't ask of the future.
    '---------------------------------------------------------------------------------
    Private Sub _readFilters(xlws As Worksheet, filterStartRow As Integer)

        ' Reads column B at fixed offsets from filterStartRow. For example, with 8 and "Model
        ' Inputs" in A7, the inputs come from rows 8 to 11 and the filters from rows 14 to 20.
        Dim rowOffset As Integer = filterStartRow

        Try
            ' In earlier file formats there is no block of filter options above the date range setting ...
            If xlws.Cells(rowOffset - 1, 1).value2 = "Model Inputs" Then

                Me._modelCallouts = xlws.Cells(rowOffset, 2).value2
                Me._modelAppliances = xlws.Cells(rowOffset + 1, 2).value2
                Me._modelStations = xlws.Cells(rowOffset + 2, 2).value2
                Me._modelRouting = xlws.Cells(rowOffset + 3, 2).value2
                ' Moves past the four input rows and two further rows to reach the filter block.
                rowOffset = rowOffset + 6
            End If

            ' The seven filter values sit on consecutive rows in column B. Value2 gives the raw
            ' cell value, which becomes a String on assignment, and if one read fails the later
            ' fields keep their earlier values.
            Me._filterDateRange = xlws.Cells(rowOffset, 2).value2
            Me._filterSpatial = xlws.Cells(rowOffset + 1, 2).value2
            Me._filterActualIncidentType = xlws.Cells(rowOffset + 2, 2).value2
            Me._filterOriginalIncidentType = xlws.Cells(rowOffset + 3, 2).value2
            Me._filterVehicleClass = xlws.Cells(rowOffset + 4, 2).value2
            Me._filterStations = xlws.Cells(rowOffset + 5, 2).value2
            Me._filterLifeRisks = xlws.Cells(rowOffset + 6, 2).value2

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
