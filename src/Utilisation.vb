' Holds the unit utilisation analysis options for a batch run, read from the
' WorkloadModeller::Analysis::UnitUtilisation profile section when built with a MapManager,
' editable through properties, and written back by SetOptions. Numbers such as granularity and
' safety margin stay as text and are never parsed here. Unlike Attendance, SetOptions here sets no
' ResultsType, ResultsTableSource or workbook type.
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Defines the unit utilisation analysis options to be batch processed.
''' </summary>
Public Class Utilisation
    Inherits BatchOperation

    Dim _modelName As String = ""
    Dim _outputFile As String = ""
    Dim _sis As MapManager = Nothing
    Dim _Calculation As String = ""
    Dim _Granularity As String = ""
    Dim _GraphCalculation As String = ""
    Dim _SafetyMargin As String = ""
    Dim _CreateOverlay As String = ""
    Dim _VehicleInfo As String = ""
    Dim _DayOfInterest As String = ""
    Dim _IncludeNotMobilised As String = ""

    ''' <summary>
    ''' Leaves Operation unset and every option empty, with _sis as Nothing until setSIS is called.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The defaults passed here are a WEEKDAY calculation, granularity "60", Duration graphs, a
    ''' safety margin of "0", overlay, vehicle info and not-mobilised inclusion off, and no day of
    ''' interest.
    ''' </summary>
    Public Sub New(ByVal sis As MapManager, ByVal modelName As String, ByVal outputFile As String)
        Operation = "UTILISATION"
        _sis = sis
        _modelName = modelName
        _outputFile = outputFile
        _Calculation = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::Calculation$", "WEEKDAY")
        _Granularity = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::Granularity$", "60")
        _GraphCalculation = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::GraphCalculation$", "Duration")
        _SafetyMargin = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::SafetyMargin$", "0")
        _CreateOverlay = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::CreateOverlay$", "No")
        _VehicleInfo = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::VehicleInfo$", "No")
        _DayOfInterest = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::DayOfInterest$", "")
        _IncludeNotMobilised = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::UnitUtilisation::IncludeNotMobilised$", "No")
    End Sub
    ''' <summary>
    ''' Replaces the manager that SetOptions writes to.
    ''' </summary>
    Public Overrides Sub setSIS(ByVal sis As MapManager)
        _sis = sis
    End Sub
    ''' <summary>
    ''' Writes the ten settings unchanged; property changes made after this call reach the profile
    ''' only when it is called again. The model name and output file go to the same batch keys
    ''' Attendance writes, so whichever operation calls SetOptions last sets them.
    ''' </summary>
    Public Sub SetOptions()
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ModelName$", _modelName)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", _outputFile)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::Calculation$", _Calculation)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::Granularity$", _Granularity)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::GraphCalculation$", _GraphCalculation)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::SafetyMargin$", _SafetyMargin)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::CreateOverlay$", _CreateOverlay)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::VehicleInfo$", _VehicleInfo)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::DayOfInterest$", _DayOfInterest)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::UnitUtilisation::IncludeNotMobilised$", _IncludeNotMobilised)
    End Sub

    ''' <summary>
    ''' The label uses case-insensitive prefixes: "Weekday" gives "Weekday graphs. ", "STATION"
    ''' gives "Station charts. ", "Day" gives "Day chart. ", and anything else drops the label
    ''' before the model and file part. Calculation must not be Nothing, as ToUpper would throw.
    ''' Here ST means station charts, not the Standard calculation it means in Attendance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s = New StringBuilder()
        Dim calculation As String = _Calculation.ToUpper
        If calculation.StartsWith("WE") Then
            s.Append("Weekday graphs. ")
        ElseIf calculation.StartsWith("ST") Then
            s.Append("Station charts. ")
        ElseIf calculation.StartsWith("DA") Then
            s.Append("Day chart. ")
        End If
        s.AppendFormat("Model={0}. File={1}.", _modelName, Utils.GetFileNameFromFullPath(_outputFile))
        Return s.ToString
    End Function

    Public Property OutputFile() As String
        Get
            Return _outputFile
        End Get
        Set(ByVal Value As String)
            _outputFile = Value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return _modelName
        End Get
        Set(ByVal Value As String)
            _modelName = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing it affects only the ToString label and the text written by SetOptions; nothing here
    ''' checks it against the three recognised prefixes.
    ''' </summary>
    Public Property Calculation() As String
        Get
            Return _Calculation
        End Get
        Set(ByVal Value As String)
            _Calculation = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text with default "60" and written back without a numeric check.
    ''' </summary>
    Public Property Granularity() As String
        Get
            Return _Granularity
        End Get
        Set(ByVal Value As String)
            _Granularity = Value
        End Set
    End Property

    Public Property GraphCalculation() As String
        Get
            Return _GraphCalculation
        End Get
        Set(ByVal Value As String)
            _GraphCalculation = Value
        End Set
    End Property

    Public Property SafetyMargin() As String
        Get
            Return _SafetyMargin
        End Get
        Set(ByVal Value As String)
            _SafetyMargin = Value
        End Set
    End Property

    Public Property CreateOverlay() As String
        Get
            Return _CreateOverlay
        End Get
        Set(ByVal Value As String)
            _CreateOverlay = Value
        End Set
    End Property

    Public Property VehicleInfo() As String
        Get
            Return _VehicleInfo
        End Get
        Set(ByVal Value As String)
            _VehicleInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Empty by default and written back as given; nothing here links it to Calculation.
    ''' </summary>
    Public Property DayOfInterest() As String
        Get
            Return _DayOfInterest
        End Get
        Set(ByVal Value As String)
            _DayOfInterest = Value
        End Set
    End Property

    Public Property IncludeNotMobilised() As String
        Get
            Return _IncludeNotMobilised
        End Get
        Set(ByVal Value As String)
            _IncludeNotMobilised = Value
        End Set
    End Property

End Class
