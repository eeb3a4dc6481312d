' Decides which appliances answer an incident and records the result, for a simulation that
' measures times as fractional days. MakeTheAssignment handles the primary vehicle and any queued
' extra vehicles in _additionalRepNAssignments. For each one it plots the vehicle and passes it to
' MakeTheAssignment_internal, which finds a backup crew vehicle, works out the mobilise, attend
' and release times and writes a row to the output table. It then asks for cover at bases that
' were left empty, and clears the queue. countVehiclesAtBaseInUse counts a base's vehicles by
' state, and SetUpViewPointsOverlayWithContainerFormula builds the map overlay that shows output
' rows as points.
Imports System.Data.SqlClient
Imports System.Math

Partial Module modellingCommonCode

#Region "SnapShotBases"
    ''' <summary>
    ''' Sorts one base's matching appliances into three counts at TimeRequired, and adds the ids of
    ''' the available ones to listAvailable when it is given. An appliance is in use if its release
    ''' time is not yet before TimeRequired. Otherwise it is available or not available depending on
    ''' whether TimeRequired falls inside its shift.
    ''' </summary>
    Private Sub countVehiclesAtBaseInUse(ByVal appList As List(Of Appliance), _
                                         ByVal BaseId As String, _
                                         ByVal VehicleClass As Integer, _
                                         ByVal TimeRequired As Double, _
                                         ByRef inUse As Integer, _
                                         ByRef available As Integer, _
                                         ByRef notAvailable As Integer, _
                                         ByVal listAvailable As List(Of Long))
        ' The counts are ByRef outputs, so they are reset here and never added to the caller's
        ' earlier values.
        inUse = 0
        available = 0
        notAvailable = 0
        For Each anApp As Appliance In appList
            ' And binds tighter than Or, so this matches an exact class, or any general-purpose
            ' appliance when VehicleClass is -1.
            If anApp.AppBase = BaseId AndAlso (anApp.AppClass = VehicleClass Or VehicleClass = -1 And anApp.AppGeneralPurpose) Then
                ' A release time equal to TimeRequired still counts as in use, because the
                ' comparison is strict.
                If anApp.AppReleased < TimeRequired Then
                    ' gvCompatOldShiftSystems picks the older start/end shift check over the
                    ' shift-table lookup, and both branches count the same way.
                    If gvCompatOldShiftSystems Then
                        If CheckDayTimeInShift(anApp.AppShiftStart, anApp.AppShiftEnd, TimeRequired) Then
                            available += 1
                            If Not IsNothing(listAvailable) Then
                                listAvailable.Add(anApp.AppId)
                            End If
                        Else
                            notAvailable += 1
                        End If
                    Else
                        ' remainingShift only receives an output from timeInShift, and its value
                        ' is not used here.
                        Dim remainingShift As Double = -1
                        If gvShifts.timeInShift(anApp.AppShiftId, TimeRequired, remainingShift) Then
                            available += 1
                            If Not IsNothing(listAvailable) Then
                                listAvailable.Add(anApp.AppId)
                            End If
                        Else
                            notAvailable += 1
                        End If
                    End If
                Else
                    inUse += 1
                End If
            End If
        Next
    End Sub
#End Region
    '
#Region "Assignment"

    ''' <summary>
    ''' The order of steps matters. Every vehicle's release time is set in the pool before the cover
    ''' check runs, so the vehicles just sent out count as busy when it decides whether a base is
    ''' empty.
    ''' </summary>
    Private Sub MakeTheAssignment(ByVal ApplianceList As List(Of Appliance), _
                                  ByVal baseList As List(Of BaseLocation), _
                                  ByVal VehicleId As Long, _
                                  ByVal BaseId As String, _
                                  ByVal JourneyTime As Double, _
                                  ByVal IncidentNo As Long, _
                                  ByVal IncidentTime As Double, _
                                  ByVal TimeAtCall As Double, _
                                  ByVal OutputTable As String, _
                                  ByVal Delay As Double, _
                                  ByVal IncidentLifeRisk As String, _
                                  ByVal IncidentType As String, _
                                  ByVal shiftReaction As Double, _
                                  ByVal incidentX As Double, _
                                  ByVal incidentY As Double, _
                                  ByVal vehicleClassPk As Integer, _
                                  ByVal distance As Double)
        ' The flag tells PlotAssignment that the primary vehicle is part of a multi-vehicle
        ' response, which is true only when extra vehicles are queued.
        PlotAssignment(PlotOverlay, BaseId, incidentX, incidentY, IncidentNo, IncidentType, _
                       vehicleClassPk, IncidentTime, TimeAtCall, ApplianceList(vehicleInPoolIndex(ApplianceList, VehicleId)).AppShiftId, _
                       _additionalRepNAssignments.Count > 0, VehicleId)
        MakeTheAssignment_internal(ApplianceList, VehicleId, BaseId, JourneyTime, IncidentNo, IncidentTime, TimeAtCall, OutputTable, Delay, _
                                   IncidentLifeRisk, IncidentType, shiftReaction, _additionalRepNAssignments.Count > 0, distance)
        ' Extra vehicles use their own base, journey time, shift reaction and distance, but share
        ' the incident's delay, time at call and output table, and are always flagged as
        ' additional.
        For Each additional As additionalAssigment In _additionalRepNAssignments
            PlotAssignment(PlotOverlay, additional.baseId, incidentX, incidentY, IncidentNo, IncidentType, _
                           vehicleClassPk, IncidentTime, TimeAtCall, ApplianceList(vehicleInPoolIndex(ApplianceList, additional.vehicleId)).AppShiftId, True, additional.vehicleId)
            MakeTheAssignment_internal(ApplianceList, additional.vehicleId, additional.baseId, additional.journeyTime, IncidentNo, IncidentTime, TimeAtCall, OutputTable, Delay, _
                                       IncidentLifeRisk, IncidentType, additional.shiftReaction, True, additional.Distance)
        Next

        ' Each base is checked once, even if several assigned vehicles came from it, because
        ' assignedBases skips duplicates.
        If coverConditionsMet(ApplianceList, baseList) Then
            Dim assignedBases As New List(Of String)
            assignedBases.Add(BaseId)
            For Each additional As additionalAssigment In _additionalRepNAssignments
                If Not assignedBases.Contains(additional.baseId) Then
                    assignedBases.Add(additional.baseId)
                End If
            Next
            For Each assignedBase As String In assignedBases
                Dim aBase As BaseLocation = baseFromList(baseList, assignedBase)
                ' A negative supplyCoverAfter turns cover off for that base. A value of 0 sends
                ' cover at once, and a positive value queues a cover request with that value
                ' passed to coverReqAddSet.
                If aBase.supplyCoverAfter >= 0 Then
                    Dim vehicleId_Dummy As Long = 0
                    Dim time_Dummy As Double = 0
                    ' Cover is only needed when the pool check, called with -1 as the type, finds
                    ' no vehicle at the base at the incident time. The vehicle id and time outputs
                    ' are thrown away.
                    If Not CheckVehiclePoolForTypeAtBase(ApplianceList, -1, aBase.BaseId, IncidentTime, vehicleId_Dummy, time_Dummy) Then
                        If aBase.supplyCoverAfter = 0 Then
                            sendCoverAppliance(ApplianceList, baseList, aBase.BaseId, aBase.BaseX, aBase.BaseY, IncidentTime, 0)
                        Else
                            coverReqAddSet(IncidentTime, aBase.BaseId, aBase.BaseX, aBase.BaseY, aBase.supplyCoverAfter)
                        End If
                    End If
                End If
            Next
        End If
        ' The queue is module-level state, so it must be cleared here or the next incident would
        ' resend these extra vehicles.
        _additionalRepNAssignments.Clear()

    End Sub

    'This has been added here rather than in the RepNStatic module as it relies so heavily on this module.
    'It would annoy me no end that these modules have global visibility of module level variables.
    'A good restructuring job would put these lines in there own module.
    Private Sub MakeTheAssignment_internal(ByVal ApplianceList As List(Of Appliance), _
                                           ByVal VehicleId As Long, _
                                           ByVal BaseId As String, _
                                           ByVal JourneyTime As Double, _
                                           ByVal IncidentNo As Long, _
                                           ByVal IncidentTime As Double, _
                                           ByVal TimeAtCall As Double, _
                                           ByVal OutputTable As String, _
                                           ByVal Delay As Double, _
                                           ByVal IncidentLifeRisk As String, _
                                           ByVal IncidentType As String, _
                                           ByVal shiftReaction As Double, _
                                           ByVal IsAdditional As Boolean, _
                                           ByVal distance As Double)
        ' All of these are OLE Automation dates in fractional days, which is why FromOADate is
        ' used to turn them into dates further down.
        Dim VehicleAssigned, VehicleAdded, VehicleMobilised, VehicleInAttendance, VehicleReleased As Double
        Dim DelayInDays As Double
        Dim TheSql As String

        ' Delay is in days. It stays separate from DelayInDays because the last backup search adds
        ' the backup's own delay on top of it.
        DelayInDays = Delay

        AssignVehicleInPoolToBase(ApplianceList, VehicleId, BaseId, False)

        'If the vehicle is Dual Staffed, then
        '1) look up the vehicle type of the appliance and find a matching appliance at the base

        Dim backupId As Long = -1
        ' A dual-staffed vehicle needs a backup vehicle to crew it. Up to four searches run in
        ' turn, and each runs only while backupId is still -1: the vehicle's own base, then an
        ' unallocated vehicle moved to the home base, then the geographically nearest station,
        ' then the next available vehicle anywhere.
        If vehicleInPoolDualStaffed(ApplianceList, VehicleId) Then
            'Select first choose first appliance from first base which is just the main home.
            Dim vehicleIndex As Integer = vehicleInPoolIndex(ApplianceList, VehicleId)
            ' 99999.99 is a starting value bigger than any real time, so the first vehicle found
            ' always wins. Among the types listed in AppResourcedBy, the one with the smallest
            ' returned time is kept.
            Dim minTime As Double = 99999.99
            For Each vehicleType As Integer In ApplianceList(vehicleIndex).AppResourcedBy
                Dim v As Long = 0
                Dim aTime As Double = 0.0
                If CheckVehiclePoolForTypeAtBase(ApplianceList, vehicleType, ApplianceList(vehicleIndex).AppBase, IncidentTime, v, aTime) _
                        AndAlso aTime < minTime Then
                    minTime = aTime
                    backupId = v
                End If
            Next
            If backupId = -1 Then
                ' Here only types the home base has room for are tried. The first unallocated
                ' vehicle found is assigned to BaseId and the search stops, with no attempt to
                ' find a better one.
                Dim homeBase As BaseLocation = GetBaseFromPool(BaseId)
                For Each vehicleType As Integer In ApplianceList(vehicleIndex).AppResourcedBy
                    If BaseHasCapacityForVC(homeBase, vehicleType) Then
                        Dim aTime As Double = 0.0
                        Dim v As Long = CheckVehiclePoolForTypeUnallocated(ApplianceList, vehicleType, IncidentTime, aTime)
                        If v <> -1 Then 'There is a vehicle which is avalable to be preassigned.
                            AssignVehicleInPoolToBase(ApplianceList, v, BaseId, False) 'This is now quite late the more approriate place to do this is at the start of the day.
                            backupId = v
                            Exit For
                        End If
                        'No vehicle that can be preassigned.
                    End If
                Next
            End If
            If backupId = -1 Then
                Dim candidates As New List(Of CandidateStation)
                Dim minDistance As Double = 999999.99
                For Each vehicleType As Integer In ApplianceList(vehicleIndex).AppResourcedBy
                    Dim candidateBase As String = ""
                    Dim v As Long = 0
                    Dim aDistance As Double = 0.0
                    Dim aTime As Double = 0.0
                    ' The search starts from the vehicle's base coordinates and covers every base
                    ' in Bases. Among the resourcing types, the candidate with the smallest
                    ' distance wins.
                    GetGeographicallyNearestNStations(Bases, ApplianceList, ApplianceList(vehicleIndex).AppBaseX, ApplianceList(vehicleIndex).AppBaseY, Bases.Count, vehicleType, IncidentTime, candidates)
                    If GetNearestOfCandidates(candidates, candidateBase, aDistance, v, aTime) AndAlso aDistance < minDistance Then
                        minDistance = aDistance
                        backupId = v
                    End If
                Next
            End If
            If backupId = -1 Then
                ' The last search needs the incident's easting and northing, read from
                ' tblIncidents. It keeps the vehicle with the smallest delay.
                Dim incidentLocation As List(Of String) = readSingleRecordFromDatabase("tblIncidents", "easting, northing", String.Format("IncidentNo={0}", IncidentNo), True)
                Dim realMinDelay As Double = 999999.99
                For Each vehicleType As Integer In ApplianceList(vehicleIndex).AppResourcedBy
                    Dim destinationBase As String = ""
                    Dim aJourneyTime As Double = 0.0
                    Dim aDistance As Double = 0.0
                    Dim aDelay As Double = 0.0
                    Dim aReaction As Double = 0.0
                    Dim aClass As Double = 0.0
                    Dim v As Long = GetNextAvailableVehicle(ApplianceList, IncidentTime, vehicleType, CDbl(incidentLocation(0)), CDbl(incidentLocation(1)), _
                                                            destinationBase, aJourneyTime, aDistance, aDelay, aReaction, aClass)
                    If v <> -1 AndAlso aDelay < realMinDelay Then
                        realMinDelay = aDelay
                        backupId = v
                        ' If the backup can only arrive later, its delay is added to the incident
                        ' delay. That pushes back mobilisation and increases WaitInMinutes.
                        DelayInDays = Delay + aDelay
                    End If
                Next
            End If
        End If

        VehicleAssigned = IncidentTime
        'Add the charge time to the time to release the vehicle
        VehicleAdded = 0.0
        ' The reaction time comes from the backup vehicle when there is one, because its crew sets
        ' how fast the vehicle can go. If no reaction time is found, a warning is shown and
        ' VehicleAdded stays 0.
        If backupId = -1 Then
            If GetVehicleReactionTimeFromPool(ApplianceList, VehicleId, VehicleAdded) = False Then
                writeExclamation("No Reaction Time set for appliance", MessageBoxIcon.Error)
            End If
        Else
            If GetVehicleReactionTimeFromPool(ApplianceList, backupId, VehicleAdded) = False Then
                writeExclamation("No Reaction Time set for appliance", MessageBoxIcon.Error)
            End If

        End If
        ' Reaction and shift reaction are in minutes and are turned into days below. For example,
        ' 2 min plus 1 min gives 3/1440, about 0.002083 days.
        VehicleAdded += shiftReaction

        'Convert to Fractional days
        VehicleAdded = VehicleAdded / 1440
        ' Example: IncidentTime 45000.5 (noon), reaction 0.002083 and no delay gives Mobilised
        ' 45000.502083. An 8-minute journey adds 0.005556, so InAttendance is 45000.507639.
        ' TimeAtCall is added as it is, already in days, so 0.041667 (one hour) gives Released
        ' 45000.549306.
        VehicleMobilised = VehicleAssigned + VehicleAdded + DelayInDays
        VehicleInAttendance = VehicleMobilised + JourneyTime / 1440
        VehicleReleased = VehicleInAttendance + TimeAtCall

        ' An empty OutputTable skips the database write, but the pool release times below are
        ' still set.
        If OutputTable <> "" Then

            'Commit the event to the timetable for replication day
            Dim sqlBuilder As New Text.StringBuilder
            sqlBuilder.Append("INSERT INTO ")
            sqlBuilder.Append(OutputTable)
            sqlBuilder.Append(" (IncidentNo, VehicleId, Assigned, Mobilised, InAttendance, Released, AssignedDate, AssignedTime, ReleasedDate, ReleasedTime, AssignedDayOfWeek, ReleasedDayOfWeek, WaitInMinutes, LifeRiskCategory, IncidentTypeOriginal, DualStaffedBy, RepN ")
            ' The Distance column and its value are both added only when distance > 0, and the two
            ' tests must stay paired so the columns match the values.
            If distance > 0 Then
                sqlBuilder.Append(", Distance")
            End If
            sqlBuilder.Append(" ) VALUES (")
            sqlBuilder.Append(CStr(IncidentNo))
            sqlBuilder.Append(", '")
            ' VehicleId is written as a quoted text value, not as a number.
            sqlBuilder.Append(CStr(VehicleId))
            sqlBuilder.Append("', ")
            sqlBuilder.Append(VehicleAssigned)
            sqlBuilder.Append(", ")
            sqlBuilder.Append(VehicleMobilised)
            sqlBuilder.Append(", ")
            sqlBuilder.Append(VehicleInAttendance)
            sqlBuilder.Append(", ")
            sqlBuilder.Append(VehicleReleased)
            sqlBuilder.Append(", ")
            ' Int splits an OA date into its whole day and the fraction of that day. For example,
            ' 45000.5 becomes AssignedDate 45000 and AssignedTime 0.5.
            sqlBuilder.Append(Int(VehicleAssigned))
            sqlBuilder.Append(", ")
            sqlBuilder.Append(VehicleAssigned - Int(VehicleAssigned))
            sqlBuilder.Append(", ")
            sqlBuilder.Append(Int(VehicleReleased))
            sqlBuilder.Append(", ")
            sqlBuilder.Append(VehicleReleased - Int(VehicleReleased))
            sqlBuilder.Append(", '")
            ' Weekday and WeekdayName both use Sunday as the first day, so the number and the name
            ' agree, and the full day name is stored.
            sqlBuilder.Append(WeekdayName(Weekday(DateTime.FromOADate(VehicleAssigned), FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday))
            sqlBuilder.Append("', '")
            sqlBuilder.Append(WeekdayName(Weekday(DateTime.FromOADate(VehicleReleased), FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday))
            sqlBuilder.Append("', ")
            ' Days converted to minutes. A delay of 0.0125 days is written as 18.
            sqlBuilder.Append(DelayInDays * 24 * 60)
            sqlBuilder.Append(", '")
            ' Single quotes are doubled so free text cannot end the SQL string literal early.
            sqlBuilder.Append(Replace(IncidentLifeRisk, "'", "''"))
            sqlBuilder.Append("', '")
            sqlBuilder.Append(Replace(IncidentType, "'", "''"))
            sqlBuilder.Append("'")
            sqlBuilder.Append(",")
            ' DualStaffedBy holds the backup vehicle id, or NULL when no backup was used.
            If backupId = -1 Then
                sqlBuilder.Append("NULL")
            Else
                sqlBuilder.Append(CStr(backupId))
            End If
            ' RepN is -1 for an extra vehicle in a multi-vehicle response and NULL for the primary
            ' vehicle.
            If IsAdditional Then
                sqlBuilder.Append(",-1")
            Else
                sqlBuilder.Append(",NULL")
            End If
            If distance > 0 Then
                sqlBuilder.AppendFormat(", {0}", distance)
            End If
            sqlBuilder.Append(")")
            TheSql = sqlBuilder.ToString
            ExecuteSql(TheSql, True, 0)
        End If

        'Remove the assigned appliance from the pool of available vehicles
        SetVehicleReleaseTimeInPool(ApplianceList, VehicleId, VehicleReleased, IncidentNo)

        'And the dual staffing appliance if it exists.
        'Terminate the dual staffing appliance if there is one.
        If backupId <> -1 Then
            ' The backup is tied up until the same release time. It is given -1 in place of an
            ' incident number, which sets it apart from the vehicle that actually attended.
            SetVehicleReleaseTimeInPool(ApplianceList, backupId, VehicleReleased, -1)
        End If

        ' The audit line shows the assigned and released times as dates, for tracing a run.
        If OutputTraceToAuditFile = True Then
            Dim audit As New Text.StringBuilder
            audit.Append("Base:")
            audit.Append(BaseId)
            audit.Append(", ")
            audit.Append("Vehicle:")
            audit.Append(VehicleId)
            audit.Append(", ")
            audit.Append("IncidentNo:")
            audit.Append(CStr(IncidentNo))
            audit.Append(", ")
            audit.Append("Assigned:")
            audit.Append(DateTime.FromOADate(VehicleAssigned))
            audit.Append(", ")
            audit.Append("Released:")
            audit.Append(DateTime.FromOADate(VehicleReleased))

            AuditFileWrite(audit.ToString, False)
        End If

        If _logAssignment Then
            Dim sb As New Text.StringBuilder
            ' The last field formats the span from incident to release as a time of day. Only
            ' hours, minutes and seconds show, so a span of a day or more wraps around.
            sb.AppendFormat("{1}{0}{2}{0}{3}{0}{4}{0}{5:HH:mm:ss}", vbTab, VehicleId, ApplianceList(vehicleInPoolIndex(ApplianceList, VehicleId)).AppClassName, BaseId, "MOBILISING", DateTime.FromOADate(VehicleReleased - IncidentTime))
            AuditFileWriteNoTab(sb.ToString)
        End If

    End Sub

#End Region

#Region "OverlayCreation"

    ''' <summary>
    ''' Adds a point overlay over the rows of WorkingView and, when asked, a schema column that
    ''' looks up each point's containing polygon. It returns the new overlay's index, or -1 if the
    ''' recordset or overlay could not be created.
    ''' </summary>
    Private Function SetUpViewPointsOverlayWithContainerFormula(ByVal WorkingView As String, _
                                                                ByVal PolygonOverlay As String, _
                                                                ByVal StationProperty As String) As Integer
        ' The failure value -1 is set first, so each early Exit Function returns it.
        SetUpViewPointsOverlayWithContainerFormula = -1
        'a primary overlay in the working view to allow direct access of the station data from the output
        Dim formulaText As New System.Text.StringBuilder
        ' Builds a formula of the form FindContainer("PolygonOverlay").StationProperty, which
        ' reads a property of the polygon that holds each point.
        formulaText.Append("FindContainer(""")
        formulaText.Append(PolygonOverlay)
        formulaText.Append(""").")
        formulaText.Append(StationProperty)

        ' The current overlay count is read before the overlay is created and is used as the new
        ' overlay's index.
        Dim ViewPointsOverlay As Integer = sisLib.sisGetInt(sis, 4, 0, "_nOverlay&")

        Dim OverlayDatasetTableList As String
        ' The table is repeated once per field, ten times, because the table list, field list and
        ' schema list are matched up by position.
        OverlayDatasetTableList = WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView & _
                                  "," & WorkingView

        Dim OverlayDatasetFields As String

        OverlayDatasetFields = "RecordId,IncidentNo,Easting,Northing,IncidentTypeOriginal,VehicleClassPk,Assigned,Mobilised,InAttendance,Released"

        Dim OverlayDatasetSchema As String
        ' Each schema entry carries a type suffix and lines up with the field at the same
        ' position.
        OverlayDatasetSchema = "Record&,IncidentNo$,X#,Y#,IncType$,VehicleClass&,Assigned@,Mobilised@,InAttendance@,Released@"
        ' The life-risk field adds an eleventh entry to all three lists together, so they stay the
        ' same length.
        If gvCompatHasLifeRisk Then
            OverlayDatasetTableList = OverlayDatasetTableList & "," & WorkingView
            OverlayDatasetFields = OverlayDatasetFields & ",LifeRiskCategory"
            OverlayDatasetSchema = OverlayDatasetSchema & ",LifeRiskCategory$"
        End If
        If sisLib.sisDefineRecordset(sis, _
                                      "SisRs", _
                                      "ADO;" & AccessConString, _
                                      OverlayDatasetTableList, _
                                      OverlayDatasetFields, _
                                      OverlayDatasetSchema, _
                                      "") = False Then
            ' The cursor is reset before the early exit.
            Cursor.Current = Cursors.Default
            Exit Function
        End If

        'Create a DB point overlay bound to the database first table
        'Will work off record, with other info pulled in as joins.
        If sisLib.sisCreateDbPointOverlay(sis, _
                                          ViewPointsOverlay, _
                                          gvCrs, _
                                          "SisRs", _
                                          "Point", _
                                          2, _
                                          3, -1, -1, -1, -1, 2000000.0) = False Then
            Cursor.Current = Cursors.Default
            Exit Function
        End If

        ' The overlay is named after the view, and its dataset is refreshed so the points show the
        ' current rows.
        sisLib.sisSetStr(sis, 5, ViewPointsOverlay, "_name$", WorkingView)
        sisLib.sisRefreshDataset(sis, sisLib.sisGetInt(sis, 5, ViewPointsOverlay, "_nDataset&"))

        ' The container column is added only when both the polygon overlay and the property are
        ' given, since the formula needs both.
        If StationProperty <> "" And PolygonOverlay <> "" Then
            sisLib.sisGetOverlaySchema(sis, ViewPointsOverlay, "IAS_schema")
            sisLib.sisLoadSchema(sis, "IAS_schema")
            ' The current column count is the index just past the last column, so the formula
            ' column is added at the end. Its position is kept in _containerSchemaColumn for later
            ' use.
            _containerSchemaColumn = sis.GetInt(11, _
                                                0, "_nColumns&")
            sisLib.sisInsertSchemaColumn(sis, _
                                         formulaText.ToString, _
                                         _containerSchemaColumn)
            sisLib.sisSetStr(sis, _
                             12, _
                             _containerSchemaColumn, _
                             "_description$", "Container")
            ' The edited schema must be stored and then set back on the overlay, or the new column
            ' would not reach the overlay.
            sisLib.sisStoreSchema(sis, "IAS_schema")
            sisLib.sisSetOverlaySchema(sis, ViewPointsOverlay, "IAS_schema")
        End If

        SetUpViewPointsOverlayWithContainerFormula = ViewPointsOverlay

    End Function

#End Region

End Module
