' Holds helpers used while running a vehicle model: pre-run checks on the vehicle pool and the
' request tables, selection of candidate stations for an incident, time and additional-parameter
' tests a vehicle must pass before it is assigned, and plotting of cover moves and unresourced
' requests onto map overlays. The checks (CheckVehiclesHaveFormulaId, HaveNecessaryVehicleClasses)
' show a message and return False so the caller can stop the run. The assignment tests read the
' shared Appliances pool, _additParams and _namedPeriods. The REP N branch of
' passesAdditionalParameters adds entries to _additionalRepNAssignments. The plotting routines
' switch the map's default overlay while they store items and then put the previous value back.
Imports System.Data.OleDb
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

Partial Module modellingCommonCode

    ''' <summary>
    ''' Does nothing when OverlayNo is negative. Otherwise it stores one line item from the covering
    ''' base to the covered base and sets its attributes. Assigned is written twice, as a raw OLE
    ''' date number and as a DateTime. TimeRequired is also held as an OLE date fraction, so
    ''' 0.0104167 days is written as "00:15:00".
    ''' </summary>
    Private Sub plotCoverMove(ByVal OverlayNo As Integer, ByVal fromBaseId As String, ByVal fromBaseX As Double, ByVal fromBaseY As Double, ByVal toBaseId As String, ByVal toBaseX As Double, ByVal toBaseY As Double, ByVal VehicleClassPk As Integer, ByVal DateTimeAssigned As Double, ByVal TimeRequired As Double, ByVal shiftId As Integer, ByVal coverSuppliedAfterMins As Integer)
        If OverlayNo >= 0 Then
            Dim defaultOverlay As Integer = sisLib.sisGetInt(sis, 4, 0, "_nDefaultOverlay&")
            Dim restoreOverlay As Boolean = False
            ' The saved default overlay is put back after the item is stored only if it was
            ' non-negative and differed from the target overlay, so the current default is left
            ' untouched.
            If defaultOverlay >= 0 And Not (defaultOverlay = OverlayNo) Then
                restoreOverlay = True
            End If
            If defaultOverlay <> OverlayNo Then
                sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", OverlayNo)
            End If
            ' The item's attributes are set after the line is stored and are committed by
            ' sisUpdateItem below, so this order must be kept.
            sisLib.sisMoveTo(sis, fromBaseX, fromBaseY, 0)
            sisLib.sisLineTo(sis, toBaseX, toBaseY, 0)
            sisLib.sisStoreAsLine(sis)
            sisLib.sisSetStr(sis, 0, 0, "BaseProvidingCover$", fromBaseId)
            sisLib.sisSetStr(sis, 0, 0, "BaseBeingCovered$", toBaseId)
            sisLib.sisSetStr(sis, 0, 0, "VehicleClass$", GetVehicleClassNameFromPool(VehicleClassPk))
            sisLib.sisSetFlt(sis, 0, 0, "Assigned#", DateTimeAssigned)
            sisLib.sisSetFlt(sis, 0, 0, "TimeRequired#", TimeRequired)
            sisLib.sisSetProperty(sis, 0, 0, "Assigned@", DateTime.FromOADate(DateTimeAssigned))
            sisLib.sisSetStr(sis, 0, 0, "TimeRequired$", String.Format("{0:HH:mm:ss}", DateTime.FromOADate(TimeRequired).ToString("HH:mm:ss")))
            sisLib.sisSetInt(sis, 0, 0, "CoverSuppliedAfterMins&", coverSuppliedAfterMins)
            ' The Shift attribute is written only when the shift id resolves to a name; an unknown
            ' shift leaves it unset.
            Dim shiftName As String = _listOfShifts.TextForNumber(shiftId)
            If shiftName <> "" Then
                sisLib.sisSetStr(sis, 0, 0, "Shift$", shiftName)
            End If
            sisLib.sisUpdateItem(sis)
            If restoreOverlay Then
                sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", defaultOverlay)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for an empty list. VB's Len gives 0 for a Nothing class name, so such entries
    ''' never raise the maximum.
    ''' </summary>
    Private Function GetMaxLenVehicleClass(ByVal al As List(Of Appliance)) As Integer
        Dim maxLen As Integer = 0
        For Each app As Appliance In al
            Dim thisLen As Integer = Len(app.AppClassName)
            If thisLen > maxLen Then
                maxLen = thisLen
            End If
        Next
        Return maxLen
    End Function

    ''' <summary>
    ''' Builds a worksheet name from the day and the vehicle class and cuts it to 31 characters, the
    ''' Excel sheet-name limit. For example, "Monday" shortened with class "Pump" gives "Mon -
    ''' Pump".
    ''' </summary>
    Private Function WorkSheetNamePredictStations(ByVal DayName As String, ByVal ShortenDay As Boolean, ByVal VehicleClassName As String) As String
        Dim sheetName As New StringBuilder()
        If ShortenDay Then
            sheetName.Append(Left(DayName, 3))
        Else
            sheetName.Append(DayName)
        End If
        sheetName.Append(" - ")
        sheetName.Append(VehicleClassName)
        If sheetName.Length <= 31 Then
            Return sheetName.ToString()
        Else
            Return Left(sheetName.ToString(), 31)
        End If
    End Function

    ''' <summary>
    ''' The check runs only when the allocation method is "PreCalc". In every other mode it passes
    ''' at once.
    ''' </summary>
    Private Function CheckVehiclesHaveFormulaId(ByVal applianceList As List(Of Appliance)) As Boolean
        If gvIncidentAllocationMethod <> "PreCalc" Then
            Return True
        End If

        Dim missingClasses As New List(Of String)
        For Each app As Appliance In applianceList
            ' A formula id of 0 marks an appliance with no routing-expression mapping. Each
            ' missing class is listed once, however many appliances share it.
            If app.AppRouteCostDbFormulaId = 0 AndAlso Not Utils.IsInStringList(missingClasses, app.AppClassName) Then
                missingClasses.Add(app.AppClassName)
            End If
        Next

        If missingClasses.Count > 0 Then
            Dim msg As New StringBuilder()
            ' Sorting gives the user an alphabetical list of classes. Returning False after the
            ' audit entry tells the caller to cancel the model.
            missingClasses.Sort()
            msg.Append("There is no mapping to a routing expression for the following vehicle class(es) in the Route Cost database:")
            For Each className As String In missingClasses
                msg.Append(vbCrLf)
                msg.Append("'")
                msg.Append(className)
                msg.Append("'")
            Next
            writeExclamation(msg.ToString(), MessageBoxIcon.Exclamation)
            Globals.AuditFileWriteNoTab("Model cancelled.")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Appends up to N candidate stations for the point (X, Y) to BaseIds, which is not cleared
    ''' first. Two station lists are merged: one for the class vc, and one fetched with the negated
    ''' class, which is requested only when the pool holds vehicles of that type. The result is
    ''' sorted with sortCandidateStations and cut to the limit.
    ''' </summary>
    Private Sub BuildListOfNearestCandidates(ByVal Bases As List(Of BaseLocation), ByVal VehicleList As List(Of Appliance), ByVal X As Double, ByVal Y As Double, ByVal N As Integer, ByVal vc As Integer, ByVal BaseIds As List(Of CandidateStation))
        Dim geoNearest As New List(Of CandidateStation)
        Dim candidates As New List(Of CandidateStation)
        Dim numInPool As Integer = 0
        Dim numOfType As Integer = 0
        CountVehiclesInPoolByType(vc, numInPool, numOfType)
        If numOfType > 0 Then
            GetGeographicallyNearestNStations(Bases, Appliances, X, Y, NearestN, -vc, 0, geoNearest)
        End If
        GetGeographicallyNearestNStations(Bases, Appliances, X, Y, NearestN, vc, -1, candidates)

        ' When gvUseNearestN is off, the limit becomes the number of bases, so every merged
        ' candidate is kept.
        Dim maxCandidates As Integer = N
        If Not gvUseNearestN Then
            maxCandidates = Bases.Count
        End If

        ' Stations from the second list are added only if their BaseId is not already present, so
        ' a base never appears twice.
        For j As Integer = 0 To geoNearest.Count - 1
            Dim baseId As String = geoNearest(j).BaseId
            Dim found As Boolean = False
            For Each cs As CandidateStation In candidates
                If cs.BaseId = baseId Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                candidates.Add(geoNearest(j))
            End If
        Next

        candidates.Sort(AddressOf sortCandidateStations)
        ' The limit is capped at the list size. For example, N = 3 with 5 candidates takes the
        ' first 3 after sorting, while N = 3 with 2 candidates takes both.
        If candidates.Count < maxCandidates Then
            maxCandidates = candidates.Count
        End If
        For k As Integer = 0 To maxCandidates - 1
            BaseIds.Add(candidates(k))
        Next
    End Sub

    ''' <summary>
    ''' Returns False as soon as any enabled limit is broken. Times are in minutes, and AssignTime
    ''' is an OLE date in days. totalTime adds the staff reaction, the shift reaction and the route
    ''' cost, and every limit is tested against it.
    ''' </summary>
    Private Function PassesTimeTests(ByVal IncidentNo As Long, ByVal AssignTime As Double, ByVal RouteCost As Double, ByVal staffReaction As Double, ByVal shiftElementReaction As Double, ByVal LimitByTargetTimeFactor As Boolean, ByVal TargetTime As Double, ByVal LimitByIncidentClassResponse As Boolean, ByVal IncidentClassTarget As Globals.ResponseTarget, ByVal LimitByIncidentLifeRisk As Boolean, ByVal LifeRiskTarget As Globals.ResponseTarget, ByVal InAttendanceTable As String) As Boolean
        Dim totalTime As Double = staffReaction + shiftElementReaction + RouteCost

        ' A TargetTime of zero or less turns off the target-time limit even when
        ' LimitByTargetTimeFactor is set.
        If LimitByTargetTimeFactor And TargetTime > 0 AndAlso totalTime > TargetTime Then
            Return False
        End If

        If LimitByIncidentClassResponse Then
            ' A relative target is measured from the in-attendance time of the earlier response at
            ' PrecedingAbsolutePosition, not from assignment. Minutes are divided by 1440 to turn
            ' them into days. For example, assigned at 10:00 with a total time of 15 minutes, and
            ' a preceding in-attendance time of 10:05 with a 10-minute target, gives an arrival of
            ' 10:15, which is not later than 10:15, so it passes.
            If IncidentClassTarget.IsRelative Then
                Dim inAttendance As DateTime = DateTime.MinValue
                If Globals.GetInAttendanceDateTime(InAttendanceTable, IncidentNo, IncidentClassTarget.PrecedingAbsolutePosition, inAttendance) Then
                    If AssignTime + totalTime / 1440 > inAttendance.ToOADate() + IncidentClassTarget.Target / 1440 Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                If totalTime > IncidentClassTarget.Target Then
                    Return False
                End If
            End If
        End If

        ' The life-risk limit uses the same absolute or relative logic as the incident-class
        ' limit, but with its own target.
        If LimitByIncidentLifeRisk Then
            If LifeRiskTarget.IsRelative Then
                Dim inAttendance As DateTime = DateTime.MinValue
                If Globals.GetInAttendanceDateTime(InAttendanceTable, IncidentNo, LifeRiskTarget.PrecedingAbsolutePosition, inAttendance) Then
                    If AssignTime + totalTime / 1440 > inAttendance.ToOADate() + LifeRiskTarget.Target / 1440 Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                If totalTime > LifeRiskTarget.Target Then
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Does nothing when the table has no records. Otherwise the table is loaded as a temporary
    ''' point overlay and its items are gathered into the "unresourced" list. The items are copied
    ''' with the default overlay set to OverlayNo and tagged with the predicted day and hour. Then
    ''' the temporary overlay and the list are cleared away.
    ''' </summary>
    Private Sub PlotUnresourcedRequests(ByVal tableName As String, ByVal OverlayNo As Integer, ByVal DayName As String, ByVal HourNumber As Integer)
        If Globals.CountRecords(tableName) > 0 Then
            Dim defaultOverlay As Integer = sisLib.sisGetInt(sis, 4, 0, "_nDefaultOverlay&")
            Dim restoreOverlay As Boolean = False
            ' In this routine the old default overlay is put back whenever it was non-negative,
            ' even if it already equalled OverlayNo.
            If defaultOverlay >= 0 Then
                restoreOverlay = True
            End If
            Dim tempOverlay As Integer = Globals.LoadViewPointsOverlay(sis, tableName, "temp", False)
            sisLib.sisCreateListFromOverlay(sis, tempOverlay, "unresourced")
            ' The default overlay must be switched before sisCopyListItems, because the copy runs
            ' under whatever default is in force.
            sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", OverlayNo)
            sisLib.sisCopyListItems(sis, "unresourced")
            sisLib.sisSetListStr(sis, "unresourced", "PredictDay$", DayName)
            sisLib.sisSetListInt(sis, "unresourced", "PredictHour&", HourNumber)
            sisLib.sisRemoveOverlay(sis, tempOverlay)
            sisLib.sisEmptyList(sis, "unresourced")
            If restoreOverlay Then
                sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", defaultOverlay)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A class of 0 returns the first positive formula id found in the pool. Any other value is
    ''' matched by its absolute value, so -5 and 5 find the same class. That appliance's id is
    ''' returned even when it is 0. No match returns 0.
    ''' </summary>
    Private Function GetFormulaIdFromPool(ByVal vclass As Integer) As Integer
        If vclass = 0 Then
            For Each app As Appliance In Appliances
                If app.AppRouteCostDbFormulaId > 0 Then
                    Return app.AppRouteCostDbFormulaId
                End If
            Next
        Else
            For Each app As Appliance In Appliances
                If app.AppClass = Math.Abs(vclass) Then
                    Return app.AppRouteCostDbFormulaId
                End If
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' "**ERROR**" is a marker from checkVehiclesForIncidentTypes meaning the query failed and a
    ''' message was already shown. That case returns False with no second message.
    ''' </summary>
    Private Function HaveNecessaryVehicleClasses(ByVal ApplianceRequestTable As String, ByVal ResourceTable As String) As Boolean
        Dim missingTypes As String = checkVehiclesForIncidentTypes(ApplianceRequestTable, ResourceTable)
        If missingTypes = "" Then
            Return True
        Else
            If missingTypes <> "**ERROR**" Then
                Dim msg As New StringBuilder()
                msg.Append("The Resources table does not contain any vehicles able to respond to the following incident types:")
                msg.Append(vbCrLf)
                msg.Append(missingTypes)
                writeExclamation(msg.ToString(), MessageBoxIcon.Exclamation)
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string when every incident type has at least one suitable vehicle type, or
    ''' a comma-separated list such as "A, B" of those that have none. The shared Access connection
    ''' is created and opened on first use and stays open for later calls.
    ''' </summary>
    Private Function checkVehiclesForIncidentTypes(ByVal ApplianceRequestTable As String, ByVal ResourceTable As String) As String
        Dim missingTypes As New List(Of String)

        If Globals.gvAccessCn Is Nothing Then
            Globals.gvAccessCn = New OleDbConnection()
        End If
        If Globals.gvAccessCn.State = ConnectionState.Closed Then
            Globals.gvAccessCn.ConnectionString = Globals.AccessConString
            Globals.gvAccessCn.Open()
        End If

        Dim sql As String = "SELECT DISTINCT IncidentTypeOriginal FROM " & ApplianceRequestTable
        Dim cmd As New OleDbCommand(sql, Globals.gvAccessCn)
        Dim reader As OleDbDataReader
        Try
            reader = cmd.ExecuteReader()
        Catch ex As Exception
            ' A failed query shows an error box and returns the "**ERROR**" marker that
            ' HaveNecessaryVehicleClasses checks for.
            Globals.topMostMsgBox("Error executing " & sql & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand, Globals.gvMsgBoxTitle & " / PopulateArrayListFromDatabase")
            Return "**ERROR**"
        End Try

        If reader.HasRows Then
            While reader.Read()
                ' Null incident types are skipped, so they can never be reported as missing.
                If Not IsDBNull(reader(0)) Then
                    Dim incidentType As String = reader(0).ToString()
                    Dim suitableTypes As New List(Of Integer)
                    GetListOfSuitableVehicleTypes(incidentType, ResourceTable, suitableTypes)
                    If suitableTypes.Count = 0 Then
                        missingTypes.Add(incidentType)
                    End If
                End If
            End While
        End If
        reader.Close()
        cmd.Dispose()

        If missingTypes.Count = 0 Then
            Return ""
        Else
            Dim needComma As Boolean = False
            Dim result As New StringBuilder()
            For Each incidentType As String In missingTypes
                If needComma Then
                    result.Append(", ")
                End If
                result.Append(incidentType)
                needComma = True
            Next
            Return result.ToString()
        End If
    End Function

    ''' <summary>
    ''' Looks up the vehicle's shift, then asks gvShifts for the reaction time at timeRequired. An
    ''' unknown vehicle leaves the shift id at -1. When timeInShift reports False, the result is 0.
    ''' </summary>
    Private Function getVehicleShiftReactionTime(ByVal vehicleId As Integer, ByVal timeRequired As Double) As Double
        Dim shiftId As Integer = -1
        Dim reactionTime As Double = 0
        For Each app As Appliance In Appliances
            If app.AppId = vehicleId Then
                shiftId = CInt(app.AppShiftId)
                Exit For
            End If
        Next
        If gvShifts.timeInShift(shiftId, timeRequired, reactionTime) Then
            Return reactionTime
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' An empty AppBase marks a vehicle with no base. An empty pool counts as fully allocated and
    ''' returns True.
    ''' </summary>
    Private Function noUnallocatedVehicles() As Boolean
        For Each app As Appliance In Appliances
            If app.AppBase = "" Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' With no list given, the general-purpose classes come from the database. These are classes
    ''' associated with incident type '*' with no accompany rule, qualifier, parameter or named
    ''' period, in SelectionOrder. With a list given, they are the distinct classes of its
    ''' general-purpose appliances, in first-seen order.
    ''' </summary>
    Private Function getListGeneralPurposeVc(Optional ByVal appList As List(Of Appliance) = Nothing) As List(Of Integer)
        Dim vcList As New List(Of Integer)
        If appList Is Nothing Then
            Dim vcArray As New ArrayList()
            Globals.PopulateArrayListFromDatabase(vcArray, "SELECT tblVehicleIncidentAssociation.VehicleClassPk FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk WHERE (((tblVehicleIncidentAssociation.[OriginalIncidentType])='*') AND ((tblVehicleIncidentAssociation.[MustAccompany]) Is Null) AND ((tblVehicleIncidentAssociation.[Qualifier]) Is Null) AND ((tblVehicleIncidentAssociation.[Para1]) Is Null) AND ((tblVehicleIncidentAssociation.[NamedPeriod]) Is Null)) ORDER BY tblVehicleClasses.SelectionOrder")
            For Each vcText As String In vcArray
                vcList.Add(CInt(vcText))
            Next
        Else
            For Each app As Appliance In appList
                If app.AppGeneralPurpose AndAlso Not vcList.Contains(app.AppClass) Then
                    vcList.Add(app.AppClass)
                End If
            Next
        End If
        Return vcList
    End Function

    Private Function getListAppsCurrentlyAssignedToIncident(ByVal appList As List(Of Appliance), ByVal incidentNo As Long, ByVal timeNow As Double) As List(Of Appliance)
        Dim assigned As New List(Of Appliance)
        For Each app As Appliance In appList
            ' The release time must be strictly later than timeNow. A vehicle released exactly now
            ' no longer counts as assigned.
            If app.AppMobilisedToIncidentNo = incidentNo AndAlso app.AppReleased > timeNow Then
                assigned.Add(app)
            End If
        Next
        Return assigned
    End Function

    ''' <summary>
    ''' General-purpose and special-request vehicles always pass. Other vehicles pass only if some
    ''' additional parameter for their class and incident code (or '*') both holds and is in its
    ''' named period. The first such parameter returns True; if none does, the result is False.
    ''' </summary>
    Private Function passesAdditionalParameters(ByVal vehicleId As Integer, ByVal appList As List(Of Appliance), ByVal incidentNo As Long, ByVal incidentCode As String, ByVal timeNow As Double, ByVal baseList As List(Of BaseLocation), ByVal incidentX As Double, ByVal incidentY As Double) As Boolean
        Dim idx As Integer = vehicleInPoolIndex(appList, vehicleId)
        If appList(idx).AppGeneralPurpose Or appList(idx).AppSpecialRequest Then
            Return True
        End If

        For Each para As ClassVehIncPara In _additParams.items
            If para.vcPk = appList(idx).AppClass And (para.incidentCode = incidentCode Or para.incidentCode = "*") Then
                Dim inPeriod As Boolean = False
                Dim passes As Boolean = False

                ' A parameter with no named period applies at any time. Otherwise timeNow must
                ' fall inside the named period.
                If para.namedPeriod = "" Then
                    inPeriod = True
                Else
                    Dim periodName As String = ""
                    If _namedPeriods.dateTimeInPeriod(para.namedPeriod, DateTime.FromOADate(timeNow), periodName) Then
                        inPeriod = True
                    End If
                End If

                ' A mustAccompany of 0 puts no accompany rule on the parameter, so it passes
                ' whenever it is in period.
                If para.mustAccompany <> 0 Then
                    If inPeriod Then
                        If para.qualifier.ToUpper() = "REP N" Then
                            ' REP N with a value of 1 needs no extra vehicles and passes at once.
                            Dim repN As Integer = CInt(para.para1)
                            If repN = 1 Then
                                passes = True
                            Else
                                Dim nearest As New List(Of CandidateStation)
                                GetNearestNStations(baseList, appList, CInt(incidentNo), incidentX, incidentY, repN, appList(idx).AppClass, timeNow, nearest)
                                ' VB array bounds are upper indexes, so each array has repN + 1
                                ' slots. Only indexes 0 to repN - 1 are filled by the loop below.
                                Dim vehIds(repN) As Long
                                Dim routeCosts(repN) As Double
                                Dim distances(repN) As Double
                                Dim lastIdx As Integer = -1

                                ' The loop walks the nearest stations in their returned order and
                                ' takes the vehicle ids countVehiclesAtBaseInUse lists for each
                                ' base. It stops once repN vehicles are recorded, and each vehicle
                                ' carries its station's route cost and distance.
                                For Each cs As CandidateStation In nearest
                                    Dim vehCount As Integer = 0
                                    Dim inUseCount As Integer = 0
                                    Dim freeCount As Integer = 0
                                    Dim vehiclesAtBase As New List(Of Long)
                                    countVehiclesAtBaseInUse(appList, cs.BaseId, appList(idx).AppClass, timeNow, vehCount, inUseCount, freeCount, vehiclesAtBase)
                                    For Each vid As Long In vehiclesAtBase
                                        If lastIdx + 1 >= repN Then
                                            Exit For
                                        End If
                                        lastIdx += 1
                                        vehIds(lastIdx) = vid
                                        routeCosts(lastIdx) = cs.RouteCost
                                        distances(lastIdx) = cs.Distance
                                    Next
                                Next

                                ' If fewer than repN vehicles were found, passes stays False for
                                ' this parameter.
                                If lastIdx + 1 >= repN Then
                                    Dim found As Boolean = False
                                    Dim bestCost As Double = 0
                                    ' The value -1 means "any general-purpose class". For that
                                    ' case, the cheapest route cost is taken from the nearest
                                    ' station of each such class. Any other value names one class
                                    ' to accompany.
                                    If para.mustAccompany = -1 Then
                                        Dim gpClasses As List(Of Integer) = getListGeneralPurposeVc(appList)
                                        For Each gpVc As Integer In gpClasses
                                            Dim gpNearest As New List(Of CandidateStation)
                                            GetNearestNStations(baseList, appList, CInt(incidentNo), incidentX, incidentY, 1, gpVc, timeNow, gpNearest)
                                            If gpNearest.Count > 0 Then
                                                If Not found Then
                                                    bestCost = gpNearest(0).RouteCost
                                                    found = True
                                                ElseIf bestCost > gpNearest(0).RouteCost Then
                                                    bestCost = gpNearest(0).RouteCost
                                                End If
                                            End If
                                        Next
                                    Else
                                        Dim accNearest As New List(Of CandidateStation)
                                        GetNearestNStations(baseList, appList, CInt(incidentNo), incidentX, incidentY, 1, para.mustAccompany, timeNow, accNearest)
                                        If accNearest.Count > 0 Then
                                            bestCost = accNearest(0).RouteCost
                                            found = True
                                        End If
                                    End If

                                    If found Then
                                        Dim allWithin As Boolean = True
                                        ' Every recorded route cost must be no greater than the
                                        ' accompanying vehicle's cost. For example, costs 6 and 8
                                        ' against a best cost of 7 fail, because 8 is greater.
                                        For Each cost As Double In routeCosts
                                            If cost > bestCost Then
                                                allWithin = False
                                            End If
                                        Next
                                        If allWithin Then
                                            passes = True
                                            ' Entries 1 to repN - 1 are added to
                                            ' _additionalRepNAssignments as a side effect of this
                                            ' test. Each one carries its base, route cost, shift
                                            ' reaction time and distance.
                                            For j As Integer = 1 To repN - 1
                                                Dim assignment As New additionalAssigment(CInt(vehIds(j)), getBaseIdFromAppId(appList, CInt(vehIds(j))), routeCosts(j), getVehicleShiftReactionTime(CInt(vehIds(j)), timeNow), distances(j))
                                                _additionalRepNAssignments.Add(assignment)
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' For the other qualifiers, only vehicles already assigned to this
                            ' incident and not yet released are counted as accompanying. With none
                            ' of them, the parameter fails.
                            Dim assigned As List(Of Appliance) = getListAppsCurrentlyAssignedToIncident(appList, incidentNo, timeNow)
                            If assigned.Count > 0 Then
                                Dim accompanyCount As Integer = 0
                                For Each app As Appliance In assigned
                                    If para.mustAccompany = -1 Then
                                        If app.AppGeneralPurpose Then
                                            accompanyCount += 1
                                        End If
                                    ElseIf app.AppClass = para.mustAccompany Then
                                        accompanyCount += 1
                                    End If
                                Next

                                If accompanyCount > 0 Then
                                    Select Case para.qualifier.ToUpper()
                                        Case "MIN"
                                            ' MIN passes when at least para1 accompanying vehicles
                                            ' are assigned.
                                            If accompanyCount >= CInt(para.para1) Then
                                                passes = True
                                            End If
                                        Case "RATIO"
                                            Dim sameClassCount As Integer = 0
                                            For Each app As Appliance In assigned
                                                If app.AppClass = appList(idx).AppClass Then
                                                    sameClassCount += 1
                                                End If
                                            Next
                                            ' RATIO uses integer division. For example, 5
                                            ' accompanying vehicles with para1 = 2 allow 2 of this
                                            ' class, so the vehicle passes only while fewer than 2
                                            ' of its class are assigned.
                                            Dim allowed As Integer = accompanyCount \ CInt(para.para1)
                                            If sameClassCount < allowed Then
                                                passes = True
                                            End If
                                        Case Else
                                            ' An unknown qualifier is reported and rejects the
                                            ' vehicle at once, and no later parameters are
                                            ' checked.
                                            writeExclamation(String.Format("Qualifier '{0}' not recognised - Bad value in tblVehicleIncidentAssociation", para.qualifier), MessageBoxIcon.Hand)
                                            Return False
                                    End Select
                                End If
                            End If
                        End If
                    End If
                Else
                    passes = True
                End If

                ' A parameter that passes but is out of period does not end the loop, so later
                ' parameters can still succeed.
                If passes And inPeriod Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

#Region "Rep N additional assignments"

#End Region

#Region "Supplying Cover"

    ''' <summary>
    ''' Cover is never supplied without a cover request table or without at least one base whose
    ''' supplyCoverAfter is zero or more. When every general-purpose vehicle has a base, the
    ''' conditions are met.
    ''' </summary>
    Private Function coverConditionsMet(ByVal appList As List(Of Appliance), ByVal baseList As List(Of BaseLocation)) As Boolean
        If _coverRequestTable = "" Then
            Return False
        End If

        Dim anyCoverBase As Boolean = False
        For Each b As BaseLocation In baseList
            If b.supplyCoverAfter >= 0 Then
                anyCoverBase = True
            End If
        Next
        If Not anyCoverBase Then
            Return False
        End If

        Dim unallocatedGp As Boolean = False
        For Each app As Appliance In appList
            If app.AppGeneralPurpose AndAlso app.AppBase = "" Then
                unallocatedGp = True
                Exit For
            End If
        Next
        If Not unallocatedGp Then
            Return True
        End If

        ' When a general-purpose vehicle is still without a base, cover is held back if any base
        ' has room for any general-purpose class, because that vehicle could still be placed. With
        ' no general-purpose classes at all, the result is False.
        Dim gpClasses As List(Of Integer) = getListGeneralPurposeVc(appList)
        If gpClasses.Count = 0 Then
            Return False
        End If
        For Each vc As Integer In gpClasses
            For Each b As BaseLocation In baseList
                If BaseHasCapacityForVC(b, vc) Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function

#End Region

End Module
