' Holds the option set for one attendance analysis in a batch run. The main constructor reads each
' option from the WorkloadModeller profile through the given MapManager and picks the workbook
' type from the calculation and coalesce settings. The properties let the values be changed
' afterwards, and SetOptions writes them all back to the profile and fixes ResultsType and
' ResultsTableSource. Options stay as text and are tested by case-insensitive prefixes, and
' ToString gives a one-line summary of the batch entry.
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Defines the attendance analysis options to be batch processed.
''' </summary>
Public Class Attendance
    Inherits BatchOperation

    ''' <summary>
    ''' Every option is kept as the raw profile text and written back unchanged; nothing here parses
    ''' or validates it, so a bad value reaches the profile exactly as given.
    ''' </summary>
    Dim _modelName As String = ""
    Dim _AttendanceCalculation As String = ""
    Dim _AttendanceCreateOverlay As String = ""
    Dim _AttendanceAnalyseBrigade As String = ""
    Dim _AttendanceAnalyseStation As String = ""
    Dim _AttendanceAnalyseVehicleClass As String = ""
    Dim _AttendanceAnalyseAppliance As String = ""
    Dim _AttendanceCreateOverlayKde As String = ""
    Dim _AttendanceCreateOverlayKdeFail As String = ""
    Dim _AttendanceCoalesce As String = ""
    Dim _AttendanceCoalesceStart As String = ""
    Dim _AttendanceIgnoreLag As String = ""
    Dim _AttendanceIgnoreLagHours As String = ""
    Dim _outputFile As String = ""
    Dim _sis As MapManager = Nothing

    ''' <summary>
    ''' Leaves Operation unset and _sis as Nothing, so setSIS has to be called before SetOptions has
    ''' a manager to write to.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The defaults passed here are a Standard calculation analysed by brigade only, with overlays,
    ''' coalescing and lag skipping off, a lag of "3" hours and an "earliest" coalesce start.
    ''' </summary>
    Public Sub New(ByVal sis As MapManager, ByVal modelName As String, ByVal outputFile As String)
        Operation = "ATTENDANCE"
        _sis = sis
        _modelName = modelName
        _outputFile = outputFile
        _AttendanceCalculation = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCalculation$", "Standard")
        _AttendanceCreateOverlay = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "No")
        _AttendanceAnalyseBrigade = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", "Yes")
        _AttendanceAnalyseStation = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", "No")
        _AttendanceAnalyseVehicleClass = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", "No")
        _AttendanceAnalyseAppliance = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", "No")
        _AttendanceCreateOverlayKde = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKde$", "No")
        _AttendanceCreateOverlayKdeFail = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKdeFail$", "No")
        _AttendanceCoalesce = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesce$", "No")
        _AttendanceCoalesceStart = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "earliest")
        _AttendanceIgnoreLag = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnore$", "No")
        _AttendanceIgnoreLagHours = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnoreHours$", "3")
        ' The workbook type is chosen only here, from IN or LI prefixes: "Incident Category"
        ' upper-cases to "INCIDENT CATEGORY" and, with coalesce "Yes", gives
        ' AnalysisAttendanceByCoalescedTargets. A Standard calculation leaves the inherited
        ' workbook type untouched, and changing AttendanceCalculation or AttendanceCoalesce later
        ' does not redo this choice.
        Dim calculation As String = _AttendanceCalculation.ToUpper
        If calculation.StartsWith("IN") Or calculation.StartsWith("LI") Then
            If _AttendanceCoalesce.ToUpper.StartsWith("Y") Then
                setWorkbookType(wmWorkbookType.AnalysisAttendanceByCoalescedTargets)
            Else
                setWorkbookType(wmWorkbookType.AnalysisAttendanceByTargets)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the manager that SetOptions writes to; the option values read at construction are
    ''' kept.
    ''' </summary>
    Public Overrides Sub setSIS(ByVal sis As MapManager)
        _sis = sis
    End Sub
    ''' <summary>
    ''' Pushes every stored option into the profile, including the shared batch model name and
    ''' output file keys, so the last operation to call SetOptions decides those two values.
    ''' Property changes made after this call reach the profile only when it is called again.
    ''' </summary>
    Public Sub SetOptions()
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ModelName$", _modelName)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", _outputFile)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceCalculation$", _AttendanceCalculation)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", _AttendanceCreateOverlay)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", _AttendanceAnalyseBrigade)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", _AttendanceAnalyseStation)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", _AttendanceAnalyseVehicleClass)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", _AttendanceAnalyseAppliance)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKde$", _AttendanceCreateOverlayKde)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKdeFail$", _AttendanceCreateOverlayKdeFail)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceCoalesce$", _AttendanceCoalesce)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", _AttendanceCoalesceStart)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::LagIgnore$", _AttendanceIgnoreLag)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::LagIgnoreHours$", _AttendanceIgnoreLagHours)
        ' ResultsType is recomputed from the current calculation on each call: ST gives 3, IN
        ' gives 5 and LI gives 4, so "Life Risk" gives 4. Any other prefix, an empty string
        ' included, leaves the previous ResultsType as it was. AttendanceCalculation must not be
        ' Nothing, as ToUpper would throw.
        Dim calculation As String = _AttendanceCalculation.ToUpper
        If calculation.StartsWith("ST") Then
            ResultsType = 3
        ElseIf calculation.StartsWith("IN") Then
            ResultsType = 5
        ElseIf calculation.StartsWith("LI") Then
            ResultsType = 4
        End If
        ' The model name is compared case-insensitively, so "Historic Data" reads from the
        ' incident association table; any other name becomes a per-model table, e.g. "Base" gives
        ' "tblMO_Base", joined as given with any spaces kept.
        If _modelName.ToUpper = "HISTORIC DATA" Then
            ResultsTableSource = "tblIncidentApplianceAssociation"
        Else
            ResultsTableSource = "tblMO_" & _modelName
        End If
    End Sub

    ''' <summary>
    ''' The label comes from the same prefixes as SetOptions, so calculation "Standard" with model
    ''' "Base" starts "Standard. Model=Base. File=" followed by the output path as reduced by
    ''' Utils.GetFileNameFromFullPath; an unrecognised calculation drops the label.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s = New StringBuilder
        Dim calculation As String = _AttendanceCalculation.ToUpper
        If calculation.StartsWith("ST") Then
            s.Append("Standard. ")
        ElseIf calculation.StartsWith("IN") Then
            s.Append("By Incident Category. ")
        ElseIf calculation.StartsWith("LI") Then
            s.Append("By Life Risk. ")
        End If
        s.AppendFormat("Model={0}. File={1}.", _modelName, Utils.GetFileNameFromFullPath(_outputFile))
        Return s.ToString

    End Function

#Region "Properties"

	''' <summary>
	''' Setting this after construction changes ResultsType at the next SetOptions but not the
	''' workbook type chosen in the constructor.
	''' </summary>
	Public Property AttendanceCalculation() As String
		Get
			Return _AttendanceCalculation
		End Get
		Set(ByVal Value As String)
			_AttendanceCalculation = Value
		End Set
	End Property

		Public Property AttendanceCreateOverlay() As String
			Get
				Return _AttendanceCreateOverlay
			End Get
			Set(ByVal Value As String)
				_AttendanceCreateOverlay = Value
			End Set
		End Property

		Public Property AttendanceAnalyseBrigade() As String
			Get
				Return _AttendanceAnalyseBrigade
			End Get
			Set(ByVal Value As String)
				_AttendanceAnalyseBrigade = Value
			End Set
		End Property

		Public Property AttendanceAnalyseStation() As String
			Get
				Return _AttendanceAnalyseStation
			End Get
			Set(ByVal Value As String)
				_AttendanceAnalyseStation = Value
			End Set
		End Property

    Public Property AttendanceAnalyseVehicleClass() As String
        Get
            Return _AttendanceAnalyseVehicleClass
        End Get
        Set(ByVal Value As String)
            _AttendanceAnalyseVehicleClass = Value
        End Set
    End Property

	Public Property AttendanceAnalyseAppliance() As String
		Get
			Return _AttendanceAnalyseAppliance
		End Get
		Set(ByVal Value As String)
			_AttendanceAnalyseAppliance = Value
		End Set
	End Property

	Public Property AttendanceCreateOverlayKde() As String
		Get
			Return _AttendanceCreateOverlayKde
		End Get
		Set(ByVal Value As String)
			_AttendanceCreateOverlayKde = Value
		End Set
	End Property

    Public Property AttendanceCreateOverlayKdeFail() As String
        Get
            Return _AttendanceCreateOverlayKdeFail
        End Get
        Set(ByVal Value As String)
            _AttendanceCreateOverlayKdeFail = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the first letter is tested, case-insensitively, when the constructor picks the workbook
    ''' type, so "yes" and "Y" both count as on; later changes do not alter that choice.
    ''' </summary>
    Public Property AttendanceCoalesce() As String
        Get
            Return _AttendanceCoalesce
        End Get
        Set(ByVal Value As String)
            _AttendanceCoalesce = Value
        End Set
    End Property

    Public Property AttendanceCoalesceStart() As String
        Get
            Return _AttendanceCoalesceStart
        End Get
        Set(ByVal Value As String)
            _AttendanceCoalesceStart = Value
        End Set
    End Property

    Public Property AttendanceIgnoreLag() As String
        Get
            Return _AttendanceIgnoreLag
        End Get
        Set(ByVal Value As String)
            _AttendanceIgnoreLag = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text with default "3" and written back unchanged by SetOptions, with no numeric
    ''' check.
    ''' </summary>
    Public Property AttendanceIgnoreLagHours() As String
        Get
            Return _AttendanceIgnoreLagHours
        End Get
        Set(ByVal Value As String)
            _AttendanceIgnoreLagHours = Value
        End Set
    End Property

	Public Property OutputFile() As String
		Get
			Return _outputFile
		End Get
		Set(ByVal Value As String)
			_outputFile = Value
		End Set
	End Property

	''' <summary>
	''' Decides ResultsTableSource in SetOptions and is also written to the shared batch model name
	''' key.
	''' </summary>
	Public Property ModelName() As String
		Get
			Return _modelName
		End Get
		Set(ByVal Value As String)
			_modelName = Value
		End Set
	End Property

#End Region

End Class
