' Defines a compare batch operation that pairs one base workbook with the scenario workbooks
' listed in a list box and an output workbook path. It also defines batchWorkbook, a small holder
' for a workbook's type and file location. The constructor turns the base case and each list box
' entry into batchWorkbook objects. SetOptions writes the output file name into the profile
' through the MapManager given to the constructor or to setSIS, so one of those must run before
' it. ToString gives a one-line summary for the operations list.
Imports Talbenor.SIS.GisLink.Library
Imports System.Windows.Forms

Public Class Comparison
    Inherits BatchOperation

    ' Workload Modeller batch option manager.

    Private _outputFile As String = ""              ' an Excel workbook to hold the results.
    ''' <summary>
    ''' Stays Nothing after the parameterless constructor until setSIS is called.
    ''' </summary>
    Private _sis As MapManager = Nothing
    Private _baseCase As batchWorkbook = Nothing

    Private _scenarios As List(Of batchWorkbook) = Nothing

    Public Sub New()

    End Sub

    Public Sub New(ByVal sis As MapManager,
                   ByVal baseCase As wmWorkbook,
                   ByVal lb As ListBox,
                   ByVal outputFile As String)

        ' we are passed in the base case, a listbox, and all the possible scenarios.
        ' the listbox contains only the scenarios that we want to compare with the base case.

        Operation = "COMPARE"
        _sis = sis

        ' Only the type and file location of the base case are kept, and no other wmWorkbook
        ' member goes into the operation.
        _baseCase = New batchWorkbook(baseCase.workbookType, baseCase.fileLocation)

        ' Load items from the listbox.

        _scenarios = New List(Of batchWorkbook)

        ' Every list box entry must be a wmWorkbook or DirectCast throws InvalidCastException. An
        ' empty list box gives an empty scenario list.
        For Each item In lb.Items
            Dim sc As wmWorkbook = DirectCast(item, wmWorkbook)
            Dim newWorkbook As New batchWorkbook(sc.workbookType, sc.fileLocation)
            _scenarios.Add(newWorkbook)
        Next

        _outputFile = outputFile

    End Sub

    Public Overrides Sub setSIS(ByVal sis As MapManager)
        _sis = sis
    End Sub

    Public Sub SetOptions()
        ' Only the output file name is written here; the base case and scenarios are not put into
        ' the profile by this method.
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", _outputFile)
    End Sub

    Public Overrides Function ToString() As String
        ' A string to display on the operations listbox.
        Dim s As String = Nothing
        ' Exactly one scenario gets singular wording. Zero or several use the plural branch, for
        ' example "0 Scenarios" or "3 Scenarios". This needs _scenarios set, which the
        ' parameterless constructor does not do.
        If _scenarios.Count = 1 Then
            s = String.Format("Base={0}. 1 Scenario. Output={1}.", Utils.GetFileNameFromFullPath(_baseCase.FileLocation), Utils.GetFileNameFromFullPath(_outputFile))
        Else
            s = String.Format("Base={0}. {1} Scenarios. Output={2}.", Utils.GetFileNameFromFullPath(_baseCase.FileLocation), _scenarios.Count, Utils.GetFileNameFromFullPath(_outputFile))
        End If


        Return s
    End Function

    Public Property OutputFile() As String
        Get
            Return _outputFile
        End Get

        Set(ByVal Value As String)
            _outputFile = Value
        End Set
    End Property

    Public Property BaseCase() As batchWorkbook
        Get
            Return _baseCase
        End Get

        Set(ByVal Value As batchWorkbook)
            _baseCase = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the operation's own list, so adding to or removing from it changes the
    ''' scenarios this operation holds.
    ''' </summary>
    Public Property Scenarios() As List(Of batchWorkbook)
        Get
            Return _scenarios
        End Get

        Set(ByVal Value As List(Of batchWorkbook))
            _scenarios = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds a workbook type and path. The parameterless constructor leaves the type NotRecognized and
''' the path empty.
''' </summary>
Public Class batchWorkbook
    ' utility class.
    Private _fileLocation As String = ""
    Private _workbookType As wmWorkbookType = wmWorkbookType.NotRecognized

    Public Sub New()
    End Sub

    Public Sub New(ByVal workbookType As wmWorkbookType, ByVal fileLocation As String)
        _workbookType = workbookType
        _fileLocation = fileLocation
    End Sub

    Public Overrides Function ToString() As String
        ' List controls that display these objects show this text rather than the type name.
        Return Utils.GetFileNameFromFullPath(_fileLocation)
    End Function

    Public Property FileLocation() As String
        Get
            Return _fileLocation
        End Get

        Set(ByVal Value As String)
            _fileLocation = Value
        End Set
    End Property

    Public Property WorkbookType() As wmWorkbookType
        Get
            Return _workbookType
        End Get

        Set(ByVal Value As wmWorkbookType)
            _workbookType = Value
        End Set
    End Property
End Class
