' Snapshots the shared modelling settings from the map manager's profile and can later write them
' back. The sis constructor reads each key through sisGetProfileStr, and SetOptions writes the
' same keys through sisSetProfileStr under the same branch conditions. As a result, a dependent
' key is only read when its switch allowed it, and only written back under that switch. All values
' are kept as strings, including numbers and Yes/No flags. The map manager is held in _sis, which
' setSIS must fill before SetOptions on an instance built without it.
Imports Talbenor.SIS.GisLink.Library

<Serializable()> Public Class ClassModellingOptions

    ''' <summary>
    ''' These initial values are what a parameterless instance keeps until properties are set; "Not
    ''' Set" matches none of the branches in SetOptions, so no area key is written for it.
    ''' </summary>
    Private _allocationMethod As String = "Not Set"
    Private _breaklineOverlay As String = "-- None --"
    Private _routeCostDatabase As String = ""
    Private _staionGroundOverlay As String = ""
    Private _stationGroundId As String = ""

    Private _createOverlayModelAllocations As String = ""

    Private _limitNearestN As String = ""
    Private _nearestN As String = ""

    Private _limitVehicleTargetTime As String = ""
    Private _vehicleTargetTimeFactor As String = ""

    Private _limitIncidentTypeResponse As String = ""
    Private _limitLifeRiskResponse As String = ""
    Private _availabilityCheck As String = ""
    Private _useOwnSeed As String = ""
    Private _ownSeedValue As String = ""

    'temporarily hold the sis object for use in other methods
    Private _sis As MapManager = Nothing

    ''' <summary>
    ''' Required for XmlSerializer; leaves _sis as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads the allocation method first because it decides which area keys are fetched:
    ''' StationGround reads the overlay and property, PreCalc the route cost database, and an empty
    ''' string the break lines overlay. Any other value fetches none of them and leaves those fields
    ''' at their initial values.
    ''' </summary>
    Public Sub New(sis As MapManager)

        ' The fallback passed here is "Not set", which differs in case from the field initialiser
        ' "Not Set"; either one selects no branch below.
        _allocationMethod = sisGetProfileStr(sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", "Not set")

        If _allocationMethod = "StationGround" Then
            _staionGroundOverlay = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundOverlay$", "")
            _stationGroundId = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundProperty$", "")

        ElseIf _allocationMethod = "PreCalc" Then
            _routeCostDatabase = sisGetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", "")

        ElseIf _allocationMethod = "" Then
            _breaklineOverlay = sisGetProfileStr(sis, "WorkloadModeller::Modelling::BreakLinesOverlay$", "")

        End If
        _createOverlayModelAllocations = sisGetProfileStr(sis, "WorkloadModeller::Modelling::CreateAllocationOverlay$", "No")

        _limitNearestN = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseNearestN$", "No")
        ' ToUpper makes the flag check case-insensitive, so "yes" or "Yes" both fetch the limit,
        ' with "3" passed as fallback; any other value leaves _nearestN empty.
        If _limitNearestN.ToUpper = "YES" Then
            _nearestN = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Nearest$", "3")
        End If

        _limitVehicleTargetTime = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseTimeLimitFactor$", "No")
        ' Same pattern: with the flag on, "2" is passed as the fallback for the factor.
        If _limitVehicleTargetTime.ToUpper = "YES" Then
            _vehicleTargetTimeFactor = sisGetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", "2")
        End If

        ' These five are read unconditionally; the seed value is fetched even when UseOwnSeed is
        ' No.
        _limitIncidentTypeResponse = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "No")
        _limitLifeRiskResponse = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", "No")
        _availabilityCheck = sisGetProfileStr(sis, "WorkloadModeller::Modelling::IncludeRandomAvailability$", "No")
        _useOwnSeed = sisGetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberUseOwnSeed$", "No")
        _ownSeedValue = sisGetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberSeed$", "")

        ' Kept so SetOptions can write back without being passed the map manager.
        _sis = sis
    End Sub

    ''' <summary>
    ''' Gives SetOptions a target; PredictModel and TurnOutModel call this from their own setSIS.
    ''' </summary>
    Public Sub setSIS(sis As MapManager)
        _sis = sis
    End Sub
    ''' <summary>
    ''' Writes the snapshot back in the order it was read and requires _sis to be set. Keys outside
    ''' the active branches are left untouched in the profile. For example, with AllocationMethod
    ''' "PreCalc" only RouteCostDatabase is written of the three area keys, and with LimitNearestN
    ''' "No" the stored Nearest value stays as it was.
    ''' </summary>
    Public Sub SetOptions()

        'areas
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", _allocationMethod)
        If _allocationMethod = "StationGround" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StationGroundOverlay$", _staionGroundOverlay)
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StationGroundProperty$", _stationGroundId)
        ElseIf _allocationMethod = "PreCalc" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::RouteCostDatabase$", _routeCostDatabase)
        ElseIf _allocationMethod = "" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::BreakLinesOverlay$", _breaklineOverlay)
        End If

        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::CreateAllocationOverlay$", _createOverlayModelAllocations)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseNearestN$", _limitNearestN)
        ' Uses the same case-insensitive test as the constructor, so a flag read as "Yes" writes
        ' Nearest back.
        If _limitNearestN.ToUpper = "YES" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Nearest$", _nearestN.ToString)
        End If

        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseTimeLimitFactor$", _limitVehicleTargetTime)
        If _limitVehicleTargetTime.ToUpper = "YES" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::TimeLimitFactor$", String.Format("{0}", _vehicleTargetTimeFactor))
        End If

        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", _limitIncidentTypeResponse)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", _limitLifeRiskResponse)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::IncludeRandomAvailability$", _availabilityCheck)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::RandomNumberUseOwnSeed$", _useOwnSeed)
        ' The seed value is written even when it is empty or UseOwnSeed is No, replacing any
        ' stored seed.
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::RandomNumberSeed$", _ownSeedValue)

    End Sub

    Public Property AllocationMethod As String
        Get
            Return _allocationMethod
        End Get
        Set(value As String)
            _allocationMethod = value
        End Set
    End Property

    Public Property BreakLineOverlay As String
        Get
            Return _breaklineOverlay
        End Get
        Set(value As String)
            _breaklineOverlay = value
        End Set
    End Property

    Public Property RouteCostDatabase As String
        Get
            Return _routeCostDatabase
        End Get
        Set(value As String)
            _routeCostDatabase = value
        End Set
    End Property

    Public Property StationGroundOverlay As String
        Get
            Return _staionGroundOverlay
        End Get
        Set(value As String)
            _staionGroundOverlay = value
        End Set
    End Property

    Public Property StationGroundId As String
        Get
            Return _stationGroundId
        End Get
        Set(value As String)
            _stationGroundId = value
        End Set
    End Property

    Public Property CreateOverlayModelAllocations As String
        Get
            Return _createOverlayModelAllocations
        End Get
        Set(value As String)
            _createOverlayModelAllocations = value
        End Set
    End Property

    Public Property LimitNearestN As String
        Get
            Return _limitNearestN
        End Get
        Set(value As String)
            _limitNearestN = value
        End Set
    End Property

    Public Property NearestN As String
        Get
            Return _nearestN
        End Get
        Set(value As String)
            _nearestN = value
        End Set
    End Property

    Public Property LimitVehicleTargetTime As String
        Get
            Return _limitVehicleTargetTime
        End Get
        Set(value As String)
            _limitVehicleTargetTime = value
        End Set
    End Property

    Public Property VehicleTargetTimeFactor As String
        Get
            Return _vehicleTargetTimeFactor
        End Get
        Set(value As String)
            _vehicleTargetTimeFactor = value
        End Set
    End Property

    Public Property LimitIncidentTypeResponse As String
        Get
            Return _limitIncidentTypeResponse
        End Get
        Set(value As String)
            _limitIncidentTypeResponse = value
        End Set
    End Property

    Public Property LimitLifeRiskResponse As String
        Get
            Return _limitLifeRiskResponse
        End Get
        Set(value As String)
            _limitLifeRiskResponse = value
        End Set
    End Property

    Public Property AvailabilityCheck As String
        Get
            Return _availabilityCheck
        End Get
        Set(value As String)
            _availabilityCheck = value
        End Set
    End Property

    Public Property UseOwnSeed As String
        Get
            Return _useOwnSeed
        End Get
        Set(value As String)
            _useOwnSeed = value
        End Set
    End Property

    Public Property OwnSeedValue As String
        Get
            Return _ownSeedValue
        End Get
        Set(value As String)
            _ownSeedValue = value
        End Set
    End Property

End Class
