' Records one turnout run for a batch. The constructor resolves the callout, appliance and station
' selections to table names, snapshots the turnout, deployment-rule and advanced logging settings,
' and builds a ClassModellingOptions from the same map manager. SetOptions writes these back under
' the profile keys they were read from, adds the set names and model name under Batch keys, and
' then lets ModellingOptions write the shared keys. setSIS must be called on a parameterless
' instance before SetOptions.
Imports Talbenor.SIS.GisLink.Library

Public Class TurnOutModel
    Inherits BatchOperation

    Private _calloutSet As String = ""
    Private _applianceSet As String = ""
    Private _stationSet As String = ""

    Private _modelName As String = ""
    Private _favourStation As String = ""
    Private _includeReactionsInClosestCalc As String = ""
    Private _savedDeploymentRuleSet As String = ""
    Private _enforceDeploymentRules As String = ""
    Private _advancedLogForIncidents As String = ""
    Private _advancedLogForIncidentNumbers As String = ""
    Private _advancedStopAfter As String = ""
    Private _advancedStopAfterIncidentNumber As String = ""

    'temporarily hold the sis object for use in other methods
    Private _sis As MapManager = Nothing

    ''' <summary>
    ''' Public so XmlSerializer serializes the nested modelling options with this entry.
    ''' </summary>
    Public ModellingOptions As ClassModellingOptions

    ''' <summary>
    ''' XmlSerializer needs this; ModellingOptions and _sis stay Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Tags the entry TURNOUT; the model name comes from the caller and is not read from the
    ''' profile.
    ''' </summary>
    Public Sub New(sis As MapManager,
                   calloutCbItem As String, applianceSetCbItem As String, stationSetCbItem As String,
                   modelName As String)

        Operation = "TURNOUT"

        'get the real table names of the items selected in the combo boxes
        _applianceSet = GetActualTableName(applianceSetCbItem, "Appliances")
        _calloutSet = GetActualTableName(calloutCbItem, "Callouts")
        _stationSet = GetActualTableName(stationSetCbItem, "Stations")

        ModellingOptions = New ClassModellingOptions(sis)

        _modelName = modelName
        ' Every turnout key is read unconditionally, unlike the flag-guarded keys in
        ' ClassModellingOptions; flags are passed "No" as fallback, and the rule set and incident
        ' numbers an empty string.
        _favourStation = sisGetProfileStr(sis, "WorkloadModeller::Modelling::TurnoutFavourStation$", "No")
        _includeReactionsInClosestCalc = sisGetProfileStr(sis, "WorkloadModeller::Modelling::TurnoutIncludeReaction$", "No")
        _savedDeploymentRuleSet = sisGetProfileStr(sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", "")
        _enforceDeploymentRules = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseDeploymentRuleSet$", "No")

        ' The incident numbers are read even when LogBefore or StopAfter is No, and are written
        ' back the same way.
        _advancedLogForIncidents = sisGetProfileStr(sis, "WorkloadModeller::Modelling::LogBefore$", "No")
        _advancedLogForIncidentNumbers = sisGetProfileStr(sis, "WorkloadModeller::Modelling::LogIncidentNo$", "")
        _advancedStopAfter = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StopAfter$", "No")
        _advancedStopAfterIncidentNumber = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StopAfterIncidentNo$", "")

        _sis = sis
    End Sub

    ''' <summary>
    ''' Lets a caller holding a BatchOperation set the map manager on both this entry and its
    ''' ModellingOptions in one call; raises NullReferenceException if ModellingOptions is Nothing.
    ''' </summary>
    Public Overrides Sub setSIS(sis As MapManager)
        _sis = sis
        ModellingOptions.setSIS(sis)
    End Sub
    ''' <summary>
    ''' Needs _sis set and set names of at least seven characters. Right with Len - 7 drops the
    ''' first seven, so a shorter name gives a negative length and an ArgumentException. Not
    ''' declared on BatchOperation, so a cast to TurnOutModel is needed to call it.
    ''' </summary>
    Public Sub SetOptions()

        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ApplianceSet$", Right(ApplianceSet, Len(ApplianceSet) - 7))
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::CalloutSet$", Right(CalloutSet, Len(CalloutSet) - 7))
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::StationSet$", Right(StationSet, Len(StationSet) - 7))
        ' Only the model name is written under a Batch key besides the three set names; the rest
        ' go back to the keys the constructor read.
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ModelName$", _modelName)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutFavourStation$", _favourStation)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutIncludeReaction$", _includeReactionsInClosestCalc)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", _savedDeploymentRuleSet)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseDeploymentRuleSet$", _enforceDeploymentRules)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LogBefore$", _advancedLogForIncidents)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LogIncidentNo$", _advancedLogForIncidentNumbers)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfter$", _advancedStopAfter)
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfterIncidentNo$", _advancedStopAfterIncidentNumber)

        ' Shared modelling keys are written last.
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

    Public Property ModelName As String
        Get
            Return _modelName
        End Get
        Set(value As String)
            _modelName = value
        End Set
    End Property

    Public Property FavourStation As String
        Get
            Return _favourStation
        End Get
        Set(value As String)
            _favourStation = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer uses this property name, not the field name, as the element for the reactions
    ''' flag.
    ''' </summary>
    Public Property IncudeReactionInClosest As String
        Get
            Return _includeReactionsInClosestCalc
        End Get
        Set(value As String)
            _includeReactionsInClosestCalc = value
        End Set
    End Property

    Public Property SavedDeploymentRules As String
        Get
            Return _savedDeploymentRuleSet
        End Get
        Set(value As String)
            _savedDeploymentRuleSet = value
        End Set
    End Property

    Public Property EnforceDeploymentRules As String
        Get
            Return _enforceDeploymentRules
        End Get
        Set(value As String)
            _enforceDeploymentRules = value
        End Set
    End Property

    Public Property AdvancedLogForIncidents As String
        Get
            Return _advancedLogForIncidents
        End Get
        Set(value As String)
            _advancedLogForIncidents = value
        End Set
    End Property

    Public Property AdvancedLogForIncidentNumbers As String
        Get
            Return _advancedLogForIncidentNumbers
        End Get
        Set(value As String)
            _advancedLogForIncidentNumbers = value
        End Set
    End Property

    Public Property AdvancedStopAfter As String
        Get
            Return _advancedStopAfter
        End Get
        Set(value As String)
            _advancedStopAfter = value
        End Set
    End Property

    Public Property AdvancedStopAfterIncidentNumber As String
        Get
            Return _advancedStopAfterIncidentNumber
        End Get
        Set(value As String)
            _advancedStopAfterIncidentNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Summarises the entry by model name and the three set names with their first seven characters
    ''' removed; the same seven-character minimum applies.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Model={0}, Apps:{1}, Calls:{2}, Stns:{3}",
                             _modelName,
                             Right(ApplianceSet, Len(ApplianceSet) - 7),
                             Right(CalloutSet, Len(CalloutSet) - 7),
                             Right(StationSet, Len(StationSet) - 7))
    End Function

End Class
