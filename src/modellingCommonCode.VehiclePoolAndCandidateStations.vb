Imports System.IO
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Math
Imports Talbenor.SIS.GisLink.Library
Imports System.Collections.Generic

Partial Module modellingCommonCode

#Region "Global Variables"

    ' The vehicle pool list..

    ' The base list...

    ' The StationGround overlay handle.

    ' Audit line...

    ' The list of line segments in breal line file

    ' The break line overlay

    ' Incident allocation method

    ' Nearest base details

#End Region

#Region "Vehicle Pool"

    Private Function CheckVehiclePoolForTypeAtBase(ByVal Appliances As List(Of Appliance), ByVal VehicleClass As Integer, ByVal BaseId As String, ByVal TimeRequired As Double, ByRef VehicleID As Long, ByRef shiftReaction As Double) As Boolean
        'checks whether there is a vehicle of class 'VehicleClass' 
        'available at base 'BaseId'
        'Def Propose - Returns true if there is an appliance 'VehicleClass'
        'at base 'BaseID' 
        'False - if there isn't..
        ' TimeRequired is in DoubleDateTime format, 
        ' This function takes into account previous availability bookings and wraps time around shifts if needed
        ' To check on availability now, pass in a Negative TimeRequired
        ' shiftReaction optionally receives the time from Incident time / TimeRequired 
        ' until the first dispatchable moment for the availability of this appliance
        ' If one not found then it returns false
        CheckVehiclePoolForTypeAtBase = False ' not found it yet!..
        shiftReaction = 0
        ' This is a sentinel, so any real shift gap from timeInShift replaces it.
        Dim bestShiftGap As Double = 999999999999.0 ' 9.999999999999E+11
        Dim iBest As Integer = -1
        ' These parallel lists hold watermark updates until the loop ends.
        ' SetVehicleAvailabilityWatermarkInPool writes List items back, and changing a List(Of T)
        ' while a For Each runs over it throws InvalidOperationException.
        Dim itemIdsToKeepInPool As New List(Of Long)
        Dim itemReleasedToKeepInPool As New List(Of Double)
        Dim itemAvailabilitiesWereToBeKept As New List(Of Boolean)
        ' With a negative TimeRequired, or under the old shift system, the first matching vehicle
        ' in list order wins. Under the new shift system every vehicle is scanned, and the one
        ' with the smallest shift gap wins.
        For Each A As Appliance In Appliances
            ' Immediate requests skip the release-time and shift checks, and shiftReaction stays
            ' 0.
            If TimeRequired < 0 Then
                ' Negative TimeRequired = immediate availability
                If (A.AppClass = VehicleClass Or A.AppGeneralPurpose And VehicleClass = -1) _
                    And (A.AppBase = BaseId) Then
                    CheckVehiclePoolForTypeAtBase = True
                    VehicleID = A.AppId
                    Exit For
                End If
            Else
                ' The old shift system returns no reaction, so shiftReaction stays 0.
                If gvCompatOldShiftSystems Then
                    If (A.AppClass = VehicleClass Or A.AppGeneralPurpose And VehicleClass = -1) _
                        And (A.AppBase = BaseId) And (A.AppReleased < TimeRequired) _
                        And (CheckDayTimeInShift(A.AppShiftStart, A.AppShiftEnd, TimeRequired) = True) Then
                        CheckVehiclePoolForTypeAtBase = True
                        VehicleID = A.AppId
                        Exit For
                    End If
                Else
                    ' If timeInShift does not set these, the defaults stand: full chance, no
                    ' booking.
                    Dim currentShiftGap As Double = -1.0!
                    Dim availabilityChance As Integer = 100
                    Dim unavailableUntil As Double = -1.0

                    If (A.AppClass = VehicleClass Or A.AppGeneralPurpose And VehicleClass = -1) _
                        And (A.AppBase = BaseId) And (A.AppReleased < TimeRequired) _
                        And gvShifts.timeInShift(A.AppShiftId, TimeRequired, currentShiftGap, availabilityChance, unavailableUntil) Then

                        ' if shift gap less than best found then take it!..
                        If currentShiftGap < bestShiftGap Then

                            Dim vehicleAvailable As Boolean = True
                            If gvIncudeRandomAvailability Then
                                ' extra check for 'random' availability percentage
                                ' when percentage available vehicle is given
                                If availabilityChance < 100 Then
                                    ' The dice is thrown only when the last watermark lies before
                                    ' TimeRequired. Up to the watermark the earlier result stands.
                                    ' A failed throw also moved AppReleased forward, so the
                                    ' AppReleased check already excludes that vehicle.
                                    If A.AppAvailabilityWatermark < TimeRequired Then
                                        Dim diceThrow As Integer = GetRandomPercent()
                                        ' unavailableUntil is taken as a time of day and added to
                                        ' the request's day number. For example, TimeRequired
                                        ' 45000.75 (18:00) with unavailableUntil 0.875 gives
                                        ' 45000.875, which is 21:00 the same day.
                                        Dim unavailableUntilDate As Double = Int(TimeRequired) + unavailableUntil
                                        ' A throw above the chance marks the vehicle unavailable.
                                        ' For example, with a chance of 70, throws of 71 and above
                                        ' fail. A chance of 0 or below always fails.
                                        If (diceThrow > availabilityChance) Or (availabilityChance <= 0) Then
                                            itemIdsToKeepInPool.Add(A.AppId)
                                            itemReleasedToKeepInPool.Add(unavailableUntilDate)
                                            ' True also moves the release time to
                                            ' unavailableUntilDate, which keeps the vehicle out of
                                            ' later checks until then.
                                            itemAvailabilitiesWereToBeKept.Add(True)
                                            vehicleAvailable = False
                                            ' Optimise runs log every throw to the random
                                            ' availability table. Predict runs write only failed
                                            ' throws, and only to the audit file.
                                            If _modelType = ModelType.Turnout Then
                                                Dim sqlText As String = String.Format("INSERT INTO {0} (VehicleId, CheckTime, UnavailableUntil, Availability, CalcAvailability) VALUES ('{1}', {2}, {3}, {4}, {5})", _
                                                            _randomAvailabilityTable, A.AppId.ToString, TimeRequired, unavailableUntilDate, availabilityChance, diceThrow)
                                                ExecuteSql(sqlText, True, 0)
                                            ElseIf _modelType = ModelType.Predict Then
                                                If OutputTraceToAuditFile = True Then
                                                    AuditFileWrite(String.Format("Marking vehicle {0} at {1} unavailable ({3}/100) until {2}", A.AppId, A.AppBase, Date.FromOADate(unavailableUntilDate), diceThrow), False)
                                                End If
                                            End If
                                        Else
                                            itemIdsToKeepInPool.Add(A.AppId)
                                            itemReleasedToKeepInPool.Add(unavailableUntilDate)
                                            ' False sets only the watermark, so no new throw is
                                            ' made for this vehicle before unavailableUntilDate.
                                            itemAvailabilitiesWereToBeKept.Add(False)
                                            If _modelType = ModelType.Turnout Then
                                                Dim sqlText As String = String.Format("INSERT INTO {0} (VehicleId, CheckTime, Availability, CalcAvailability) VALUES ('{1}', {2}, {3}, {4})", _
                                                            _randomAvailabilityTable, A.AppId.ToString, TimeRequired, availabilityChance, diceThrow)
                                                ExecuteSql(sqlText, True, 0)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If vehicleAvailable = True Then
                                ' This is the best shift gap so far / best shift available
                                bestShiftGap = currentShiftGap
                                ' Best vehicle so far
                                iBest = A.AppId
                            End If
                        End If
                    End If
                End If
            End If
        Next A
        ' The deferred watermark and release updates are applied here, after the enumeration above
        ' has finished.
        Dim cont As Integer = 0
        While cont <= itemIdsToKeepInPool.Count - 1
            SetVehicleAvailabilityWatermarkInPool(Appliances, itemIdsToKeepInPool.Item(cont), itemReleasedToKeepInPool.Item(cont), itemAvailabilitiesWereToBeKept.Item(cont))
            cont += 1
        End While

        If iBest > 0 Then
            ' Note: we return the vehicle that may be available for the shift 
            ' that is closest to start rather than necessarily the one the first to become available
            VehicleID = iBest
            CheckVehiclePoolForTypeAtBase = True
            ' Only the new shift system returns the shift gap as reaction. Otherwise shiftReaction
            ' stays 0.
            If gvCompatOldShiftSystems = False Then
                ' return reaction time until first moment which is dispatchable
                shiftReaction = bestShiftGap
            End If
        End If

    End Function

    Private Function CheckVehiclePoolForVehicleAvailable(ByVal Appliances As List(Of Appliance), ByVal VehicleId As Long, ByVal TimeRequired As Double, ByRef reactionTime As Double) As Boolean

        CheckVehiclePoolForVehicleAvailable = False ' not found it yet!...

        ' VehicleId is expected to be present in the pool.
        Dim applianceIndex As Integer = vehicleInPoolIndex(Appliances, VehicleId)
        Dim A As Appliance = Appliances.Item(applianceIndex)

        ' the question is whether the vehicle is available at the time now?..
        reactionTime = 0
        If gvCompatOldShiftSystems Then
            If (A.AppReleased < TimeRequired) _
              And (CheckDayTimeInShift(A.AppShiftStart, A.AppShiftEnd, TimeRequired) = True) Then
                CheckVehiclePoolForVehicleAvailable = True
            End If
        Else
            'New Shift system  
            'stuff that timeInShift needs
            Dim availabilityChance As Integer = 100
            Dim bookedUntil As Double = -1.0
            Dim availabilityHit As Boolean

            ' Unlike the type search, this checks one vehicle. Pool updates can be made directly
            ' because nothing is enumerating the list.
            If (A.AppReleased < TimeRequired) _
              And (gvShifts.timeInShift(A.AppShiftId, TimeRequired, reactionTime, availabilityChance, bookedUntil) = True) Then
                If gvIncudeRandomAvailability Then
                    ' Random availability stuff
                    Dim bookedUntilDate As Double = Int(TimeRequired) + bookedUntil
                    If availabilityChance < 100 Then
                        If A.AppAvailabilityWatermark < TimeRequired Then
                            Dim diceThrow As Integer = GetRandomPercent()
                            If (diceThrow > availabilityChance) Or (availabilityChance <= 0) Then
                                ' A hit also moves AppReleased to bookedUntilDate through the
                                ' watermark call below.
                                availabilityHit = True
                                CheckVehiclePoolForVehicleAvailable = False
                                If _modelType = ModelType.Turnout Then
                                    Dim sqlText As String = String.Format("INSERT INTO {0} (VehicleId, CheckTime, UnavailableUntil, Availability, CalcAvailability) VALUES ('{1}', {2}, {3}, {4}, {5})", _
                                        _randomAvailabilityTable, A.AppId.ToString, TimeRequired, bookedUntilDate, availabilityChance, diceThrow)
                                    ExecuteSql(sqlText, True, 0)
                                ElseIf _modelType = ModelType.Predict Then
                                    If OutputTraceToAuditFile = True Then
                                        AuditFileWrite(String.Format("Marking vehicle {0} at {1} unavailable ({3}/100) until {2}", A.AppId, A.AppBase, Date.FromOADate(bookedUntilDate), diceThrow), False)
                                    End If
                                End If
                            Else
                                availabilityHit = False
                                CheckVehiclePoolForVehicleAvailable = True
                                If _modelType = ModelType.Turnout Then
                                    Dim sqlText As String = String.Format("INSERT INTO {0} (VehicleId, CheckTime, Availability, CalcAvailability) VALUES ('{1}', {2}, {3}, {4})", _
                                        _randomAvailabilityTable, A.AppId.ToString, TimeRequired, availabilityChance, diceThrow)
                                    ExecuteSql(sqlText, True, 0)
                                End If
                            End If
                        Else
                            ' Up to the watermark the earlier result stands. A failed throw also
                            ' moved AppReleased forward, so that vehicle is already excluded.
                            CheckVehiclePoolForVehicleAvailable = True
                        End If
                        ' Save this state, since we can end up coming through here several times before we use the vehicle, until the next cover change
                        SetVehicleAvailabilityWatermarkInPool(Appliances, A.AppId, bookedUntilDate, availabilityHit)
                        ' Now have a result whether there is one or not. 
                    Else
                        ' With a full chance there is no throw and no watermark change.
                        CheckVehiclePoolForVehicleAvailable = True
                    End If
                Else
                    CheckVehiclePoolForVehicleAvailable = True
                End If
            End If
        End If
    End Function

    Private Function GetVehicleReactionTimeFromPool(ByVal Appliances As List(Of Appliance), ByVal VehicleId As Long, ByRef ReactionTime As Double) As Boolean
        ' Gets the reaction time for a given appliance...
        Dim lFoundId As Boolean = False

        For Each A As Appliance In Appliances
            If A.AppId = VehicleId Then
                ReactionTime = A.AppStaffingSystemReactionTime
                ' A negative staffing-system reaction is treated as unset, and the appliance's own
                ' reaction time is used instead.
                If ReactionTime < 0 Then
                    ReactionTime = A.AppReactionTime
                End If
                lFoundId = True
                Exit For
            End If
        Next A

        If lFoundId = True Then
            GetVehicleReactionTimeFromPool = True
        Else
            ' An unknown VehicleId returns False with a reaction of 0.
            GetVehicleReactionTimeFromPool = False
            ReactionTime = 0
        End If

    End Function

    ''' <summary>
    ''' Returns -1 when the VehicleId is not in the pool.
    ''' </summary>
    Private Function GetVehicleTarget1TimeFromPool(ByVal Appliances As List(Of Appliance), ByVal VehicleId As Long) As Double
        ' Gets the Target 1 value for the given appliance.
        Dim result As Double = -1
        For Each A As Appliance In Appliances
            If A.AppId = VehicleId Then
                result = A.AppAttendanceTarget
                Exit For
            End If
        Next A

        Return result
    End Function

    ''' <summary>
    ''' The first appliance of the class in list order supplies the target. Returns -1 if the pool
    ''' has no vehicle of that class.
    ''' </summary>
    Private Function GetVehicleClassTarget1TimeFromPool(ByVal Appliances As List(Of Appliance), ByVal iVehicleClass As Integer) As Double
        ' Gets the Target 1 value for the given class
        Dim result As Double = -1
        For Each A As Appliance In Appliances
            If A.AppClass = iVehicleClass Then
                result = A.AppAttendanceTarget
                Exit For
            End If
        Next A
        Return result
    End Function

    Private Sub SetVehicleBaseInPool(ByRef Appliances As List(Of Appliance), ByVal VehicleId As Long, ByVal BaseId As String)
        ' Sets the vehicle base back to the home base
        For iVehicle As Integer = 0 To Appliances.Count - 1
            Dim A As Appliance = DirectCast(Appliances.Item(iVehicle), Appliance)
            If A.AppId = VehicleId Then
                A.AppBase = BaseId
                Appliances.Item(iVehicle) = A
                Exit For
            End If
        Next
    End Sub

    Private Sub SetVehicleReleaseTimeInPool(ByRef Appliances As List(Of Appliance), ByVal VehicleId As Long, _
                                            ByVal ReleaseTime As Double, ByVal IncidentNo As Long)
        ' Sets the vehicle release time
        ' and marks the vehicle as having been called out

        For iVehicle As Integer = 0 To Appliances.Count - 1
            Dim A As Appliance = Appliances.Item(iVehicle)
            If A.AppId = VehicleId Then
                A.AppReleased = ReleaseTime
                A.AppHasBeenCalledOut = True
                A.AppMobilisedToIncidentNo = IncidentNo
                Appliances.Item(iVehicle) = A
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The watermark marks how far the last random availability result holds. setReleaseTimeToo
    ''' also blocks the vehicle until then through AppReleased.
    ''' </summary>
    Private Sub SetVehicleAvailabilityWatermarkInPool(ByRef Appliances As List(Of Appliance), ByVal VehicleId As Long, ByVal watermark As Double, ByVal setReleaseTimeToo As Boolean)
        ' Sets the vehicle Availability Watermark
        ' and optionally Release Time

        For iVehicle As Integer = 0 To Appliances.Count - 1
            Dim A As Appliance = Appliances.Item(iVehicle)
            If A.AppId = VehicleId Then
                A.AppAvailabilityWatermark = watermark
                If setReleaseTimeToo Then
                    A.AppReleased = watermark
                End If
                Appliances.Item(iVehicle) = A
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Call this once per cover move. The current base is saved as home, so a second call before
    ''' unsetVehicleCoverMove would record the cover base as home.
    ''' </summary>
    Private Sub setVehicleCoverMove(ByVal applist As List(Of Appliance), _
                                    ByVal vehicleId As Long, ByVal baseId As String, _
                                    ByVal endOfCoverTime As Double)
        ' To be used for vehicle pool maintenance
        ' Moves a covering vehicle to a named base until release time, 
        ' marking the reason why
        For iVehicle As Integer = 0 To Appliances.Count - 1
            Dim A As Appliance = Appliances.Item(iVehicle)
            If A.AppId = vehicleId Then
                A.HomeBase = A.AppBase
                A.HomeBaseX = A.AppBaseX
                A.HomeBaseY = A.AppBaseY
                A.HomeBaseTimeToGoHome = endOfCoverTime
                A.AppBase = baseId
                ' If baseId is not in Bases, the vehicle keeps its old X and Y while AppBase
                ' changes.
                GetBaseXyFromPool(baseId, A.AppBaseX, A.AppBaseY)
                A.AppHasProvidedCover = True
                Appliances.Item(iVehicle) = A
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' This must follow setVehicleCoverMove. Called on a vehicle that was never moved, it sets
    ''' AppBase to "" and X/Y to 0.
    ''' </summary>
    Private Sub unsetVehicleCoverMove(ByVal applist As List(Of Appliance), _
                                      ByVal vehicleId As Long)
        ' Moves a covering vehicle back to its home base location.
        For iVehicle As Integer = 0 To Appliances.Count - 1
            Dim A As Appliance = DirectCast(Appliances.Item(iVehicle), Appliance)
            If A.AppId = vehicleId Then
                A.AppBase = A.HomeBase
                A.AppBaseX = A.HomeBaseX
                A.AppBaseY = A.HomeBaseY
                A.HomeBase = ""
                A.HomeBaseX = 0
                A.HomeBaseY = 0
                ' A value of -1 means no return home is pending.
                A.HomeBaseTimeToGoHome = -1

                Appliances.Item(iVehicle) = A
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shift times are fractions of a day. The start is inclusive and the end exclusive. For a
    ''' shift from 22:00 (0.9167) to 06:00 (0.25), 23:00 and 05:00 are in and 12:00 is out. When
    ''' start equals end, the second branch makes every time fall in the shift.
    ''' </summary>
    Private Function CheckDayTimeInShift(ByVal ShiftStart As Double, ByVal ShiftEnd As Double, ByVal TimeNeeded As Double) As Boolean
        ' TimeNeeded is given as Days Since 30-Dec-1899.Hours and Minutes
        ' Convert to double day for time and extract the time and check if it falls within the start and end times...
        Dim nFutureDayInShift As Long = Int(TimeNeeded)
        Dim fFutureTimeInShift As Double = TimeNeeded - nFutureDayInShift
        If ShiftStart < ShiftEnd Then
            CheckDayTimeInShift = ((fFutureTimeInShift >= ShiftStart) And (fFutureTimeInShift < ShiftEnd))
        Else
            ' Cases where end time is before start time with mid-shift overlap
            CheckDayTimeInShift = ((fFutureTimeInShift >= ShiftStart) Or _
                                   (fFutureTimeInShift < ShiftEnd))
        End If

    End Function

#End Region

#Region "CandidateStation Allocations"

    Private Sub GetGeographicallyNearestNStations(ByVal Bases As List(Of BaseLocation), _
                        ByVal VehicleList As List(Of Appliance), _
                        ByVal X As Double, ByVal Y As Double, ByVal N As Integer, _
                        ByVal WithVehicleClass As Integer, ByVal TimeRequired As Double, _
                        ByVal BaseIds As List(Of CandidateStation))

        ' This routine finds the nearest base to the given point for a given vehicle class.
        ' It returns a list of station IDs and the distance
        ' We need the list because the caller may not give it to the nearest station or
        ' we may not get a vehicle available at the base or we may not even have a vehicle at the base, at all.
        ' Note - a linear search for now but can be optimised

        Dim iNumToFind As Integer = N
        ' Without nearest-N, every qualifying base is returned.
        If gvUseNearestN = False Then iNumToFind = Bases.Count

        Dim tempBaseIds As New List(Of CandidateStation)

        Dim iAppliance As Integer = -1
        Dim reaction As Double = 0.0

        For Each B As BaseLocation In Bases
            ' Check for break lines...
            Dim bOKToProcess As Boolean = True
            ' A base is dropped when the straight line from it to the incident crosses a
            ' break-line segment. This check runs only when a break-line overlay is loaded.
            If BreakLineOverlay > 0 Then bOKToProcess = (Not LinesIntersectionTest(B.BaseX, B.BaseY, X, Y, LineSegments))

            If bOKToProcess Then
                Dim bProcessed = False
                Dim dRouteCost As Double = 0.0
                Dim dDistance As Double = 0.0
                ' This function gets the nearest N bases of the given vehicle class to the given location
                ' The calling code can therefore use these... but not return them if the station has no vehicles
                ' to give
                If WithVehicleClass = 0 Then
                    ' No vehicle type specified, just nearest over all ground-not-water-type stations
                    dRouteCost = GetDistanceBetween2Points(X, Y, B.BaseX, B.BaseY)
                    dDistance = dRouteCost
                    bProcessed = True
                End If
                If WithVehicleClass > 0 Then
                    ' An actual vehicle class has been requested.  
                    ' NB this should be +ve - -ve numbers are used to signify a base which must have the capacity for more vehicles of this class (GAP1007)
                    ' If any other base meets the criteria of having a suitable vehicle which is available, take it.
                    If TimeRequired < 0 Then
                        ' immediately available
                        If CheckVehiclePoolForTypeAtBase(VehicleList, WithVehicleClass, B.BaseId, TimeRequired, iAppliance, reaction) = True Then
                            ' For a requested class, the route cost is travel time at the class
                            ' speed, not distance.
                            dRouteCost = GetTimeBetween2PointsAtMph(X, Y, B.BaseX, B.BaseY, GetVehicleClassMph(VehicleList, WithVehicleClass))
                            bProcessed = True
                        End If
                    Else
                        If CheckVehiclePoolForTypeAtBase(VehicleList, WithVehicleClass, B.BaseId, TimeRequired, iAppliance, reaction) = True Then
                            dRouteCost = GetTimeBetween2PointsAtMph(X, Y, B.BaseX, B.BaseY, GetVehicleClassMph(VehicleList, WithVehicleClass))
                            bProcessed = True
                        End If
                    End If
                End If
                If WithVehicleClass < 0 Then
                    ' We need to find if there is an ambulance of this class at the base
                    ' but allow for if a vehicle is of the required class or a GP class in both
                    ' the count routine and the other part of the code.
                    Dim nVehicleRequired As Integer = WithVehicleClass * -1
                    ' For example, a class of -2 asks about class 2. A base with capacity 3 and 2
                    ' class-2 vehicles present qualifies because it has a free slot. No vehicle
                    ' has to be available.
                    Dim nVehiclesinPool As Integer = CountVehiclesAtBase(VehicleList, B.BaseId, nVehicleRequired, False)
                    Dim nCapacity As Integer = GetBaseCapacityForVehicleClass(B, nVehicleRequired)
                    If nVehiclesinPool < nCapacity Then
                        ' This routine should just check that there is a vehicle slot free.
                        dRouteCost = GetTimeBetween2PointsAtMph(X, Y, B.BaseX, B.BaseY, GetVehicleClassMph(VehicleList, nVehicleRequired))
                        bProcessed = True
                    End If
                End If
                If bProcessed Then
                    Dim S As New CandidateStation()
                    S.BaseId = B.BaseId
                    S.RouteCost = dRouteCost
                    S.ApplianceNo = iAppliance
                    ' The candidate's reaction is the base reaction plus the shift gap from the
                    ' pool check.
                    S.Reaction = B.BaseReactionTime + reaction
                    S.Distance = dDistance

                    tempBaseIds.Add(S)
                End If
            End If
        Next B

        ' Sorting ascending by route cost, then taking the first N, gives the nearest N.
        tempBaseIds.Sort(AddressOf sortCandidateStations)

        For i = 0 To iNumToFind - 1
            If i < tempBaseIds.Count Then
                BaseIds.Add(tempBaseIds.Item(i))
            End If
        Next
        tempBaseIds.Clear()

    End Sub

    ''' <summary>
    ''' List.Sort is not stable, so candidates with equal route cost may come out in any order.
    ''' </summary>
    Public Function sortCandidateStations(ByVal x As CandidateStation, ByVal y As CandidateStation) As Integer
        Return x.RouteCost.CompareTo(y.RouteCost)
    End Function

    Private Function GetBaseCapacityForVehicleClass(ByVal ThisBase As BaseLocation, ByVal VehicleClass As Integer) As Integer

        Dim iVehicleClassToUse As Integer = VehicleClass
        ' -ve brings in capacity for vehicle class (this is set at home bases!)
        If iVehicleClassToUse < 0 Then
            iVehicleClassToUse = iVehicleClassToUse * -1
        End If
        For n = 0 To ThisBase.BaseCapacityClass.GetUpperBound(0)
            If ThisBase.BaseCapacityClass(n) = iVehicleClassToUse Then
                Return ThisBase.BaseCapacity(n)
            End If
        Next
        ' A class with no capacity entry has capacity 0, so such a base never has a free slot.
        Return 0

    End Function
    Private Function GetBaseCapacityForVehicleClass(ByVal BaseId As String, ByVal VehicleClass As Integer) As Integer
        ' Returns the capacity for this base for the given vehicle class
        Dim iVehicleClassToUse As Integer = VehicleClass
        ' -ve brings in capacity for vehicle class (this is set at home bases!)
        If iVehicleClassToUse < 0 Then
            iVehicleClassToUse = iVehicleClassToUse * -1
        End If
        For Each ThisBase As BaseLocation In Bases
            If ThisBase.BaseId = BaseId Then
                For n = 0 To ThisBase.BaseCapacityClass.GetUpperBound(0)
                    If ThisBase.BaseCapacityClass(n) = iVehicleClassToUse Then
                        Return ThisBase.BaseCapacity(n)
                    End If
                Next
            End If
        Next
        Return 0
    End Function
    Private Function GetBaseCapacity(ByVal BaseId As String, ByVal vc As String) As Integer
        ' Returns the capacity for this base for the given vehicle class
        For Each ThisBase As BaseLocation In Bases
            If ThisBase.BaseId = BaseId Then
                ' vc must convert to an integer, or CInt throws.
                Return GetBaseCapacityForVehicleClass(ThisBase, CInt(vc))
            End If
        Next
        writeExclamation("GetBaseCapacity can't find base!!", MessageBoxIcon.Error)
        Return 0
    End Function

    Private Sub GetNearestNStations(ByVal BaseList As List(Of BaseLocation), ByVal ApplianceList As List(Of Appliance), _
                                    ByVal IncidentNo As Integer, ByVal IncidentX As Double, ByVal IncidentY As Double, ByVal N As Integer, _
                                    ByVal VehicleClass As Integer, ByVal IncidentTime As Double, _
                                    ByVal CandidateStations As List(Of CandidateStation))
        ' Returns a list of CandidateStations in order of RouteCost, taking account of whether to use 
        '  Nearest N or Nearest if Gvusenearestn is true.
        Dim iNumToFind As Integer = N
        If gvUseNearestN = False Then
            iNumToFind = BaseList.Count
        End If
        ' The caller's list is cleared and refilled. An unknown allocation method leaves it empty.
        CandidateStations.Clear()
        ' Get a set of candidate bases, based on whether N or geographically nearest (if GEOG or SLIM method)
        Select Case gvIncidentAllocationMethod
            Case "StraightLine", "PreCalc"
                GetGeographicallyNearestNStations(BaseList, ApplianceList, IncidentX, IncidentY, iNumToFind, VehicleClass, IncidentTime, CandidateStations)
            Case "StationGround"
                GetNearestNStationsByStationGround(BaseList, ApplianceList, IncidentX, IncidentY, iNumToFind, VehicleClass, IncidentTime, CandidateStations)
            Case Else
                topMostMsgBox("GetNearestNStations - allocation method not defined", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End Select
        Dim iAppliance As Long = -1
        If CandidateStations.Count > 0 Then
            ' Work out the route cost of each candidate, dropping those that cannot be reached.
            Dim basesToRemove As New List(Of String)
            For iStation As Integer = 0 To CandidateStations.Count - 1
                Dim CS As CandidateStation = CandidateStations(iStation)
                Select Case gvIncidentAllocationMethod
                    Case "StraightLine", "StationGround"
                        ' Route cost is already set
                    Case "PreCalc"
                        ' PreCalc replaces the straight-line cost with the stored route cost for
                        ' this base, incident and formula. A negative result means no route, and
                        ' the base is removed.
                        CS.RouteCost = GetRouteCostFromSqlite(gvSqliteCommand, CS.BaseId, IncidentNo, GetFormulaIdFromPool(VehicleClass), CS.Distance)
                        If CS.RouteCost < 0 Then
                            basesToRemove.Add(CS.BaseId)
                        End If
                        CandidateStations(iStation) = CS
                    Case Else
                        topMostMsgBox("GetNearestNStations - allocation method not defined", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                End Select
            Next
            ' Removal waits until the cost loop above has finished. In the inner loop, Exit For
            ' must directly follow Remove, because advancing an enumerator after a change throws.
            For Each sRemoveBaseId As String In basesToRemove
                For Each CS As CandidateStation In CandidateStations
                    If CS.BaseId = sRemoveBaseId Then
                        CandidateStations.Remove(CS)
                        Exit For
                    End If
                Next
            Next
            ' The list is re-sorted because PreCalc costs replaced the straight-line order.
            CandidateStations.Sort(AddressOf sortCandidateStations)

            ' For every vehicle type > 0, see if there's a free asset of that type in the pool now.
            If VehicleClass > 0 Then
                Dim reaction As Double = 0
                iAppliance = CheckVehiclePoolForTypeUnallocated(ApplianceList, VehicleClass, IncidentTime, reaction)
                If iAppliance > 0 Then
                    Dim dTarget1 As Double = GetVehicleTarget1TimeFromPool(ApplianceList, iAppliance)
                    If dTarget1 > 0 Then
                        Dim sBaseId As String = ""
                        Dim lVehicleId As Long = -1
                        Dim dRouteCost As Double = 0
                        Dim dDistance As Double = 0
                        GetNearestOfCandidates(CandidateStations, sBaseId, dRouteCost, lVehicleId, dDistance)
                        ' If the nearest candidate is too far beyond the target time, use none of them.
                        If gvUseTimeLimitFactor And dTarget1 > 0 AndAlso dRouteCost > gvTimeLimitFactor * dTarget1 Then
                            CandidateStations.Clear()
                        End If
                    End If
                End If
            End If

        End If

        If CandidateStations.Count > 0 Then
            ' Remove stations with a negative route cost.
            For n = CandidateStations.Count - 1 To 0 Step -1
                Dim CS As CandidateStation = CandidateStations(n)
                If CS.RouteCost < 0 Then
                    CandidateStations.Remove(CS)
                End If
            Next
        End If
    End Sub

    Private Sub GetNearestNStationsByStationGround(ByVal Bases As List(Of BaseLocation), _
                        ByVal VehicleList As List(Of Appliance), _
                        ByVal X As Double, ByVal Y As Double, ByVal N As Integer, _
                        ByVal WithVehicleClass As Integer, ByVal TimeRequired As Double, _
                        ByVal BaseIds As List(Of CandidateStation))

        ' This routine finds the nearest base to the given point for a given vehicle class.
        ' using the StationGround grid.
        ' It returns a list of station IDs and the distance.
        ' We need the list because the caller may not give it to the nearest station or
        ' we may not get a vehicle available at the base or we may not even have a vehicle at the base, at all.

        ' First, get the number of cells from the grid that contain the location of interest.
        ' This is an index into the list of stations.
        Dim iNumToFind As Integer = N
        If gvUseNearestN = False Then iNumToFind = Bases.Count

        ' Find out how many relevant stations, then take those which are closest.
        Dim nFound As Integer = 0
        ' Get a dataset of what is there. (nearest X number etc)
        ' Sort the table, we need the top N.
        Dim SG As DataTable = FindNeighbours(SgOverlayNo, X, Y, "", WithVehicleClass)

        Dim iNoOfRows As Integer = SG.Rows.Count
        If iNoOfRows > 0 Then
            Dim adtv As New DataView(SG)
            adtv.Sort = "Distance"
            For n = 0 To iNoOfRows - 1
                ' Only stations that pass the checks below count towards N. Rejected rows do not
                ' use up a place.
                If nFound = iNumToFind Then
                    ' We have found enough of them.
                    Exit For
                End If

                Dim bcatid As String = adtv.Item(n).Row(0)
                Dim dRouteCost As Double = adtv.Item(n).Row(1)
                Dim bcatX As Double
                Dim bcatY As Double
                Dim bcatreaction As Double
                GetBaseDetailsFromPool(bcatid, bcatX, bcatY, bcatreaction)
                Dim iAppliance As Integer = -1
                Dim reaction As Double = 0     ' Dud value... should not be used here (as the base has no reaction time).
                Dim bOK As Boolean = False

                If WithVehicleClass = 0 Then
                    ' No vehicle class specified, the station distance is the route cost.
                    bOK = True
                End If

                ' For a requested class, the grid cost is replaced by travel time at the class
                ' speed.
                If WithVehicleClass > 0 Then
                    If CheckVehiclePoolForTypeAtBase(VehicleList, WithVehicleClass, bcatid, TimeRequired, iAppliance, reaction) = True Then
                        dRouteCost = GetTimeBetween2PointsAtMph(X, Y, bcatX, bcatY, GetVehicleClassMph(VehicleList, WithVehicleClass))
                        bOK = True
                    End If
                End If

                If WithVehicleClass < 0 Then
                    ' We need to find if there is an ambulance of this class at the base
                    ' but allow for if a vehicle is of the required class or a GP class in both
                    ' the count routine and the other part of the code.
                    Dim nVehicleRequired As Integer = WithVehicleClass * -1
                    Dim nVehiclesinPool As Integer = CountVehiclesAtBase(VehicleList, bcatid, nVehicleRequired, False)
                    Dim nCapacity As Integer = GetBaseCapacityForVehicleClass(bcatid, nVehicleRequired)
                    If nVehiclesinPool < nCapacity Then
                        ' This routine should just check that there is a vehicle slot free.
                        dRouteCost = GetTimeBetween2PointsAtMph(X, Y, bcatX, bcatY, GetVehicleClassMph(VehicleList, nVehicleRequired))
                        bOK = True
                    End If
                End If

                If bOK Then
                    Dim CS As New CandidateStation
                    CS.BaseId = bcatid
                    CS.RouteCost = dRouteCost
                    CS.ApplianceNo = iAppliance
                    ' Here Distance is always the straight-line distance, for every class.
                    ' Reaction is not set on these candidates.
                    CS.Distance = GetDistanceBetween2Points(X, Y, bcatX, bcatY)
                    BaseIds.Add(CS)
                    nFound = nFound + 1
                End If
            Next
        End If
    End Sub

    Private Sub GetBaseXyFromPool(ByVal BaseId As String, ByRef BaseX As Double, ByRef BaseY As Double)

        ' Return the X and Y for the given base. 
        For Each B As BaseLocation In Bases
            ' If the base is not found, BaseX and BaseY keep their incoming values.
            If B.BaseId = BaseId Then
                BaseX = B.BaseX
                BaseY = B.BaseY
                Exit For
            End If
        Next

    End Sub
    Private Function GetBaseFromPool(ByVal BaseId As String) As BaseLocation

        ' Return the given base.
        For Each B As BaseLocation In Bases
            If B.BaseId = BaseId Then
                Return B
            End If
        Next

    End Function

    Private Function GetNearestOfCandidates(ByVal CandidateStationList As List(Of modellingCommonCode.CandidateStation), _
                    ByRef BaseId As String, ByRef RouteCost As Double, ByRef VehicleId As Long, ByRef Distance As Double) As Boolean
        ' Gets the nearest station on route cost from a list of candidate stations
        Dim bOK As Boolean = False
        ' This is a sentinel. A candidate whose cost is 1,000,000 or more is never picked.
        Dim dRouteCost As Double = 1000000 ' should really be VALUE_INFINITY
        Dim bFoundit As Boolean = False
        Dim sBaseId As String = ""
        Dim dBestRouteCost As Double = 0
        Dim lVehicleId As Long = -1
        Dim dDistance As Double = 0

        For Each CS In CandidateStationList
            Dim dMinimiseFigure As Double = CS.RouteCost
            If _includeReactionInClosest Then '#99
                ' With reaction included, the choice minimises route cost plus reaction, but the
                ' RouteCost returned excludes reaction. For example, cost 10 with reaction 5
                ' (total 15) loses to cost 12 with reaction 0.
                dMinimiseFigure = CS.RouteCost + CS.Reaction
            End If
            ' Negative route costs are skipped. On equal figures the earlier candidate in the list
            ' is kept.
            If dMinimiseFigure < dRouteCost And CS.RouteCost >= 0 Then
                dRouteCost = dMinimiseFigure
                dBestRouteCost = CS.RouteCost
                sBaseId = CS.BaseId
                lVehicleId = CS.ApplianceNo
                dDistance = CS.Distance
                bFoundit = True
            End If
        Next

        ' When nothing qualifies, the ByRef outputs keep their incoming values and False is
        ' returned.
        If bFoundit = True Then
            bOK = True
            BaseId = sBaseId
            RouteCost = dBestRouteCost
            VehicleId = lVehicleId
            Distance = dDistance
        End If

        Return bOK

    End Function

#End Region

End Module
