' Holds the modelling code's shared state: flags and settings, lists of appliances, bases, line
' segments and extra assignments, table names, and references to helper objects. All members are
' Private module fields, so only this module's code reads them, and their values persist for the
' life of the application domain.
Imports System.Data.SqlClient
Imports System.Math
Imports Talbenor.SIS
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.ColorScheme

Partial Module modellingCommonCode
    Private gvShifts As ClassShifts
    Private _listOfShifts As Globals.listOfNumberedItems
    Private sis As MapModeller

    Private BaseCapacityClasses As Integer = 2
    Private _containerSchemaColumn As Integer = -1

    Private NearestN As Integer = 0

    ''' <summary>
    ''' Created empty rather than left as Nothing, so items can be added or counted straight away.
    ''' </summary>
    Private Appliances As New List(Of Appliance)
    Private Bases As New List(Of BaseLocation)

    Private NumOverlays As Integer = 0
    ''' <summary>
    ''' Initializers run in declaration order, so this bound reads NumOverlays as 0 and the array
    ''' gets one element, index 0; a later change to NumOverlays does not resize it.
    ''' </summary>
    Private OverlayStatii(0 To NumOverlays) As Integer

    Private SgProperty As String = ""
    Private SgOverlayNo As Integer = -1
    Private SgOverlayName As String = ""

    Private OutputTraceToAuditFile As Boolean = False

    Private LineSegments As New List(Of LineSegment)
    Private BreakLineOverlay As Integer = -1

    Private PlotAssignments As Boolean = False
    Private PlotOverlay As Integer = -1

    Private UnresourcedOverlay As Integer = -1

    Private RoutingFailed As Boolean = False

    Private CalloutRequestsIgnored As Integer = 0

    Private gvIncidentAllocationMethod As String = "Not Set"

    Private gvUseTimeLimitFactor As Boolean = False
    Private gvTimeLimitFactor As Double = 0.0R
    Private gvLimitByIncidentClassResponse As Boolean = False
    Private gvLimitByIncidentLifeRisk As Boolean = False

    Private gvUseNearestN As Boolean = False
    ''' <summary>
    ''' These references start as Nothing and must be assigned before any member is used, or a
    ''' NullReferenceException follows.
    ''' </summary>
    Private _namedPeriods As namedPeriods = Nothing
    Private _additParams As ClassAdditVehIncParas = Nothing
    Private _additionalRepNAssignments As New List(Of additionalAssigment)

    Private _coverRequestTable As String = ""
    Private _modelCoverEventsTable As String = ""
    Private _randomAvailabilityTable As String = ""

    Private _prioritisations As ClassPrioritisations = Nothing

    Private _modelWithPrescribedCallouts As Boolean = False

    Private _generalPurposeVehicleClasses As List(Of Integer) = Nothing

    Private _deploymentRule As DeploymentRule = Nothing

    Private _logAssignment As Boolean = False
    Private _includeReactionInClosest As Boolean = False

    Private _modelType As ModelType = ModelType.None
    Private _generator As Random = Nothing

    Private _predictHourAssignmentsList As String = ""

    Private _havePrioritisedAppliances As Boolean = False
End Module
