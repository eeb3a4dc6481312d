Option Explicit On

Imports Talbenor.SIS.GisLink.Library

Partial Module modellingCommonCode

#Region " Global Variables "

    ' shifts, prioritisations, closest stations, appliances, responses taken from the DB

#End Region

#Region " Assign Vehicle "

    'Purpose   : Determines which vehicle to mobilise to the location of the incident.
    'Inputs    : Bases and vehicles in pool.
    '            Incident number, location, type, time and life risk.
    '            Vehicle class requested (-1 uses the deployment rule, -2 any general purpose class).
    '            Response targets for the incident class and the life risk.
    '            True to search the nearest stations first.
    'Returns   : True if vehicle assigned
    'Notes     : * Appliances with a prioritisation applicable to the incident are checked first.
    '            * Travel time is the straight line time at the class speed or is taken
    '              from the pre calculated matrix.
    '            * Time limits by incident class, life risk and time limit factor are applied if selected.
    '            * If no vehicle can be sent the callout is counted as ignored and written to the audit.
    Private Function AssignVehicle(ByVal BaseList As List(Of BaseLocation), _
                                   ByVal ApplianceList As List(Of Appliance), _
                                   ByVal IncidentNo As Long, _
                                   ByVal IncidentX As Double, ByVal IncidentY As Double, _
                                   ByVal IncidentType As String, ByVal IncidentTime As Double, _
                                   ByVal TimeAtCall As Double, _
                                   ByVal VehicleClassPk As Integer, _
                                   ByVal RSTable As String, ByVal OutputTable As String, _
                                   ByVal IncCatRespTgt As ResponseTarget, _
                                   ByVal LifeRiskRespTgt As ResponseTarget, _
                                   ByVal IncidentLifeRisk As String, _
                                   ByVal FavourStation As Boolean) _
        As Boolean

        ' VehicleClass starts as the requested class but is overwritten by each class tried in the
        ' class-by-class search. The pool check before the final fallback therefore sees the last
        ' class tried on that path and the requested class on the favour-station path.
        Dim VehicleClass As Integer = VehicleClassPk

        'This stores the vehicles the code will look for and send
        ' specifically the vehicle types (classes)
        Dim prefVehicleTypes As New List(Of Integer)
        ' If Vehicle class is > 0, the vehicle Class is added to the VehClasses else the suitable classes are added
        If _modelWithPrescribedCallouts = True Then
            ' In prescribed mode a positive value is a single fixed class. Only -1 and -2 expand
            ' to several classes; 0 or values below -2 leave the list empty, and the search below
            ' then finds nothing to send.
            If VehicleClassPk > 0 Then
                prefVehicleTypes.Add(VehicleClassPk)
            End If
            If VehicleClassPk = -1 Then 'The we've to determine the deployment for the callout, using the deployment rule!!!
                Dim cArray As New List(Of Integer)
                GetListOfSuitableVehicleTypes(IncidentType, RSTable, cArray)
                'getting the list of suitable vehicles for this incident.. The we need to get the deployment list from the rule.
                For Each c As Integer In cArray
                    If prefVehicleTypes.Contains(c) = False Then
                        ' General purpose classes bypass the deployment rule and are always added
                        ' when suitable for the incident type.
                        If _generalPurposeVehicleClasses.Contains(c) = True Then
                            prefVehicleTypes.Add(c)
                        Else
                            ' With no deployment rule loaded, every class suitable for the
                            ' incident type is accepted.
                            If IsNothing(_deploymentRule) = True Then
                                prefVehicleTypes.Add(c)
                            Else
                                Dim deploymentList As New List(Of Integer)
                                ' The first field is the rule's incident field and the second is
                                ' PropertyType, in the order the rule call below expects. The
                                ' record is read once for each non-general-purpose class tried.
                                Dim incidentData As List(Of String) = _
                                  Globals.readSingleRecordFromDatabase("tblIncidents", _deploymentRule.incidentField & _
                                    ",PropertyType", "IncidentNo=" & IncidentNo, True)
                                ' If the rule reports no response for this incident, the class is
                                ' left out rather than added by default.
                                If _deploymentRule.incidentResponse(incidentData(0), incidentData(1), Date.FromOADate(IncidentTime), _
                                          deploymentList, "", IncidentNo) = True Then
                                    If deploymentList.Contains(c) = True Then prefVehicleTypes.Add(c)
                                End If
                            End If

                        End If
                    End If
                Next
                'Adding each class in the deploymentlist to the prefVehTypes if it matches with one of the suitable vehclasses.
            ElseIf VehicleClassPk = -2 Then
                'Adding all types of the GP vehicles to each prefVehicles to look for the nearest base and returns to deploy
                For Each c As Integer In _generalPurposeVehicleClasses
                    ' The Contains check keeps each class once, so a class never gets more than
                    ' one search pass.
                    If prefVehicleTypes.Contains(c) = False Then
                        prefVehicleTypes.Add(c)
                    End If
                Next
            End If
        Else  'Not a Specific Vehicle Class Selected
            ' A single class is searched only when CheckVehiclePoolForType returns 1. Any other
            ' result widens the search to every class suitable for the incident type.
            If CheckVehiclePoolForType(ApplianceList, VehicleClassPk) = 1 Then
                prefVehicleTypes.Add(VehicleClassPk) ' Get Remaining Vehicle PK
            Else
                GetListOfSuitableVehicleTypes(IncidentType, RSTable, prefVehicleTypes)
                ' This early exit is not counted in CalloutRequestsIgnored and writes no audit
                ' line. Only the failure at the end of the function does both.
                If prefVehicleTypes.Count = 0 Then
                    writeExclamation("No class of vehicle able to respond to incident type: " & _
                                      IncidentType, MessageBoxIcon.Error)
                    'go to the end of the function
                    Return False
                End If
            End If
        End If

        ' The prioritised pass runs before every other method. When it finds a vehicle, the
        ' favour-station and class-by-class searches never run.
        If _havePrioritisedAppliances = True Then
            ' Any exception here abandons the prioritised pass silently, and the normal allocation
            ' below runs instead.
            Try
                'List of IDs of vehicles of a class that can respond to the incident type
                ' and have a prioritisation that applies to the incident.
                Dim avBasePrioritisedVehicles As New List(Of Long)
                'FINDS THE CLOSEST APPLIANCE WHICH THE PRIORITISATION RULE APPLIES
                For Each vehicle As Appliance In ApplianceList
                    ' A vehicle qualifies only if it has a prioritisation, its class is one of the
                    ' preferred classes, and that prioritisation applies to this incident type and
                    ' life risk.
                    If vehicle.AppPrioritisationPk > 0 AndAlso _
                      prefVehicleTypes.Contains(vehicle.AppClass) = True AndAlso _
                      _prioritisations.PrioritisationApplicable(vehicle.AppPrioritisationPk, _
                        IncidentType, IncidentLifeRisk, IncidentNo) = True Then
                        avBasePrioritisedVehicles.Add(vehicle.AppId)
                    End If
                Next
                ' 0 means no prioritised vehicle chosen yet, so an appliance whose AppId is 0 can
                ' never be picked by this pass.
                Dim bestVehicleApperatusID As Long = 0
                ' 1000000 is larger than any expected journey time, so the first vehicle inside
                ' its limit always replaces it.
                Dim total_JourneyTime As Double = 1000000
                Dim cost_delay_incident As Double = 0
                Dim BestDelayForThisVehicle As Double = 0
                Dim BestRouteQueryCompat As Double = 0

                'prioritised vehicles may be excluded on the basis of time limits
                For Each vehicleID As Long In avBasePrioritisedVehicles
                    'we look for the prioritised vehicle 
                    Dim vehicle As Appliance = ApplianceList(vehicleInPoolIndex(ApplianceList, vehicleID))
                    If _prioritisations.PrioritisationApplicable(vehicle.AppPrioritisationPk, _
                      IncidentType, IncidentLifeRisk, IncidentNo) = True Then
                        Dim currentDelay As Double = 0
                        ' Is The Vehicle Available ? If So Accumulate Stats
                        If CheckVehiclePoolForVehicleAvailable(ApplianceList, vehicle.AppId, IncidentTime, currentDelay) = True Then
                            ' Get base
                            Dim routetimeXYToBase As Double = -1
                            Dim routecost As Double = 0
                            ' StationGround is timed exactly like StraightLine here, using the
                            ' vehicle's own average speed.
                            Select Case gvIncidentAllocationMethod
                                Case "StraightLine", "StationGround"   ' Straight Line Method
                                    routetimeXYToBase = GetTimeBetween2PointsAtMph(IncidentX, IncidentY, vehicle.AppBaseX, vehicle.AppBaseY, vehicle.AppAverageMPH)   'This is miles travelled at Miles an hour
                                Case "PreCalc"   ' Pre Calculated Matrix
                                    routetimeXYToBase = GetRouteCostFromSqlite(gvSqliteCommand, vehicle.AppBase, IncidentNo, GetFormulaIdFromPool(vehicle.AppClass), routecost)
                                Case Else
                                    writeExclamation("Unrecognised Allocation method in 'AssignVehicle'", MessageBoxIcon.Error)
                            End Select
                            ' The reaction time is taken from the vehicle's base in BaseList, so
                            ' the base id must be present there.
                            Dim base As BaseLocation = baseFromList(BaseList, vehicle.AppBase)
                            Dim total_time As Double = routetimeXYToBase + _
                              base.BaseReactionTime + currentDelay
                            ' By default only travel time counts against the prioritisation limit.
                            ' With _includeReactionInClosest set, base reaction time and the wait
                            ' until the vehicle is free are added. For example, travel 6 +
                            ' reaction 2 + delay 1 gives 9, checked against the limit instead of
                            ' 6.
                            Dim searchTime As Double = routetimeXYToBase
                            If _includeReactionInClosest Then searchTime = total_time
                            ' Each vehicle is held to the limit of its own prioritisation. The
                            ' strict less-than keeps the earlier vehicle on a tie. Vehicles chosen
                            ' here skip PassesTimeTests and passesAdditionalParameters.
                            If searchTime <= _prioritisations.PrioritisationLimit(vehicle.AppPrioritisationPk) AndAlso _
                            searchTime < total_JourneyTime Then
                                'here we have found a prioritised vehicle
                                total_JourneyTime = searchTime
                                ' Only the travel time is recorded as the journey cost. The delay
                                ' is passed to the assignment separately, so reaction and delay
                                ' are never counted twice.
                                cost_delay_incident = routetimeXYToBase
                                bestVehicleApperatusID = vehicleID
                                BestDelayForThisVehicle = currentDelay
                                BestRouteQueryCompat = routecost
                            End If
                        End If
                    End If
                Next
                'once this loop finishes, then either we have a prioritised base,
                ' or the normal assignment procedure follows
                If bestVehicleApperatusID <> 0 Then
                    'we've found a base with a prioritised vehicle: use that...
                    Dim vehicle As Appliance = ApplianceList(vehicleInPoolIndex(ApplianceList, bestVehicleApperatusID))
                    'Lets officially record that we requested this vehicle
                    MakeTheAssignment(ApplianceList, BaseList, vehicle.AppId, vehicle.AppBase, _
                      cost_delay_incident, IncidentNo, IncidentTime, TimeAtCall, OutputTable, _
                      0, IncidentLifeRisk, IncidentType, BestDelayForThisVehicle, _
                      IncidentX, IncidentY, vehicle.AppClass, BestRouteQueryCompat)
                    Return True
                End If
            Catch ex As Exception
            End Try
        End If

        '------------------------------------------------------------------------------------------------
        ' The allocation methods:
        '
        'StraightLine and StationGround use the straight line time at the vehicle class speed
        'PreCalc uses the Pre Calculated route costs to return the nearest base
        '
        'If the nearest stations are favoured:
        '   1. Search for vehicles at the nearest N stations,
        '   2. then for the nearest station of each class for an unallocated vehicle of that class,
        '   3. then send the closest GP vehicle found.
        'Otherwise the nearest candidate of each class is checked in turn.
        '-------------------------------------------------------------------------------------------------
        Dim closestOverallVehicleNo As Long = 0
        ' These hold the travel time of the best vehicle, while closestOverallBestTotalTime holds
        ' the value it was compared on. The two differ when reaction time is included in the
        ' comparison.
        Dim FoundBestTotalTime As Double = 1000000
        Dim FoundBestDelay As Double = 0
        Dim FoundBestBase As String = ""
        Dim FoundBestVehClass As Integer = 0
        Dim FoundBestReactionTime As Double = 0
        Dim FoundBestRouteQueryCompat As Double = 0

        'Makes sure that if the final stage can not find a vehicle using responses it always returns the closest GP vehicle (even if it is not within the target time)...
        Dim FoundClosestNonRespIndex As Integer = -1
        Dim FoundClosestNonRespVehicle As Long = 0
        Dim FoundClosestNonRespBestTotalTime As Double = 1000000
        Dim FoundClosestNonRespBase As String = ""
        Dim FoundClosestNonRespDelay As Double = 0
        Dim foundClosestNonRespVehClass As Integer = 0
        Dim FoundClosestNonRespRouteQueryCompat As Double = 0

        'Comparison times for the closest overall and the closest GP vehicle
        Dim closestOverallBestTotalTime As Double = 1000000
        ' The general purpose best is tracked apart from the overall best, so the same vehicle can
        ' fill both.
        Dim FoundClosestNonRespCompareTime As Double = 1000000
        Dim generalComparisonTime As Double = 0

        'METHOD # 1 : Search for vehicles AT their Nearest Base
        ' Based On The Unit Preferences, the incident type, Current available units
        ' etc. allocate the nearest appliance
        If FavourStation = True Then
            Dim candidateList As New List(Of CandidateStation)
            ' Class 0 asks for the nearest NearestN stations without restricting to one class;
            ' classes are checked per station below.
            GetNearestNStations(BaseList, ApplianceList, IncidentNo, _
              IncidentX, IncidentY, NearestN, 0, IncidentTime, candidateList)
            Dim shiftsTimeLimitReduction As Double = 0
            If gvUseTimeLimitFactor = True Then
                ' The in-loop filter uses the profile value, read as text and defaulting to 2. The
                ' final test after the loop uses gvTimeLimitFactor instead. CDbl fails on a
                ' non-numeric profile entry.
                shiftsTimeLimitReduction = CDbl(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", "2"))
            End If

            For Each candidate As CandidateStation In candidateList
                ' A station whose route cost is not below the best comparison time found so far
                ' cannot improve on it and is skipped.
                If candidate.RouteCost < closestOverallBestTotalTime Then
                    'well worth looking for a vehicle at this base
                    Dim atBaseX As Double = 0
                    Dim atBaseY As Double = 0
                    Dim atBaseReactionTime As Double = 0
                    '- Add In The Base Reaction Time
                    If GetBaseDetailsFromPool(candidate.BaseId, atBaseX, atBaseY, atBaseReactionTime) = True Then
                        For Each vehClass As Integer In prefVehicleTypes
                            Dim appNo As Long = -1
                            Dim atBaseCurrentDelay As Double = -1
                            If CheckVehiclePoolForTypeAtBase(ApplianceList, vehClass, candidate.BaseId, _
                              IncidentTime, appNo, atBaseCurrentDelay) = True Then
                                'retrieve MPH for that vehicle class
                                ' and hence the time it takes to travel from this incident to the base
                                ' this sets up time limits when optimisation by time is used.
                                Dim doUpdate As Boolean = True
                                ' Speed and target time are looked up in the module-level
                                ' Appliances list, while availability is checked in ApplianceList.
                                Dim vehicleMPH As Double = GetVehicleClassMph(Appliances, vehClass)
                                Dim vehicleTargetTime1 As Double = _
                                  GetVehicleClassTarget1TimeFromPool(Appliances, Math.Abs(vehClass))
                                Dim routeTimeXyToBase As Double = -1

                                Dim RouteCost As Double = 0

                                ' So set the attendance time to the time to get to the incident
                                Select Case gvIncidentAllocationMethod
                                    Case "StraightLine", "StationGround"   ' Straight Line Method 
                                        routeTimeXyToBase = GetTimeBetween2PointsAtMph(IncidentX, _
                                                        IncidentY, atBaseX, atBaseY, vehicleMPH)   'This is miles travelled at Miles an hour
                                    Case "PreCalc"   ' Pre Calculated Matrix
                                        routeTimeXyToBase = GetRouteCostFromSqlite(gvSqliteCommand, candidate.BaseId, _
                                                        IncidentNo, GetFormulaIdFromPool(vehClass), RouteCost)
                                    Case Else
                                        writeExclamation("Unrecognised Allocation method in 'AssignVehicle'", MessageBoxIcon.Error)
                                End Select
                                ' Example: route 7 + reaction 1.5 + current delay 0.5 gives 9,
                                ' which is then checked against each enabled target.
                                Dim currentTotalTime As Double = routeTimeXyToBase + _
                                      atBaseReactionTime + atBaseCurrentDelay

                                ' If optimised on time, does the vehicle satisfy the time requirement
                                ' if so update as normal otherwise set the update flag to false
                                If gvLimitByIncidentClassResponse = True AndAlso _
                                currentTotalTime > IncCatRespTgt.Target Then
                                    doUpdate = False
                                End If
                                If gvLimitByIncidentLifeRisk = True AndAlso _
                                  currentTotalTime > LifeRiskRespTgt.Target Then
                                    doUpdate = False
                                End If

                                ' A class with no positive first target is never excluded by the
                                ' factor. With target 8 and factor 2, totals above 16 are
                                ' rejected.
                                If gvUseTimeLimitFactor = True And vehicleTargetTime1 > 0 Then
                                    If currentTotalTime > vehicleTargetTime1 * shiftsTimeLimitReduction Then
                                        doUpdate = False
                                    End If
                                End If

                                If doUpdate = True Then
                                    Dim atBaseVehicleID As Integer = vehicleInPoolIndex(ApplianceList, appNo)
                                    'Sys user option for whether reaction time is included
                                    'when deciding which appliance to send.
                                    If _includeReactionInClosest = True Then
                                        ' The user option decides whether reaction and delay count
                                        ' when ranking vehicles. The time tests above always use
                                        ' the full total.
                                        generalComparisonTime = currentTotalTime
                                    Else
                                        generalComparisonTime = routeTimeXyToBase
                                    End If
                                    If generalComparisonTime < closestOverallBestTotalTime Then
                                        'Updating the closest Overall...
                                        FoundBestTotalTime = routeTimeXyToBase
                                        closestOverallVehicleNo = appNo
                                        FoundBestDelay = atBaseCurrentDelay
                                        FoundBestBase = candidate.BaseId
                                        FoundBestVehClass = vehClass
                                        FoundBestReactionTime = atBaseReactionTime
                                        closestOverallBestTotalTime = generalComparisonTime
                                        FoundBestRouteQueryCompat = RouteCost
                                    End If
                                    ' Only general purpose vehicles are kept here as the last
                                    ' resort. It is updated even when the vehicle is also the
                                    ' overall best.
                                    If generalComparisonTime < FoundClosestNonRespCompareTime Then
                                        If ApplianceList(atBaseVehicleID).AppGeneralPurpose = True Then
                                            'Updating the closest GP vehicle...
                                            FoundClosestNonRespVehicle = appNo
                                            FoundClosestNonRespBestTotalTime = routeTimeXyToBase
                                            FoundClosestNonRespDelay = atBaseCurrentDelay
                                            FoundClosestNonRespBase = candidate.BaseId
                                            foundClosestNonRespVehClass = vehClass
                                            FoundClosestNonRespCompareTime = generalComparisonTime
                                            FoundClosestNonRespRouteQueryCompat = RouteCost
                                        End If
                                    End If
                                End If
                            End If 'if vehicle available
                        Next
                    End If
                End If
            Next

            'We now have the nearest station and vehicle, so check it passes all tests if appropriate and then do the deployment
            If closestOverallVehicleNo > 0 Then
                ' The target is scaled by gvTimeLimitFactor, not by the profile value used inside
                ' the loop.
                Dim targetTime1 As Double = GetVehicleClassTarget1TimeFromPool(Appliances, FoundBestVehClass) * gvTimeLimitFactor
                If PassesTimeTests(IncidentNo, IncidentTime, FoundBestTotalTime, FoundBestReactionTime, _
                  FoundBestDelay, gvUseTimeLimitFactor, targetTime1, gvLimitByIncidentClassResponse, _
                  IncCatRespTgt, gvLimitByIncidentLifeRisk, LifeRiskRespTgt, OutputTable) = True Then
                    'Time satsifies so check parameters on vehicle
                    If passesAdditionalParameters(closestOverallVehicleNo, ApplianceList, IncidentNo, IncidentType, _
                                                  IncidentTime, BaseList, IncidentX, IncidentY) = True Then
                        'vehicle passes so do assignment
                        MakeTheAssignment(ApplianceList, BaseList, closestOverallVehicleNo, FoundBestBase, _
                                          FoundBestTotalTime, IncidentNo, IncidentTime, TimeAtCall, OutputTable, _
                                          0, IncidentLifeRisk, IncidentType, FoundBestDelay, _
                                          IncidentX, IncidentY, FoundBestVehClass, FoundBestRouteQueryCompat)
                        Return True
                    End If
                End If
            End If

            '--------------------------------------------------------------------------------
            '  METHOD # 2 For each preferred class, looks for an unallocated vehicle of that
            '  class and the nearest station for it, ignoring vehicle availability.
            '  The nearest of these which passes the tests is moved there and deployed.
            '--------------------------------------------------------------------------------
            Dim NearestOverallBestTotalTime As Double = 1000000
            Dim NearestOverallBestBase As String = ""
            Dim NearestOverallVehicleNo As Long = 0
            Dim NearestOverallBestDelay As Double = 0
            Dim NearestOverallVehClass As Long = 0
            Dim nearestBaseBestRouteQueryCompat As Double = 0

            For Each nextVehClass As Integer In prefVehicleTypes
                candidateList.Clear()
                ' A negative class asks for the nearest stations for that class while ignoring
                ' whether a vehicle is there now. The vehicle found below is then moved to that
                ' station.
                GetNearestNStations(BaseList, ApplianceList, IncidentNo, _
                  IncidentX, IncidentY, NearestN, -nextVehClass, IncidentTime, candidateList)
                If candidateList.Count > 0 Then
                    Dim currentVehicleDelay As Double = 0
                    ' The unallocated vehicle is chosen independently of the candidate stations.
                    ' Only its class, availability and delay matter here.
                    Dim vehicleNo As Long = CheckVehiclePoolForTypeUnallocated(ApplianceList, nextVehClass, IncidentTime, currentVehicleDelay)
                    If vehicleNo <> -1 Then
                        Dim nearBaseTargetTime1 As Double = GetVehicleClassTarget1TimeFromPool(Appliances, nextVehClass) * gvTimeLimitFactor
                        Dim nearestBase As String = ""
                        Dim nearestTotalTime As Double = 0
                        Dim nearestVehicleNo As Long
                        Dim nearestRouteQueryCompat As Double = 0
                        GetNearestOfCandidates(candidateList, nearestBase, nearestTotalTime, nearestVehicleNo, nearestRouteQueryCompat)
                        Dim nearestBaseX As Double
                        Dim nearestBaseY As Double
                        Dim nearestBaseReactionTime As Double
                        GetBaseDetailsFromPool(nearestBase, nearestBaseX, nearestBaseY, nearestBaseReactionTime)
                        ' Both tests must pass before a class can become the best. The strict
                        ' less-than keeps the earlier class in prefVehicleTypes on a tie.
                        If PassesTimeTests(IncidentNo, IncidentTime, nearestTotalTime, nearestBaseReactionTime, _
                          currentVehicleDelay, gvUseTimeLimitFactor, nearBaseTargetTime1, gvLimitByIncidentClassResponse, _
                          IncCatRespTgt, gvLimitByIncidentLifeRisk, LifeRiskRespTgt, OutputTable) = True AndAlso _
                          passesAdditionalParameters(vehicleNo, ApplianceList, IncidentNo, IncidentType, _
                          IncidentTime, BaseList, IncidentX, IncidentY) = True AndAlso _
                          nearestTotalTime < NearestOverallBestTotalTime Then
                            NearestOverallBestBase = nearestBase
                            NearestOverallBestTotalTime = nearestTotalTime
                            NearestOverallVehicleNo = vehicleNo
                            NearestOverallBestDelay = currentVehicleDelay
                            NearestOverallVehClass = nextVehClass
                            nearestBaseBestRouteQueryCompat = nearestRouteQueryCompat
                        End If
                    End If
                End If
            Next

            ' Method 2 does not move or send anything until every class has been compared.
            If NearestOverallVehicleNo <> 0 Then
                Dim deployNearest As Boolean = True
                ' Only the travel times are compared. A general purpose vehicle from method 1 that
                ' is strictly nearer wins over the moved vehicle.
                If FoundClosestNonRespVehicle > 0 AndAlso FoundClosestNonRespBestTotalTime < NearestOverallBestTotalTime Then
                    'the closest GP vehicle is nearer, so it is sent instead
                    deployNearest = False
                End If
                ' When this is False the general purpose vehicle below is sent instead.
                If deployNearest = True Then
                    ' The vehicle's base is changed in the pool before the assignment, so the
                    ' assignment and later incidents see it at the new station.
                    SetVehicleBaseInPool(ApplianceList, NearestOverallVehicleNo, NearestOverallBestBase)
                    MakeTheAssignment(ApplianceList, BaseList, NearestOverallVehicleNo, NearestOverallBestBase, _
                      NearestOverallBestTotalTime, IncidentNo, IncidentTime, TimeAtCall, OutputTable, _
                      0, IncidentLifeRisk, IncidentType, NearestOverallBestDelay, IncidentX, IncidentY, _
                      CInt(NearestOverallVehClass), nearestBaseBestRouteQueryCompat)
                    Return True
                End If
            End If

            'No suitable vehicle class has been found to send.. Sending the nearest GP vehicle
            If FoundClosestNonRespVehicle > 0 Then
                ' The last resort on the favour-station path sends the nearest general purpose
                ' vehicle, even when it failed the target times or additional parameters.
                MakeTheAssignment(ApplianceList, BaseList, FoundClosestNonRespVehicle, FoundClosestNonRespBase, _
                  FoundClosestNonRespBestTotalTime, IncidentNo, IncidentTime, TimeAtCall, OutputTable, _
                  0, IncidentLifeRisk, IncidentType, FoundClosestNonRespDelay, IncidentX, IncidentY, _
                  foundClosestNonRespVehClass, FoundClosestNonRespRouteQueryCompat)
                Return True
            End If
            ' The favour-station path never sets this index, so the general purpose fallback after
            ' the branch only runs for the class-by-class search.
            FoundClosestNonRespIndex = -1

        Else
            'loop through classes of vehicle we want (these include GP or not depending on user's choice).
            'loop until we find a vehicle which can deal with the incident from its nearest base
            'if the current class of vehicle has no vehicles available within the time limits then an
            'unallocated vehicle of this class is moved to the nearest base ignoring vehicle availability.
            'record the closest GP vehicle which failed the time tests as a last resort.
            For Each vType As Integer In prefVehicleTypes
                ' The function-level class is updated so the final pool check after the loop uses
                ' the last class tried.
                VehicleClass = vType ' Assign the function level Vehicle Class to this
                GetVehicleClassMph(Appliances, VehicleClass)
                'retrieve target time for that vehicle class
                'when optimisation by time is used, so we know when to stop looking for a vehicle
                Dim TargetTime1 As Double = GetVehicleClassTarget1TimeFromPool(Appliances, Math.Abs(VehicleClass))
                ' Unlike method 2, a positive class is passed here, so only stations with that
                ' class available are candidates at first.
                Dim VehClassCandidateList As New List(Of CandidateStation)
                GetNearestNStations(BaseList, ApplianceList, IncidentNo, _
                  IncidentX, IncidentY, NearestN, VehicleClass, IncidentTime, VehClassCandidateList)
                ' The relocation below is tried only when the nearest available candidates cannot
                ' meet the time limits.
                If CheckCandidateAgainstTimeLimits(VehClassCandidateList, IncCatRespTgt.Target, _
                  LifeRiskRespTgt.Target, TargetTime1) = False Then
                    'closest base cannot respond fast enough
                    Dim currentVehicleDelay As Double = 0
                    ' -1 means no unallocated vehicle of this class, so the available-only
                    ' candidates are kept.
                    Dim vehicleNo As Long = CheckVehiclePoolForTypeUnallocated(ApplianceList, VehicleClass, IncidentTime, currentVehicleDelay)
                    If vehicleNo <> -1 Then
                        'found vehicle of current class currently available
                        'now find closest candidate list, ignoring vehicle availability
                        GetNearestNStations(BaseList, ApplianceList, IncidentNo, _
                          IncidentX, IncidentY, NearestN, -VehicleClass, IncidentTime, VehClassCandidateList)
                        ' The candidate list is rebuilt for the class regardless of availability.
                        ' The vehicle is moved only if that list meets the time limits.
                        If CheckCandidateAgainstTimeLimits(VehClassCandidateList, IncCatRespTgt.Target, _
                          LifeRiskRespTgt.Target, TargetTime1) = True Then
                            'base is closest base candidate for this vehicle IGNORING vehicle unavailability
                            'so we can use it
                            Dim closestBase As String = ""
                            Dim ignore1 As Long = -1
                            Dim ignore2 As Double
                            GetNearestOfCandidates(VehClassCandidateList, closestBase, ignore2, ignore1, ignore2)
                            ' The pool now holds the new base for the vehicle whether or not the
                            ' time tests below pass.
                            SetVehicleBaseInPool(ApplianceList, vehicleNo, closestBase)
                            For cand As Integer = 0 To VehClassCandidateList.Count - 1
                                Dim candidate As CandidateStation = VehClassCandidateList(cand)
                                If candidate.BaseId = closestBase Then
                                    candidate.ApplianceNo = vehicleNo
                                    VehClassCandidateList(cand) = candidate
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
                ' A class with no candidate stations contributes nothing, not even a general
                ' purpose fallback.
                If VehClassCandidateList.Count > 0 Then
                    'find and store nearest for this vehicle class
                    'they could be different in each case
                    Dim thisBestBase As String = ""
                    Dim thisBestTotalTime As Double = 0
                    Dim thisBestVehicleNo As Long = -1
                    Dim thisBestRouteQueryCompat As Double = 0
                    If GetNearestOfCandidates(VehClassCandidateList, thisBestBase, _
                      thisBestTotalTime, thisBestVehicleNo, thisBestRouteQueryCompat) = False Then
                        writeExclamation("No Stations in closest list", MessageBoxIcon.Error)
                    End If

                    'We now have the nearest station and vehicle, so check it passes all tests if appropriate and then do the deployment
                    Dim nearBaseTargetTime1 As Double = GetVehicleClassTarget1TimeFromPool(Appliances, _
                                                        Math.Abs(VehicleClass)) * gvTimeLimitFactor
                    ' The reaction time here comes from the vehicle's shift at the incident time,
                    ' not from the base.
                    Dim thisBestReactionTime As Double = getVehicleShiftReactionTime(thisBestVehicleNo, IncidentTime)

                    Dim thisBestRouteTimeXYtoBase As Double = 0
                    GetVehicleReactionTimeFromPool(ApplianceList, thisBestVehicleNo, thisBestRouteTimeXYtoBase)

                    If PassesTimeTests(IncidentNo, IncidentTime, thisBestTotalTime, _
                                       thisBestRouteTimeXYtoBase, thisBestReactionTime, _
                                       gvUseTimeLimitFactor, nearBaseTargetTime1, _
                                       gvLimitByIncidentClassResponse, IncCatRespTgt, _
                                       gvLimitByIncidentLifeRisk, LifeRiskRespTgt, _
                                       OutputTable) = True Then
                        'Time satisfies so check parameters on vehicle
                        If passesAdditionalParameters(thisBestVehicleNo, ApplianceList, _
                                        IncidentNo, IncidentType, IncidentTime, BaseList, _
                                        IncidentX, IncidentY) = True Then
                            'vehicle passes so do assignment
                            MakeTheAssignment(ApplianceList, BaseList, thisBestVehicleNo, thisBestBase, _
                                            thisBestTotalTime, IncidentNo, IncidentTime, TimeAtCall, _
                                            OutputTable, 0, IncidentLifeRisk, IncidentType, _
                                            thisBestReactionTime, IncidentX, IncidentY, VehicleClass, thisBestRouteQueryCompat)
                            Return True
                        End If
                    Else
                        'Vehicle doesn't pass time test but might be general purpose vehicle
                        'and we might be wanting to use it if necessary.
                        Dim arrayId As Integer = _
                          vehicleInPoolIndex(ApplianceList, thisBestVehicleNo)
                        ' A general purpose vehicle that fails the time tests is kept as the last
                        ' resort if it beats the previous one on travel plus reaction.
                        If ApplianceList(arrayId).AppGeneralPurpose = True Then
                            'vehicle is general purpose so use it if nescessary
                            'check general purpose vehicle is closest at present
                            If (thisBestTotalTime + thisBestReactionTime) < _
                             (FoundClosestNonRespBestTotalTime + FoundClosestNonRespDelay) Then
                                'its closer
                                FoundClosestNonRespVehicle = thisBestVehicleNo
                                FoundClosestNonRespIndex = arrayId
                                FoundClosestNonRespBestTotalTime = thisBestTotalTime
                                FoundClosestNonRespBase = thisBestBase
                                FoundClosestNonRespDelay = thisBestReactionTime
                                foundClosestNonRespVehClass = VehicleClass
                                FoundClosestNonRespRouteQueryCompat = thisBestRouteQueryCompat
                            End If
                        End If
                    End If 'potential test on candidate vehicle
                End If 'there are some candidate stations
            Next vType ' With Vehicle Type [vType]

        End If

        ' Only reached from the class-by-class search when no class passed its tests.
        If FoundClosestNonRespIndex <> -1 Then
            'No suitable vehicle class has been found to send.. Sending the nearest GP vehicle
            MakeTheAssignment(ApplianceList, BaseList, FoundClosestNonRespVehicle, FoundClosestNonRespBase, _
              FoundClosestNonRespBestTotalTime, IncidentNo, IncidentTime, TimeAtCall, OutputTable, _
              0, IncidentLifeRisk, IncidentType, FoundClosestNonRespDelay, IncidentX, IncidentY, _
              foundClosestNonRespVehClass, FoundClosestNonRespRouteQueryCompat)

            Return True
        End If

        '-----------------------------------------------------------------------------------------
        ' NO VEHICLE AVAILABLE NEARBY:
        ' GETFIRSTAVAILABLEVEHICLE IS CALLED TO FIND THE NEXT AVAILABLE APPLIANCE FROM THE POOL
        If CheckVehiclePoolForType(ApplianceList, VehicleClass) <> 1 Then
            ' "*" adds the classes suitable for any incident type. Classes already present may
            ' repeat, which only matters to the Contains checks below.
            GetListOfSuitableVehicleTypes("*", RSTable, prefVehicleTypes)
        End If
        Dim availableBase As String = ""
        Dim availableBaseX As Double
        Dim availableBaseY As Double
        Dim availableDelay As Double
        Dim availableBaseMPH As Double
        Dim BestReactionTime As Double = 0
        ' This search ignores target times and additional parameters. It also considers vehicles
        ' released after the incident time, which then arrive with a delay.
        Dim availableVehicleNo As Long = GetFirstAvailableVehicle(Appliances, IncidentTime, prefVehicleTypes, _
          IncidentX, IncidentY, availableBase, _
                availableBaseX, availableBaseY, availableDelay, availableBaseMPH, BestReactionTime)
        If availableVehicleNo > 0 Then
            ' The index is found in ApplianceList, so the vehicle returned from Appliances must
            ' also be in that list.
            Dim allocatedVehClass As String = CStr(ApplianceList(vehicleInPoolIndex(ApplianceList, availableVehicleNo)).AppClass)
            Dim routeTimeXyToBase As Double = -1
            Dim bestRouteQueryCompat As Double = 0
            Select Case gvIncidentAllocationMethod
                Case "StraightLine", "StationGround"   ' Straight Line Method
                    routeTimeXyToBase = GetTimeBetween2PointsAtMph(IncidentX, IncidentY, availableBaseX, _
                                  availableBaseY, availableBaseMPH)                   'This is miles travelled at Miles an hour
                Case "PreCalc"   ' Pre Calculated Matrix
                    routeTimeXyToBase = GetRouteCostFromSqlite(gvSqliteCommand, availableBase, _
                                    IncidentNo, GetFormulaIdFromPool(CInt(allocatedVehClass)), bestRouteQueryCompat)
                Case Else
                    writeExclamation("Unrecognised Allocation method in 'AssignVehicle'", MessageBoxIcon.Error)
            End Select
            ' A negative route time, including the -1 left by an unrecognised allocation method,
            ' skips the assignment and the callout is counted as ignored.
            If routeTimeXyToBase >= 0 Then
                MakeTheAssignment(Appliances, BaseList, availableVehicleNo, availableBase, _
                  routeTimeXyToBase, IncidentNo, IncidentTime, TimeAtCall, OutputTable, availableDelay, _
                  IncidentLifeRisk, IncidentType, BestReactionTime, IncidentX, IncidentY, CInt(allocatedVehClass), bestRouteQueryCompat)
                Return True
            End If
        End If

        ' Counts only callouts reaching this point, not the early exit when no class can respond.
        CalloutRequestsIgnored += 1 'keeps track of number of times that no vehicle found 
        Dim auditInfo As New Text.StringBuilder()
        auditInfo.Append("Unable to send appliance to incident ")
        auditInfo.Append(CStr(IncidentNo))
        auditInfo.Append(" at ")
        ' Only the time of day is written, not the date.
        auditInfo.Append(FormatDateTime(Date.FromOADate(IncidentTime), DateFormat.LongTime))
        auditInfo.Append(".")
        auditInfo.Append(" Check routes to ")
        ' "##.00" always gives two decimals but no leading zero below 1, so 1234.5 becomes
        ' "1234.50" and 0.5 becomes ".50".
        auditInfo.Append(Format(IncidentX, "##.00"))
        auditInfo.Append("m,")
        auditInfo.Append(Format(IncidentY, "##.00"))
        ' The fixed 0m completes the point as x, y and a zero height.
        auditInfo.Append("m,0m")
        AuditFileWrite(auditInfo.ToString, False)

        Return False 'nothing has been deployed
    End Function

    'Purpose    : Given some incident details this func finds the next available vehicle.
    '             In a sense it really has nothing to do with modelling but with
    '             incident response times, so it is in the wrong module but I'll
    '             leave it here for now.
    Private Function GetNextAvailableVehicle(ByVal ApplianceList As List(Of Appliance), _
                                             ByVal IncidentTime As Double, ByVal VehicleClass As Integer, _
                                             ByVal IncidentX As Double, ByVal IncidentY As Double, _
                                             ByRef BaseId As String, _
                                             ByRef BaseX As Double, ByRef BaseY As Double, _
                                             ByRef DelayForThisVehicle As Double, _
                                             ByRef AverageMph As Double, ByRef shiftReaction As Double) _
                                             As Long
        ' The sentinels are far larger than any real wait, distance or time, so the first usable
        ' vehicle always becomes the best.
        Dim timeDiff As Double = 10000000
        'set the distance diff to some large value so that if the first
        'appliance considered matches the VehicleClass then it
        'always gets selected
        Dim distDiff As Double = 10000000 'ten thousand km
        'since there are 1000 m's in a km.
        Dim routeDiffTimeMethod As Double = 10000000
        Dim appId As Long = -1
        Dim baseX_Best As Double
        Dim baseY_Best As Double
        Dim baseName_Best As String = ""
        ' shiftReaction stays 0 under the old shift system or when nothing is found.
        shiftReaction = 0

        ' This sentinel is only copied out when a vehicle was found under the shift system, so it
        ' is never returned.
        Dim baseReactionPenalty As Double = 999999999999.9
        'first id times from future after IncidentIncidentTime.
        'ignore history...
        For Each vehicle As Appliance In ApplianceList
            ' Only the exact class is searched; unlike GetFirstAvailableVehicle there is no list
            ' of alternatives.
            With vehicle
                If .AppClass = VehicleClass Then
                    ' Negative or zero means the vehicle was already free at the incident time.
                    ' Both are in OLE date units, so 0.5 is twelve hours.
                    Dim timeSinceVariable As Double = .AppReleased - IncidentTime
                    ' The first pass ignores vehicles still busy, however close they are.
                    If timeSinceVariable <= 0 Then ' Vehicle is available when it's released not historically
                        'found available vehicle at this base, is it closer in time and space than the current best?
                        'calculate distance between vehicles
                        'also if day time falls in shift
                        If gvCompatOldShiftSystems = True Then
                            ' The old shift system ranks by straight-line distance. The shift
                            ' system below ranks by travel time plus shift reaction.
                            If CheckDayTimeInShift(.AppShiftStart, .AppShiftEnd, IncidentTime) = True Then

                                'can use this appliance
                                Dim distanceToTravel As Double = GetDistanceBetween2Points(IncidentX, IncidentY, _
                                  .AppBaseX, .AppBaseY)
                                If distanceToTravel < distDiff Then
                                    'current vehicle is nearer, so record as best to date
                                    'also record its base as baseBest
                                    timeDiff = timeSinceVariable
                                    distDiff = distanceToTravel
                                    appId = .AppId
                                    baseX_Best = .AppBaseX
                                    baseY_Best = .AppBaseY
                                    baseName_Best = .AppBase
                                    AverageMph = .AppAverageMPH
                                End If
                            End If

                        Else
                            Dim vehicleShiftReaction As Double = -1
                            ' timeInShift fills in the reaction time of the shift the vehicle is
                            ' on at that time.
                            If gvShifts.timeInShift(.AppShiftId, IncidentTime, vehicleShiftReaction) Then
                                'can use this appliance
                                Dim directDistToTravel As Double = GetDistanceBetween2Points( _
                                    IncidentX, IncidentY, .AppBaseX, .AppBaseY)
                                'straight line
                                Dim checkRouteDiffTimeMeth As Double = GetTimeBetween2PointsAtMph( _
                                    IncidentX, IncidentY, .AppBaseX, .AppBaseY, .AppAverageMPH) + vehicleShiftReaction
                                ' Example: 8 minutes travel + 2 reaction = 10 beats a nearer
                                ' vehicle with 5 travel + 6 reaction = 11.
                                If checkRouteDiffTimeMeth < routeDiffTimeMethod Then
                                    'current vehicle is nearer, so record as best to date
                                    'also record its base as baseBest
                                    routeDiffTimeMethod = checkRouteDiffTimeMeth
                                    baseReactionPenalty = vehicleShiftReaction
                                    timeDiff = timeSinceVariable
                                    distDiff = directDistToTravel
                                    appId = .AppId
                                    baseX_Best = .AppBaseX
                                    baseY_Best = .AppBaseY
                                    baseName_Best = .AppBase
                                    AverageMph = .AppAverageMPH
                                End If
                            End If

                        End If
                    End If
                End If
            End With
        Next vehicle

        'if an appliance has been found then stop considering
        'historic appliances. Otherwise consider this vehicle class again but this time
        'consider appliances released after the incident time.
        If appId = -1 Then
            'no appliance found free now at any base
            'so look for appliance with its release time as close to IncidentTime as possible
            distDiff = 10000000 'ten thousand km
            'since there are 1000 m's in a km.
            timeDiff = 10000000
            ' The sentinels are reset because the first pass may have left partial values, though
            ' it found no vehicle.
            routeDiffTimeMethod = 10000000
            ' The second pass runs only when no vehicle of the class is free at the incident time.
            For Each vehicle As Appliance In ApplianceList
                With vehicle
                    If .AppClass = VehicleClass Then
                        Dim timeSinceVariable As Double = .AppReleased - IncidentTime
                        ' A vehicle is considered only if it is released no later than the current
                        ' best. A vehicle that is nearer but released later is skipped.
                        If timeSinceVariable > 0 And timeSinceVariable <= timeDiff Then
                            'found available vehicle at this base, is it closer in time or space than the current best?
                            'calculate distance between vehicles
                            'also if day time falls in shift
                            If gvCompatOldShiftSystems = True Then
                                If CheckDayTimeInShift(.AppShiftStart, .AppShiftEnd, IncidentTime) = True Then

                                    'can use this appliance
                                    Dim directDistToTravel As Double = GetDistanceBetween2Points( _
                                            IncidentX, IncidentY, .AppBaseX, .AppBaseY)
                                    ' Among vehicles passing the release check, the nearer one
                                    ' wins, so the best is not necessarily the earliest released.
                                    If directDistToTravel < distDiff Then
                                        'current vehicle is nearer, so record as best to date
                                        'also record its base as baseBest
                                        timeDiff = timeSinceVariable
                                        distDiff = directDistToTravel
                                        appId = .AppId
                                        baseX_Best = .AppBaseX
                                        baseY_Best = .AppBaseY
                                        baseName_Best = .AppBase
                                        AverageMph = .AppAverageMPH
                                    End If
                                End If
                            Else
                                Dim vehicleShiftReaction As Double = -1
                                If gvShifts.timeInShift(.AppShiftId, _
                                  IncidentTime, vehicleShiftReaction) Then

                                    'can use this appliance
                                    Dim directDistToTravel As Double = GetDistanceBetween2Points( _
                                            IncidentX, IncidentY, .AppBaseX, .AppBaseY)
                                    'straight line
                                    Dim checkRouteDiffTimeMeth As Double = GetTimeBetween2PointsAtMph( _
                                            IncidentX, IncidentY, .AppBaseX, .AppBaseY, .AppAverageMPH) + vehicleShiftReaction
                                    ' Under the shift system the choice is by travel plus shift
                                    ' reaction, while timeDiff still limits which vehicles are
                                    ' considered.
                                    If checkRouteDiffTimeMeth < routeDiffTimeMethod Then
                                        'current vehicle is nearer, so record as best to date
                                        'also record its base as baseBest
                                        routeDiffTimeMethod = checkRouteDiffTimeMeth
                                        baseReactionPenalty = vehicleShiftReaction
                                        timeDiff = timeSinceVariable
                                        distDiff = directDistToTravel
                                        appId = .AppId
                                        baseX_Best = .AppBaseX
                                        baseY_Best = .AppBaseY
                                        baseName_Best = .AppBase
                                        AverageMph = .AppAverageMPH
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            Next vehicle
        End If

        ' -1 is returned when no vehicle of the class is in shift at all, and the ByRef outputs
        ' except shiftReaction are then left unchanged.
        GetNextAvailableVehicle = appId
        If appId <> -1 Then
            'set up return values
            If timeDiff < 0 Then
                ' First-pass waits are zero or negative, so a vehicle free now always reports no
                ' delay.
                timeDiff = 0
            End If
            DelayForThisVehicle = timeDiff
            BaseId = baseName_Best
            BaseX = baseX_Best
            BaseY = baseY_Best
            ' Callers on the old shift system always receive 0 here.
            If gvCompatOldShiftSystems = False Then
                shiftReaction = baseReactionPenalty
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses over several classes at once and weighs waiting time against travel time, counting a
    ''' vehicle still busy as usable after its release. -1 means none of the classes has a vehicle
    ''' in shift. When none is found, or under the old shift system, shiftReaction is left
    ''' unchanged, so callers must initialise it.
    ''' </summary>
    Private Function GetFirstAvailableVehicle(ByVal ApplianceList As List(Of Appliance), _
                                           ByVal IncidentTime As Double, ByVal VehClasses As List(Of Integer), _
                                           ByVal IncidentX As Double, ByVal IncidentY As Double, _
                                           ByRef BaseId As String, _
                                           ByRef BaseX As Double, ByRef BaseY As Double, _
                                           ByRef DelayForThisVehicle As Double, _
                                           ByRef AverageMph As Double, ByRef shiftReaction As Double) _
      As Long
        ' Only set when a vehicle improves on the best, so -1 remains when nothing qualifies.
        GetFirstAvailableVehicle = -1
        ' Both sentinels start at 10000000, giving a combined bar of 20000000 that any real
        ' vehicle beats.
        Dim timeDiff As Double = 10000000
        Dim distDiff As Double = 10000000
        Dim baseName_Best As String = ""
        Dim baseX_Best As Double = 0
        Dim baseY_Best As Double = 0
        Dim baseReactionPenalty As Double = 0

        ' LOOK FOR THE NEXT VEHICLE TO SETUP A DELAY
        'first id times from future after IncidentTime.
        'ignore history...
        For Each vehicle As Appliance In ApplianceList
            ' The class must be one of the listed classes; the order of the list has no effect.
            If VehClasses.Contains(vehicle.AppClass) Then
                ' Release and incident times are OLE dates, so the difference is in days.
                Dim timeSince As Double = vehicle.AppReleased - IncidentTime
                ' Vehicles already free all count as a zero wait, so among them only travel time
                ' decides.
                If timeSince < 0 Then timeSince = 0
                ' A vehicle whose wait alone exceeds the current best's combined score is skipped
                ' before its travel time is considered.
                If timeSince <= timeDiff + distDiff Then 'checks time whether system needs to stream line and checks shifts
                    'found available vehicle 
                    'also if day time falls in shift
                    Dim routeTimePosDiffTimeMethod As Double = 0
                    Dim baseShiftReactionTime As Double = 0
                    Dim atOrOverlapShift As Boolean = False
                    ' Under the old shift system the score uses travel time only. Under the shift
                    ' system the shift reaction time is added.
                    If gvCompatOldShiftSystems Then
                        If CheckDayTimeInShift(vehicle.AppShiftStart, vehicle.AppShiftEnd, IncidentTime) = True Then
                            'can use this appliance
                            atOrOverlapShift = True
                            ' Dividing by 1440, the minutes in a day, puts travel time in the same
                            ' day units as the wait.
                            routeTimePosDiffTimeMethod = GetTimeBetween2PointsAtMph( _
                                IncidentX, IncidentY, vehicle.AppBaseX, vehicle.AppBaseY, _
                                vehicle.AppAverageMPH) / 1440
                        End If
                    ElseIf gvShifts.timeInShift(vehicle.AppShiftId, IncidentTime, baseShiftReactionTime) Then
                        'can use this appliance
                        atOrOverlapShift = True
                        ' Example: 12 minutes travel + 3 reaction = 15 minutes, 15 / 1440 ≈ 0.0104
                        ' days.
                        routeTimePosDiffTimeMethod = (GetTimeBetween2PointsAtMph( _
                            IncidentX, IncidentY, vehicle.AppBaseX, vehicle.AppBaseY, _
                            vehicle.AppAverageMPH) + baseShiftReactionTime) / 1440
                    End If

                    ' Wait and travel are summed in days. A vehicle free now 15 minutes away
                    ' scores 0.0104. One free in 7.2 minutes (0.005) and 3 minutes away (0.0021)
                    ' scores 0.0071 and wins.
                    If atOrOverlapShift AndAlso timeSince + routeTimePosDiffTimeMethod < timeDiff + distDiff Then
                        'current vehicle is better based on a combination of 
                        'time and distance because it is more available or 
                        'closer, so record as best to date
                        'also record its base as baseBest
                        distDiff = routeTimePosDiffTimeMethod
                        ' Storing the new best's wait also tightens the release check for the
                        ' vehicles that follow.
                        timeDiff = timeSince
                        GetFirstAvailableVehicle = vehicle.AppId
                        baseX_Best = vehicle.AppBaseX
                        baseY_Best = vehicle.AppBaseY
                        baseName_Best = vehicle.AppBase
                        baseReactionPenalty = baseShiftReactionTime
                        AverageMph = vehicle.AppAverageMPH
                    End If

                End If
            End If
        Next vehicle

        ' timeSince was already clamped at zero, so this check never changes it.
        If GetFirstAvailableVehicle <> -1 Then
            'set up return values
            If timeDiff < 0 Then
                timeDiff = 0
            End If
            DelayForThisVehicle = timeDiff
            BaseId = baseName_Best
            BaseX = baseX_Best
            BaseY = baseY_Best
            ' Under the old shift system the caller's shiftReaction is left as it was passed in.
            If gvCompatOldShiftSystems = False Then
                shiftReaction = baseReactionPenalty
            End If
        End If

    End Function

#End Region

#Region " Get Values From Pool "

    ''' <summary>
    ''' Speed comes from the first appliance in the list with this class; later ones of the same
    ''' class are not consulted.
    ''' </summary>
    Private Function GetVehicleClassMph(ByVal Appliances As List(Of Appliance), ByVal VehicleClass As Integer) As Double

        ' 30 mph is used when no appliance of the class exists.
        Dim mph As Double = 30.0
        For Each definition As Appliance In Appliances
            If definition.AppClass = VehicleClass Then
                mph = definition.AppAverageMPH
                Exit For
            End If
        Next definition
        Return mph
    End Function

#End Region

#Region " Count Vehicles At Base "

    'Purpose   : Counts the number of vehicles at a given base in the given list.
    'Inputs    : The id of the base to look for.
    '            The VehicleClass of vehicle to count. Set to -1 for count all classes.
    '            True to only count vehicles that have already been called out.
    'Returns   : Count of vehicles.
    Private Function CountVehiclesAtBase(ByVal Vehicles As List(Of Appliance), _
                                         ByVal BaseId As String, ByVal VehicleClass As Integer, _
                                         ByVal HaveBeenCalledOut As Boolean) _
      As Integer

        ' An unknown base id or an empty list gives 0.
        CountVehiclesAtBase = 0

        For Each vehicle As Appliance In Vehicles
            If vehicle.AppBase = BaseId Then
                ' Any value of 0 or below counts all classes, not just -1.
                If VehicleClass > 0 Then
                    If vehicle.AppClass = VehicleClass Then
                        If HaveBeenCalledOut = True Then
                            If vehicle.AppHasBeenCalledOut = True Then ' Check whether the vehicle has already been called out
                                CountVehiclesAtBase = CountVehiclesAtBase + 1
                            End If
                        Else
                            CountVehiclesAtBase = CountVehiclesAtBase + 1
                        End If
                    End If
                Else ' VehicleClass Not > 0, all classes of appliance are counted
                    If HaveBeenCalledOut = True Then
                        If vehicle.AppHasBeenCalledOut = True Then
                            CountVehiclesAtBase = CountVehiclesAtBase + 1
                        End If
                    Else
                        CountVehiclesAtBase = CountVehiclesAtBase + 1
                    End If
                End If      'if vehicleclass > 0
            End If    'if vehicle at base
        Next vehicle

    End Function

#End Region

End Module
