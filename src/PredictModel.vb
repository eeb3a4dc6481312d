' Records one prediction run for a batch. The constructor resolves the selected callout, appliance
' and station sets to table names, snapshots the prediction settings from the profile and builds a
' ClassModellingOptions from the same map manager. SetOptions later writes the set names, output
' file and prediction settings back to the profile, then delegates the shared modelling keys to
' ModellingOptions. A parameterless instance has no map manager, so setSIS must run before
' SetOptions; it also passes the map manager down to ModellingOptions.
Imports Talbenor.SIS.GisLink.Library

Public Class PredictModel
    Inherits BatchOperation

    Private _calloutSet As String = ""
    Private _applianceSet As String = ""
    Private _stationSet As String = ""

    Private _saveHourlyViews As String = ""
    Private _viewPrefix As String = ""
    Private _recordAssignments As String = ""
    Private _createOverlayOfUnresourced As String = ""
    Private _first12HoursOnly As String = ""
    Private _outputFile As String = ""
    Private _seedAppliances As String = ""
    Private _seedThreshold As String = ""

    'temporarily hold the sis object for use in other methods
    Private _sis As MapManager = Nothing

    ''' <summary>
    ''' Public field, so XmlSerializer includes the nested options with this entry.
    ''' </summary>
    Public ModellingOptions As ClassModellingOptions

    ''' <summary>
    ''' Used by XmlSerializer; leaves ModellingOptions as Nothing until it is filled.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Marks the entry as PREDICT and takes the output file from the caller rather than the
    ''' profile.
    ''' </summary>
    Public Sub New(sis As MapManager,
                   calloutCbItem As String, applianceSetCbItem As String, stationSetCbItem As String,
                   outputFile As String)

        Operation = "PREDICT"

        'get the real table names of the items selected in the combo boxes
        _applianceSet = GetActualTableName(applianceSetCbItem, "Appliances")
        _calloutSet = GetActualTableName(calloutCbItem, "Callouts")
        _stationSet = GetActualTableName(stationSetCbItem, "Stations")

        ModellingOptions = New ClassModellingOptions(sis)

        ' The view prefix is only fetched when saving views is on (case-insensitive "YES"), and
        ' the seeding threshold only when seeding is on, with "5" passed as fallback; otherwise
        ' both stay empty.
        _saveHourlyViews = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViews$", "No")
        If _saveHourlyViews.ToUpper = "YES" Then
            _viewPrefix = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViewPrefix$", "")
        End If
        _recordAssignments = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictOutputAssignmentsToAuditFile$", "No")
        _createOverlayOfUnresourced = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictCreateUnresourcedOverlay$", "No")
        _first12HoursOnly = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictFirst12Hours$", "No")
        _outputFile = outputFile
        _seedAppliances = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseSeeding$", "No")
        If _seedAppliances.ToUpper = "YES" Then
            _seedThreshold = sisGetProfileStr(sis, "WorkloadModeller::Modelling::SeedingPercentThreshold$", "5")
        End If

        _sis = sis
    End Sub

    ''' <summary>
    ''' Overrides the base no-op so one call on a BatchOperation reference reaches both this object
    ''' and its ModellingOptions; throws NullReferenceException if ModellingOptions is Nothing.
    ''' </summary>
    Public Overrides Sub setSIS(sis As MapManager)
        _sis = sis
        ModellingOptions.setSIS(sis)
    End Sub
    ''' <summary>
    ''' Not declared on BatchOperation, so callers holding the base type must cast first. Each set
    ''' name must be at least seven characters long, because Right with Len - 7 drops the first
    ''' seven characters and raises ArgumentException for a negative length. For example, a
    ''' 12-character name keeps its last five.
    ''' </summary>
    Public Sub SetOptions()

        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ApplianceSet$", Right(ApplianceSet, Len(ApplianceSet) - 7))
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::CalloutSet$", Right(CalloutSet, Len(CalloutSet) - 7))
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::StationSet$", Right(StationSet, Len(StationSet) - 7))
        ' The output file is written under both OutputFileName and OutputFile.
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", _outputFile)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::PredictSaveViews$", _saveHourlyViews)
        If _saveHourlyViews.ToUpper = "YES" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::PredictSaveViewPrefix$", _viewPrefix)
        End If
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::PredictOutputAssignmentsToAuditFile$", _recordAssignments)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::PredictCreateUnresourcedOverlay$", _createOverlayOfUnresourced)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::PredictFirst12Hours$", _first12HoursOnly)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFile$", _outputFile)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseSeeding$", _seedAppliances)
        If _seedAppliances.ToUpper = "YES" Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::SeedingPercentThreshold$", _seedThreshold)
        End If

        ' Shared modelling keys are written after the prediction keys.
        ModellingOptions.SetOptions()

    End Sub

    Public Property CalloutSet As String
        Get
            Return _calloutSet
        End Get
        Set(value As String)
            _calloutSet = value
        End Set
    End Property

    Public Property ApplianceSet As String
        Get
            Return _applianceSet
        End Get
        Set(value As String)
            _applianceSet = value
        End Set
    End Property

    Public Property StationSet As String
        Get
            Return _stationSet
        End Get
        Set(value As String)
            _stationSet = value
        End Set
    End Property

    Public Property SaveHourlyViews As String
        Get
            Return _saveHourlyViews
        End Get
        Set(value As String)
            _saveHourlyViews = value
        End Set
    End Property

    Public Property ViewPrefix As String
        Get
            Return _viewPrefix
        End Get
        Set(value As String)
            _viewPrefix = value
        End Set
    End Property

    Public Property RecordAssignments As String
        Get
            Return _recordAssignments
        End Get
        Set(value As String)
            _recordAssignments = value
        End Set
    End Property

    Public Property CreateOverlayOfUnresourced As String
        Get
            Return _createOverlayOfUnresourced
        End Get
        Set(value As String)
            _createOverlayOfUnresourced = value
        End Set
    End Property

    Public Property First12HoursOnly As String
        Get
            Return _first12HoursOnly
        End Get
        Set(value As String)
            _first12HoursOnly = value
        End Set
    End Property

    Public Property OutputFile As String
        Get
            Return _outputFile
        End Get
        Set(value As String)
            _outputFile = value
        End Set
    End Property

    Public Property SeedAppliances As String
        Get
            Return _seedAppliances
        End Get
        Set(value As String)
            _seedAppliances = value
        End Set
    End Property

    Public Property SeedThreshold As String
        Get
            Return _seedThreshold
        End Get
        Set(value As String)
            _seedThreshold = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a one-line summary from the file name part of the output path and the set names with
    ''' their first seven characters removed, so the same length rule as SetOptions applies.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("File={0}, Apps:{1}, Calls:{2}, Stns:{3}",
                             GetFileNameFromFullPath(_outputFile),
                             Right(ApplianceSet, Len(ApplianceSet) - 7),
                             Right(CalloutSet, Len(CalloutSet) - 7),
                             Right(StationSet, Len(StationSet) - 7))

    End Function

End Class
