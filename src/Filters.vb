' Holds a snapshot of the incident filter settings for a batch run. The main constructor reads
' each filter from the WorkloadModeller::Filters profile section; SetFilters writes the snapshot
' back, while SetFiltersOff clears only the apply flags in the profile and leaves this object's
' fields as they were. Most filters come as an apply flag plus a filter value, and the spatial
' filter has only a flag. Flags are compared as exact, case-sensitive "Yes" and "No", so
' AllFiltersAreOff and ToString agree only when every flag holds one of those two values.
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Stores all filter related information. 
''' </summary>
Public Class Filters
    Inherits BatchOperation

    ''' <summary>
    ''' Each Apply field is a flag read as "Yes" or "No"; the matching Filter field holds its value
    ''' as raw profile text that is passed through without parsing.
    ''' </summary>
    Dim _ApplyFilterIncidentActual As String = ""
    Dim _FilterIncidentActual As String = ""
    Dim _ApplyFilterIncidentOriginal As String = ""
    Dim _FilterIncidentOriginal As String = ""
    ''' <summary>
    ''' The profile key for this flag is spelt the same way in the constructor, SetFilters and
    ''' SetFiltersOff; changing it in one place alone would make the flag read from one key and be
    ''' written to another.
    ''' </summary>
    Dim _ApplyFlterStationOwningIncident As String = ""
    Dim _FilterStationOwningIncident As String = ""
    Dim _ApplyFilterVehicle As String = ""
    Dim _FilterVehicle As String = ""
    ''' <summary>
    ''' The date range uses two independent flags, so either bound can be applied on its own.
    ''' </summary>
    Dim _ApplyFilterDateOnAfter As String = ""
    Dim _ApplyFilterDateBefore As String = ""
    Dim _FilterDateOnAfter As String = ""
    Dim _FilterDateBefore As String = ""
    Dim _ApplyFilterSpatial As String = ""
    Dim _ApplyFilterLifeRisk As String = ""
    Dim _FilterLifeRisk As String = ""
    Dim _sis As MapManager = Nothing

    ''' <summary>
    ''' Leaves every field as an empty string and _sis as Nothing; because "" is neither "Yes" nor
    ''' "No", such an object reports "None" from ToString yet False from AllFiltersAreOff.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The defaults passed here turn every filter off with empty values, so a profile without these
    ''' settings gives an object whose AllFiltersAreOff is True.
    ''' </summary>
    Public Sub New(ByVal sis As MapManager)
        Operation = "FILTERS"
        _sis = sis
        _ApplyFilterIncidentActual = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No")
        _FilterIncidentActual = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")
        _ApplyFilterIncidentOriginal = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No")
        _FilterIncidentOriginal = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")
        _ApplyFlterStationOwningIncident = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No")
        _FilterStationOwningIncident = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")
        _ApplyFilterVehicle = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No")
        _FilterVehicle = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")
        _ApplyFilterDateOnAfter = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No")
        _ApplyFilterDateBefore = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No")
        _FilterDateOnAfter = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", "")
        _FilterDateBefore = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", "")
        _ApplyFilterSpatial = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No")
        _ApplyFilterLifeRisk = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No")
        _FilterLifeRisk = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")
    End Sub
    ''' <summary>
    ''' Replaces the manager used by SetFilters and SetFiltersOff.
    ''' </summary>
    Public Overrides Sub setSIS(ByVal sis As MapManager)
        _sis = sis
    End Sub
    ''' <summary>
    ''' Writes all fifteen settings, values as well as flags, so a SetFiltersOff call can be
    ''' reversed by calling this again on the same object.
    ''' </summary>
    Public Sub SetFilters()
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", _ApplyFilterIncidentActual)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterIncidentActual$", _FilterIncidentActual)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", _ApplyFilterIncidentOriginal)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", _FilterIncidentOriginal)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", _ApplyFlterStationOwningIncident)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", _FilterStationOwningIncident)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", _ApplyFilterVehicle)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterVehicle$", _FilterVehicle)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", _ApplyFilterDateOnAfter)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", _ApplyFilterDateBefore)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterDateOnAfter$", _FilterDateOnAfter)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterDateBefore$", _FilterDateBefore)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", _ApplyFilterSpatial)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", _ApplyFilterLifeRisk)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::FilterLifeRisk$", _FilterLifeRisk)
    End Sub

    ''' <summary>
    ''' Only the eight apply flags are set to "No"; the stored filter values stay in the profile,
    ''' and the fields of this object are not touched, so AllFiltersAreOff and ToString still
    ''' describe the snapshot afterwards.
    ''' </summary>
    Public Sub SetFiltersOff()
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No")
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No")
    End Sub

    ''' <summary>
    ''' Uses non-short-circuit And, so every flag is compared each time. The comparison is exact: a
    ''' flag of "no" or "" makes the result False even though ToString would not list that filter as
    ''' active.
    ''' </summary>
    Public ReadOnly Property AllFiltersAreOff() As Boolean
        Get
            Return _ApplyFilterIncidentActual = "No" And
                _ApplyFilterIncidentOriginal = "No" And
                _ApplyFlterStationOwningIncident = "No" And
                _ApplyFilterVehicle = "No" And
                _ApplyFilterDateOnAfter = "No" And
                _ApplyFilterDateBefore = "No" And
                _ApplyFilterSpatial = "No" And
                _ApplyFilterLifeRisk = "No"
        End Get
    End Property

    ''' <summary>
    ''' Lists active filters in a fixed order, Original, Actual, Station, Vehicle, On/After, Before,
    ''' Spatial, Life Risk, whatever order they were set in, adding ", " only once the builder
    ''' already holds text. With only Actual and Spatial at "Yes" the result is "Actual, Spatial";
    ''' with none it is "None". Only the exact text "Yes" counts.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s = New StringBuilder
        If _ApplyFilterIncidentOriginal = "Yes" Then
            s.Append("Original")
        End If
        If _ApplyFilterIncidentActual = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("Actual")
        End If
        If _ApplyFlterStationOwningIncident = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("Station")
        End If
        If _ApplyFilterVehicle = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("Vehicle")
        End If
        If _ApplyFilterDateOnAfter = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("On/After")
        End If
        If _ApplyFilterDateBefore = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("Before")
        End If
        If _ApplyFilterSpatial = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("Spatial")
        End If
        If _ApplyFilterLifeRisk = "Yes" Then
            If s.Length > 0 Then s.Append(", ")
            s.Append("Life Risk")
        End If
        If s.Length = 0 Then s.Append("None")
        Return s.ToString
    End Function

#Region "Properties"

    Public Property ApplyFilterIncidentActual() As String
        Get
            Return _ApplyFilterIncidentActual
        End Get
        Set(ByVal Value As String)
            _ApplyFilterIncidentActual = Value
        End Set
    End Property

	Public Property FilterIncidentActual() As String
		Get
			Return _FilterIncidentActual
		End Get
		Set(ByVal Value As String)
			_FilterIncidentActual = Value
		End Set
	End Property

	Public Property ApplyFilterIncidentOriginal() As String
		Get
			Return _ApplyFilterIncidentOriginal
		End Get
		Set(ByVal Value As String)
			_ApplyFilterIncidentOriginal = Value
		End Set
	End Property

    Public Property FilterIncidentOriginal() As String
        Get
            Return _FilterIncidentOriginal
        End Get
        Set(ByVal Value As String)
            _FilterIncidentOriginal = Value
        End Set
    End Property

	''' <summary>
	''' The property name follows the profile key spelling; it sets the field that SetFilters writes
	''' under that key.
	''' </summary>
	Public Property ApplyFlterStationOwningIncident() As String
		Get
			Return _ApplyFlterStationOwningIncident
		End Get
		Set(ByVal Value As String)
			_ApplyFlterStationOwningIncident = Value
		End Set
	End Property

    Public Property FilterStationOwningIncident() As String
        Get
            Return _FilterStationOwningIncident
        End Get
        Set(ByVal Value As String)
            _FilterStationOwningIncident = Value
        End Set
    End Property

	Public Property ApplyFilterVehicle() As String
		Get
			Return _ApplyFilterVehicle
		End Get
		Set(ByVal Value As String)
			_ApplyFilterVehicle = Value
		End Set
	End Property

    Public Property FilterVehicle() As String
        Get
            Return _FilterVehicle
        End Get
        Set(ByVal Value As String)
            _FilterVehicle = Value
        End Set
    End Property

	''' <summary>
	''' The on/after bound here and the before bound below are separate flags; setting the date
	''' values without the flags leaves ToString and AllFiltersAreOff unchanged.
	''' </summary>
	Public Property ApplyFilterDateOnAfter() As String
		Get
			Return _ApplyFilterDateOnAfter
		End Get
		Set(ByVal Value As String)
			_ApplyFilterDateOnAfter = Value
		End Set
	End Property

	Public Property ApplyFilterDateBefore() As String
		Get
			Return _ApplyFilterDateBefore
		End Get
		Set(ByVal Value As String)
			_ApplyFilterDateBefore = Value
		End Set
	End Property

    Public Property FilterDateOnAfter() As String
        Get
            Return _FilterDateOnAfter
        End Get
        Set(ByVal Value As String)
            _FilterDateOnAfter = Value
        End Set
    End Property

    Public Property FilterDateBefore() As String
        Get
            Return _FilterDateBefore
        End Get
        Set(ByVal Value As String)
            _FilterDateBefore = Value
        End Set
    End Property

	''' <summary>
	''' Spatial is the only filter with no stored value here; only its flag is read and written.
	''' </summary>
	Public Property ApplyFilterSpatial() As String
		Get
			Return _ApplyFilterSpatial
		End Get
		Set(ByVal Value As String)
			_ApplyFilterSpatial = Value
		End Set
	End Property

    Public Property ApplyFilterLifeRisk() As String
        Get
            Return _ApplyFilterLifeRisk
        End Get
        Set(ByVal Value As String)
            _ApplyFilterLifeRisk = Value
        End Set
    End Property

	''' <summary>
	''' Written back by SetFilters but left in the profile by SetFiltersOff, like every other filter
	''' value.
	''' </summary>
	Public Property FilterLifeRisk() As String
		Get
			Return _FilterLifeRisk
		End Get
		Set(ByVal Value As String)
			_FilterLifeRisk = Value
		End Set
	End Property

#End Region

End Class
