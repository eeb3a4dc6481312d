' Simulates cover moves, where a general-purpose appliance is sent from the nearest suitable
' station to fill a station that another appliance has left, and supplies shared helpers and data
' types for the modelling run. Cover requests are queued as rows in a temporary Access table:
' coverReqSetUp creates it, coverReqAddSet queues a SET row, and coverReqProcessRequests reads
' every row due by the current simulated time. That method hands SET rows to sendCoverAppliance
' and clears the moved flag for UNSET rows. sendCoverAppliance picks the vehicle, marks the move,
' writes ASSIGNED, RELEASED or NONE AVAILABLE rows to the cover events table and queues the
' matching UNSET. An empty _coverRequestTable name turns the whole cover feature off. Times are
' doubles in days (the OLE Automation date form), so one minute is 1/1440.
Option Explicit On

Imports System.Text
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.SIS.GisLink.Library.MapModeller

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports Talbenor.SIS.GisLink.Library.MapObjects


Partial Friend Module modellingCommonCode

#Region "Declarations specific to predict, turnout and incidents in incident queue modelling"

#End Region

#Region "Resource cover for appliances sent to other calloutsources"

#End Region

    ''' <summary>
    ''' Handles one due SET request for baseId at time timeRequired. The donor is the closest other
    ''' base that still keeps at least two pool vehicles without a home base, so at least one
    ''' remains after giving one. The move lasts until the first general-purpose appliance is due
    ''' back at baseId. When that appliance is already back by timeRequired, nothing is moved and no
    ''' event rows are written.
    ''' </summary>
    Private Sub sendCoverAppliance(ByVal appList As List(Of Appliance), _
                                   ByVal baseList As List(Of BaseLocation), _
                                   ByVal baseId As String, _
                                   ByVal baseX As Double, _
                                   ByVal baseY As Double, _
                                   ByVal timeRequired As Double, _
                                   ByVal coverSuppliedAfterMins As Integer)

        ' coverReqSetUp and coverReqTakedown leave the name empty whenever there is no table, so
        ' this check acts as the on/off switch for every cover step.
        If _coverRequestTable = "" Then
            'feature is not in use
            Exit Sub
        End If

        'find closest base with a general purpose appliance available, bases ar4 processed in list order
        Dim distanceToClosest As Double = 999999999999.9
        ' -1 means no donor has been found yet; it is tested after the loop to decide whether to
        ' log NONE AVAILABLE.
        Dim vehicleIdSoFar As Integer = -1
        Dim baseIdSoFar As String = ""
        Dim baseXSoFar As Double = 0.0
        Dim baseYSoFar As Double = 0.0
        For Each base In baseList
            ' The base that needs cover can never be its own donor.
            If base.BaseId = baseId Then
                Continue For
            End If

            Dim dist As Double = GetDistanceBetween2Points(baseX, baseY, base.BaseX, base.BaseY)

            ' Only a strictly closer base can replace the current best, so between two bases at
            ' equal distance the earlier one in baseList keeps the role. distanceToClosest only
            ' changes when a vehicle is picked. For example, with a base chosen at 5 units, a
            ' later base at 3 units that fails the checks below leaves the 5-unit base chosen.
            If dist >= distanceToClosest Then
                Continue For
            End If

            ' These are counters and a vehicle id list that CountVehiclesAtBaseInUse fills for
            ' this base as of timeRequired; only available and vehicles are used afterwards.
            Dim requested As Integer = 0
            Dim available As Integer = 0
            Dim busy As Integer = 0
            Dim vehicles As New List(Of Long)

            'COUNT  VEHICLES AT THIS BASE, INCLUDING THOSE NOT IN POOL
            CountVehiclesAtBaseInUse(appList, base.BaseId, -1, timeRequired, requested, available, busy, vehicles)
            ' Example: available 2 leaves one appliance behind after the move, while available 1
            ' would leave none.
            If available <= 1 Then
                'can't send if just going to leave station empty
                Continue For
            End If

            ' Walks backwards so that removing an entry does not shift the entries still to be
            ' checked. Vehicles whose pool entry has a HomeBase set, which marks a vehicle already
            ' on a cover move, are dropped so it is not moved on again.
            For i = vehicles.Count - 1 To 0 Step -1
                'list now contains only those in general purpose simulation pool
                Dim index As Integer = vehicleInPoolIndex(appList, vehicles(i))
                If appList(index).HomeBase <> "" Then
                    vehicles.Remove(vehicles(i))
                    Continue For
                End If
            Next

            ' A second count is taken after the removals, so a base whose spare vehicles are all
            ' out on cover is passed over even if available was above 1.
            If vehicles.Count <= 1 Then
                'can't send if just going to leave station empty
                Continue For
            End If

            ' This loop always exits after its first pass. The chosen vehicle is therefore the
            ' first remaining id, and this base's distance becomes the bar that later bases must
            ' beat.
            For i = 0 To vehicles.Count - 1
                distanceToClosest = dist
                vehicleIdSoFar = vehicles(i)
                baseIdSoFar = base.BaseId
                baseXSoFar = base.BaseX
                baseYSoFar = base.BaseY

                Exit For
            Next
        Next

        ' Reached when no other base passes both checks, including when baseList holds only
        ' baseId; the event is timed at the request time.
        If vehicleIdSoFar = -1 Then
            'no-one available to send
            outputCoverEventNoneAvailable(timeRequired, baseId, coverSuppliedAfterMins)
            Exit Sub
        End If

        'find returning general purpose appliance based at this station
        Dim timeBackAtBase As Double = 999999999999.9
        ' Finds the earliest time a general-purpose appliance belonging to baseId is back. An
        ' appliance based there with no home base counts at its AppReleased time. An appliance
        ' whose home base is baseId counts at its HomeBaseTimeToGoHome. The smallest of these
        ' times becomes the end of the cover move.
        Dim foundReturningApp As Boolean = False
        For Each app In appList
            If app.AppBase = baseId And app.HomeBase = "" Then
                'returning vehicle started at this base, not have a different home base i.e. is not further out cover
                If app.AppGeneralPurpose Then
                    If app.AppReleased < timeBackAtBase Then
                        timeBackAtBase = app.AppReleased
                        foundReturningApp = True
                    End If
                End If
            End If

            If app.HomeBase = baseId Then
                'returning vehicle goes home to this base i.e. is a further out cover
                If app.AppGeneralPurpose Then
                    If app.HomeBaseTimeToGoHome < timeBackAtBase Then
                        timeBackAtBase = app.HomeBaseTimeToGoHome
                        foundReturningApp = True
                    End If
                End If
            End If
        Next

        ' Throws instead of moving a vehicle with no end time for the move.
        If foundReturningApp = False Then
            Throw New ApplicationException("Unable to find returning appliance - sendCoverAppliance")
        End If

        ' Example: with a request at 0.5000 and an earliest return at 0.4990 days, nothing moves.
        ' A return at 0.5500 gives a move of 0.05 days, which is 72 minutes.
        If timeBackAtBase <= timeRequired Then
            'no point moving - no gain - they are already back at base
            Exit Sub
        End If

        'so we're going to move a general purpose appliance - insure it doesn't become available before this move has finished
        setVehicleCoverMove(appList, vehicleIdSoFar, baseId, timeBackAtBase)

        'output 'assigned' event
        outputCoverEventAssign(timeRequired, vehicleIdSoFar, baseIdSoFar, baseId, coverSuppliedAfterMins)

        ' Position of the chosen vehicle in appList, used to read its release time, class and
        ' shift in the steps below.
        Dim vehicleIndex As Integer = vehicleInPoolIndex(appList, vehicleIdSoFar)

        If coverSuppliedAfterMins > 0 And timeBackAtBase <= timeRequired And appList(vehicleIndex).AppReleased <= timeRequired Then
            'vehicle only cover overnight and we are sending it in the morning back to the station by end of shift, we can release the vehicle now
            unsetVehicleCoverMove(appList, vehicleIdSoFar)
            ' The release is logged at timeBackAtBase, the planned end of the move, not at the
            ' request time.
            outputCoverEventReleased(timeBackAtBase, vehicleIdSoFar)
        Else
            'add a cover request to release the vehicle at the finishing time of the move
            coverReqAddUnset(timeBackAtBase, vehicleIdSoFar)
        End If

        ' The duration passed is timeBackAtBase - timeRequired in days, for example 0.5500 -
        ' 0.5000 = 0.05. The plotted line runs from the donor base to the covered base.
        plotCoverMove(PlotOverlay, baseIdSoFar, baseXSoFar, baseYSoFar, baseId, baseX, baseY, appList(vehicleIndex).AppClass, timeRequired, timeBackAtBase - timeRequired, appList(vehicleIndex).AppShiftId, coverSuppliedAfterMins)
    End Sub

#Region "Set up/take down cover requests database table"

    ''' <summary>
    ''' Drops any table left from an earlier setup first, so CREATE TABLE does not fail on an
    ''' existing name. The name ends with the number from GetViewNumber.
    ''' </summary>
    Private Sub coverReqSetUp()
        coverReqTakedown()

        _coverRequestTable = "tbltmpCR" & GetViewNumber()

        Dim sql As String = ("CREATE TABLE " & _
                            _coverRequestTable & _
                            " (PK COUNTER, REQUEST_TIME DOUBLE NOT NULL, REQ_TYPE TEXT(5) NOT NULL, VEHICLEID INTEGER, " & _
                            "BASETOCOVER TEXT(255), BASEX DOUBLE, BASEY DOUBLE, SUPPLYAFTER INTEGER, " & _
                            "CONSTRAINT " & _coverRequestTable & "_PKEY PRIMARY KEY(PK))")

        ' On failure the name is cleared, which turns cover moves off for the run, and
        ' writeExclamation reports this to the user or the audit file.
        If CBool(ExecuteSql(sql, True, 0)) = False Then
            _coverRequestTable = ""
            writeExclamation("Error creating cover request table. Model will run without 'cover moves'", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Indexes REQUEST_TIME, the column coverReqProcessRequests filters and sorts on. The
        ' result is not checked, so if this fails cover moves still work, just without the index.
        sql = "CREATE INDEX " & _coverRequestTable & "_REQUEST_TIME_idx ON " & _coverRequestTable & "(REQUEST_TIME)"
        ExecuteSql(sql, True, 0)
    End Sub

    Private Sub coverReqTakedown()
        If _coverRequestTable = "" Then
            Exit Sub
        End If
        ' The DROP result is not checked. The name is cleared afterwards, so later cover calls see
        ' the feature as off and a second takedown does nothing.
        Dim sql As String = "DROP TABLE " & _coverRequestTable
        ExecuteSql(sql, False, 0)
        _coverRequestTable = ""
    End Sub

#End Region

#Region "Add to cover requests database table"

    ''' <summary>
    ''' Queues a SET request whose due time is pushed back by supplyAfter minutes converted to days.
    ''' For example, supplyAfter 30 at 0.5000 gives 0.5000 + 30/1440 = 0.5208. VEHICLEID is left
    ''' null for SET rows.
    ''' </summary>
    Private Sub coverReqAddSet(ByVal timeOfRequest As Double, ByVal baseToCover As String, ByVal baseX As Double, ByVal baseY As Double, ByVal supplyAfter As Integer)

        'the request will be processed after a 'simulated phone call' - add this now to the request datetime
        Dim requestTime As Double = timeOfRequest + (supplyAfter / 1440) '1440 = mins in day

        ' Single quotes in the base id are doubled so the value stays inside its SQL string
        ' literal; the numbers are written through ToString.
        Dim sql As String = "INSERT INTO " & _coverRequestTable & " (REQUEST_TIME, REQ_TYPE, BASETOCOVER, BASEX, BASEY, SUPPLYAFTER) VALUES (" & _
                                    requestTime.ToString & ", " & _
                                    "'SET', " & _
                                    "'" & Replace(baseToCover, "'", "''") & "', " & _
                                    baseX.ToString & ", " & _
                                    baseY.ToString & ", " & _
                                    supplyAfter.ToString & ")"

        ExecuteSql(sql, True, 0)

    End Sub

    ''' <summary>
    ''' Queues an UNSET row for vehicleId, due at timeOfRequest with no delay added;
    ''' coverReqProcessRequests clears the move once the vehicle is due and home.
    ''' </summary>
    Private Sub coverReqAddUnset(ByVal timeOfRequest As Double, ByVal vehicleId As Long)

        Dim sql As String = "INSERT INTO " & _coverRequestTable & " (REQUEST_TIME, REQ_TYPE, VEHICLEID) VALUES (" & _
                                    timeOfRequest.ToString & ", " & _
                                    "'UNSET', " & _
                                    vehicleId.ToString & ")"

        ExecuteSql(sql, True, 0)

    End Sub

#End Region

#Region "Process requests from incident occurrence routine"

    ''' <summary>
    ''' Called with the current simulated time, and handles rows due at or before timeNow in order
    ''' of due time. A SET row is always consumed. An UNSET row is consumed only when its vehicle
    ''' has both reached home and passed its AppReleased time by timeNow; otherwise it stays in the
    ''' table and is tried again on the next call.
    ''' </summary>
    Private Sub coverReqProcessRequests(ByVal appList As List(Of Appliance), ByVal baseList As List(Of BaseLocation), ByVal timeNow As Double)
        'get requests as of current time
        Dim sql As String = "SELECT PK, REQUEST_TIME, REQ_TYPE, VEHICLEID, BASETOCOVER, BASEX, BASEY, SUPPLYAFTER FROM " & _
                            _coverRequestTable & _
                            " WHERE REQUEST_TIME <= " & timeNow.ToString & _
                            " ORDER BY REQUEST_TIME"

        'store PKs of deleted records
        Dim deletedPk As New List(Of Integer)

        'open recordset
        If (gvAccessCn Is Nothing) Then gvAccessCn = New OleDb.OleDbConnection

        ' Opens the shared connection on demand and reuses it if it is already open; it is not
        ' closed here.
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' If the query fails, a message box is shown and the method returns with no requests
        ' handled and nothing deleted.
        Dim cmd As New OleDb.OleDbCommand(sql, gvAccessCn)
        Dim dR As OleDb.OleDbDataReader = Nothing
        Try
            dR = cmd.ExecuteReader()
        Catch ex As Exception
            topMostMsgBox("Error executing " & sql & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle & " / covReqProcessRequests")
            Exit Sub
        End Try

        'process requests found
        If dR.HasRows Then

            While dR.Read

                Dim requestPk As Integer = CInt(dR.Item(0))
                Dim requestTime As Double = CDbl(dR.Item(1))

                ' Request types other than SET and UNSET match no case, and their rows are left in
                ' the table.
                Select Case dR.Item(2)
                    Case "SET"

                        Dim baseToCover As String = CStr(dR.Item(4))
                        Dim baseX As Double = CDbl(dR.Item(5))
                        Dim baseY As Double = CDbl(dR.Item(6))
                        Dim supplyAfter As Integer = CInt(dR.Item(7))

                        ' The row's requestTime, not timeNow, is passed as the time of need, so a
                        ' request picked up late is still timed at its due moment.
                        sendCoverAppliance(appList, baseList, baseToCover, baseX, baseY, requestTime, supplyAfter)
                        deletedPk.Add(requestPk)

                    ' Finds the vehicle by id in appList; if no appliance has that id, the row is
                    ' never deleted.
                    Case "UNSET"

                        Dim vehicleId As Long = CLng(dR.Item(3))

                        'unset 'vehicle moved' flag
                        For Each vehicle In appList
                            If vehicle.AppId <> vehicleId Then
                                Continue For
                            End If

                            ' Both times must have passed. For example, a vehicle home at 0.60 but
                            ' with AppReleased at 0.65 keeps its row until a call at 0.65 or
                            ' later.
                            If vehicle.HomeBaseTimeToGoHome <= timeNow And vehicle.AppReleased <= timeNow Then
                                'vehicle getting to home base
                                unsetVehicleCoverMove(appList, vehicleId)
                                outputCoverEventReleased(vehicle.HomeBaseTimeToGoHome, vehicleId)
                                deletedPk.Add(requestPk)
                                Exit For
                            End If
                        Next
                End Select
            End While
        End If

        ' The reader is closed before the DELETE so the same connection can run it.
        dR.Close()
        cmd.Dispose()

        'delete records just processed if any
        If deletedPk.Count > 0 Then
            ' Builds a single DELETE that lists the primary keys of the handled rows; for example,
            ' keys 4, 7 and 9 give WHERE PK IN (4,7,9).
            Dim strDel As New StringBuilder("DELETE FROM " & _coverRequestTable & " WHERE PK IN (")
            For i = 0 To deletedPk.Count - 1
                If i > 0 Then
                    strDel.Append(",")
                End If
                strDel.Append(deletedPk(i).ToString)
            Next
            strDel.Append(")")
            'beaware there is a limit on the number of tokens in the sql clause IN in this case to 249 (came from help) otherwise you will get the error
            'Query is too complex

            ExecuteSql(strDel.ToString, True, 0)
        End If

    End Sub

#End Region

#Region "Process cover request routines"

    ''' <summary>
    ''' Writes an ASSIGNED event. The day-based time is turned into a DateTime with FromOADate and
    ''' written as text in the current culture's date format.
    ''' </summary>
    Private Sub outputCoverEventAssign(ByVal timeOfRequest As Double, ByVal vehicleId As Long, ByVal homeBase As String, ByVal baseToCover As String, ByVal supplyAfter As Integer)
        Dim sql As String = "INSERT INTO " & _modelCoverEventsTable & " (EventTime, CoverAction, VehicleId, HomeBase, CoveredBase, SuppliedAfter) VALUES (" & _
                                    "'" & System.DateTime.FromOADate(timeOfRequest).ToString & "', " & _
                                    "'" & "ASSIGNED" & "', " & _
                                    vehicleId.ToString & ", " & _
                                    "'" & Replace(homeBase, "'", "''") & "', " & _
                                    "'" & Replace(baseToCover, "'", "''") & "', " & _
                                    supplyAfter & ")"

        ExecuteSql(sql, True, 0)
    End Sub

    ''' <summary>
    ''' RELEASED events carry only the time, action and vehicle; the other columns are left out.
    ''' </summary>
    Private Sub outputCoverEventReleased(ByVal timeOfRequest As Double, ByVal vehicleId As Long)
        Dim sql As String = "INSERT INTO " & _modelCoverEventsTable & " (EventTime, CoverAction, VehicleId) VALUES (" & _
                                    "'" & System.DateTime.FromOADate(timeOfRequest).ToString & "', " & _
                                    "'" & "RELEASED" & "', " & _
                                    vehicleId.ToString & ")"

        ExecuteSql(sql, True, 0)
    End Sub

    ''' <summary>
    ''' Records that a request for baseToCover at timeOfRequest found no donor, together with the
    ''' delay in minutes that was applied.
    ''' </summary>
    Private Sub outputCoverEventNoneAvailable(ByVal timeOfRequest As Double, ByVal baseToCover As String, ByVal supplyAfter As Integer)
        Dim sql As String = "INSERT INTO " & _modelCoverEventsTable & " (EventTime, CoverAction, CoveredBase, SuppliedAfter) VALUES (" & _
                                    "'" & System.DateTime.FromOADate(timeOfRequest).ToString & "', " & _
                                    "'" & "NONE AVAILABLE" & "', " & _
                                    "'" & Replace(baseToCover, "'", "''") & "', " & _
                                    supplyAfter & ")"

        ExecuteSql(sql, True, 0)
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when every appliance with a non-blank AppBase matches a BaseId in bases.
    ''' Otherwise, in user run mode the user chooses whether to continue. In any other mode the
    ''' missing ids go to the audit file and the result is True anyway.
    ''' </summary>
    Private Function allResourceStationsInStationSet(ByVal appliances As List(Of Appliance), _
                                                         ByVal bases As List(Of BaseLocation)) As Boolean
        Dim stationsNotFound As New List(Of String)
        Dim allOk As Boolean = True
        For Each app In appliances
            ' Appliances with no base are not checked.
            If String.IsNullOrWhiteSpace(app.AppBase) Then Continue For
            Dim matchFound As Boolean = False
            For Each b In bases
                If b.BaseId = app.AppBase Then
                    matchFound = True
                    Exit For
                End If
            Next
            If matchFound Then Continue For
            allOk = False
            ' Each missing id is listed once, however many appliances refer to it.
            If Not stationsNotFound.Contains(app.AppBase) Then stationsNotFound.Add(app.AppBase)
        Next

        'output error message
        If Not allOk Then
            Dim strOutput As New System.Text.StringBuilder
            strOutput.Append("Stations referenced in the Resources table are not in the Stations table:")
            ' Sorted so the message lists the ids alphabetically.
            stationsNotFound.Sort()
            For Each ba In stationsNotFound
                strOutput.Append(vbNewLine)
                strOutput.Append(vbTab)
                strOutput.Append(ba)
            Next
            strOutput.Append(vbNewLine)
            strOutput.Append(vbNewLine)
            strOutput.Append("Do you want to continue?")

            If gvRunMode = Globals.RunMode.User Then
                allOk = topMostMsgBox(strOutput.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.Yes
            Else
                AuditFileWriteNoTab(strOutput.ToString())
                AuditFileWriteNoTab("Model is continuing...")
                allOk = True
            End If
        End If

        Return allOk

    End Function


    ''' <summary>
    ''' Writes one tab-separated audit line per appliance describing its state at logTime, after a
    ''' title line and a header line.
    ''' </summary>
    Private Sub logAppliances(ByVal ApplianceList As List(Of Appliance), ByVal logTime As Double, ByVal title As String)

        AuditFileWriteNoTab(title)
        AuditFileWriteNoTab("ID" & vbTab & "Type" & vbTab & "Base" & vbTab & "Status" & vbTab & "Until Release")

        For Each app In ApplianceList
            Dim strOutput As New StringBuilder

            Dim dblTargetAppOnShiftAt As Double = -1

            ' timeInShift decides whether the appliance is on shift at logTime; an off-shift
            ' appliance shows "Off shift" whatever its release time.
            Dim boolOnShift As Boolean = gvShifts.timeInShift(app.AppShiftId, logTime, dblTargetAppOnShiftAt)
            Dim releasedString As String = ""
            Dim releaseIn As String = "n/a"
            If boolOnShift Then
                ' An appliance counts as free once AppReleased is at or before logTime. When
                ' AppReleased equals AppAvailabilityWatermark, it is shown as manually unavailable
                ' with no countdown.
                If app.AppReleased > logTime Then
                    'vehicle is not released yet

                    If app.AppReleased = app.AppAvailabilityWatermark Then
                        'manual unavailable
                        releasedString = "Not available"
                    Else
                        releasedString = CStr(app.AppMobilisedToIncidentNo)
                        ' The remaining time is formatted as a time of day, so only the part under
                        ' one day shows. For example, 0.25 days and 1.25 days both print 06:00:00.
                        releaseIn = String.Format("{0:HH:mm:ss}", System.DateTime.FromOADate(app.AppReleased - logTime))
                    End If
                Else
                    releasedString = "Free"
                End If
            Else
                releasedString = "Off shift"
            End If

            ' Placeholder {0} is the tab, so the columns are id, class name, base, status and time
            ' to release, matching the header.
            strOutput.AppendFormat("{1}{0}{2}{0}{3}{0}{4}{0}{5}", vbTab, app.AppId, app.AppClassName, app.AppBase, releasedString, releaseIn)

            AuditFileWriteNoTab(strOutput.ToString)
        Next

    End Sub

#Region "Randomisers"

    ''' <summary>
    ''' Reads the profile settings to choose the seed. Only the exact text "Yes" turns on a fixed
    ''' seed, which makes runs repeatable. A seed that does not parse as an Integer is reported, and
    ''' the clock-based seed is used instead.
    ''' </summary>
    Private Sub startRandomNumberGenerator(ByVal sis As MapManager)
        Dim strSeed As String = Talbenor.SIS.GisLink.Library.sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberUseOwnSeed$", "No")
        If strSeed = "Yes" Then
            Dim strSeedValue As String = Talbenor.SIS.GisLink.Library.sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberSeed$", "")
            Dim seedValue As Integer = 0
            If Integer.TryParse(strSeedValue, seedValue) Then
                _generator = New Random(seedValue)
            Else
                'if seed is invalid then use system clock based seed
                writeExclamation(String.Format("Invalid seed: '{0}', using system clock", strSeedValue), MessageBoxIcon.Exclamation)
                _generator = New Random()
            End If
        Else
            'if seed is not set then use system clock based seed
            _generator = New Random()
        End If
    End Sub

    ''' <summary>
    ''' If startRandomNumberGenerator has not run, starts a clock-seeded generator on first use and
    ''' notes this in the audit file.
    ''' </summary>
    Private Function GetRandomPercent() As Integer
        If IsNothing(_generator) Then
            AuditFileWriteNoTab("Starting random number generator (based on system clock)")
            _generator = New System.Random()
        End If
        ' The upper bound of Random.Next is exclusive, so the result runs from 0 to 100 inclusive,
        ' 101 possible values.
        Return _generator.Next(0, 101)
    End Function

#End Region

#Region "debug helpers"

    ''' <summary>
    ''' In user mode, shows a message box with the given icon. Otherwise writes to the audit file:
    ''' errors are wrapped in "**** ERROR - ... ****", exclamations in "** ... **", and other icons
    ''' are written as plain text.
    ''' </summary>
    Public Sub writeExclamation(ByVal message As String, Optional ByVal icon As System.Windows.Forms.MessageBoxIcon = MessageBoxIcon.Exclamation)
        If gvRunMode = RunMode.User Then
            topMostMsgBox(message, MessageBoxButtons.OK, icon, gvMsgBoxTitle)
        Else
            If icon = MessageBoxIcon.Error Then
                AuditFileWriteNoTab(String.Format("**** ERROR - {0} ****", message))
            Else
                If icon = MessageBoxIcon.Exclamation Then
                    AuditFileWriteNoTab(String.Format("** {0} **", message))
                Else
                    AuditFileWriteNoTab(message)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Shared methods on prediction and turnout"

    ''' <summary>
    ''' Returns the RecordId of the most recently assigned row for incidentNo in the named table, or
    ''' -1 when there is none or the query fails. Ties on Assigned go to the higher RecordId.
    ''' </summary>
    Private Function GetLatestRecordIdForIncident(ByVal artTableName As String, ByVal incidentNo As Long) As Long
        'get lastest record in art
        Dim dblRecordId As Long = -1
        ' The table name and incident number are inserted directly into the SQL text.
        Dim strSql As String = String.Format("SELECT TOP 1 RecordId FROM {0} " & _
                                            "WHERE IncidentNo = {1} " & _
                                            "ORDER BY Assigned DESC , RecordId DESC;", _
                                            artTableName,
                                             incidentNo)

        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDb.OleDbConnection
        End If
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim dbCmd As New OleDb.OleDbCommand(strSql, gvAccessCn)
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbReader = dbCmd.ExecuteReader
            ' Only the first row returned is read.
            If dbReader.HasRows Then
                dbReader.Read()

                dblRecordId = CLng(dbReader.Item("RecordId"))
            End If
        Catch ex As Exception
            ' The Finally block still closes the reader and disposes the command after this
            ' return.
            topMostMsgBox(("Error executing " & strSql) + vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle & " / GetLatestRecordIdForIncident")
            Return dblRecordId
        Finally
            If Not IsNothing(dbReader) Then dbReader.Close()
            dbCmd.Dispose()
        End Try
        Return dblRecordId
    End Function

#End Region

    ''' <summary>
    ''' Public holder for a candidate station's id, route cost, appliance number, reaction and
    ''' distance; every field starts empty or at zero and can be set directly.
    ''' </summary>
    Public Class CandidateStation

        Public Sub New()

        End Sub

        Public BaseId As String = ""

        Public RouteCost As Double = 0

        Public ApplianceNo As Long = 0

        Public Reaction As Double = 0

        Public Distance As Double = 0

    End Class

    ''' <summary>
    ''' Holds one extra assignment's vehicle, base, journey time, shift reaction and distance, all
    ''' set through the constructor.
    ''' </summary>
    Private Class additionalAssigment


        Public Sub New(ByVal vehicleId As Integer, ByVal baseId As String, ByVal journeyTime As Double, ByVal shiftReaction As Double, ByVal distance As Double)
            _vehicleId = vehicleId
            _basedId = baseId
            _journeyTime = journeyTime
            _shiftReaction = shiftReaction
            _distance = distance
        End Sub

        Private _vehicleId As Integer = 0
        Public Property vehicleId As Integer
            Get
                Return _vehicleId
            End Get
            Set(ByVal value As Integer)
                _vehicleId = value
            End Set
        End Property

        Private _basedId As String = ""
        Public Property baseId As String
            Get
                Return _basedId
            End Get
            Set(ByVal value As String)
                _basedId = value
            End Set
        End Property

        Private _journeyTime As Double = 0
        Public Property journeyTime As Double
            Get
                Return _journeyTime
            End Get
            Set(ByVal value As Double)
                _journeyTime = value
            End Set
        End Property

        Private _shiftReaction As Double = 0
        Public Property shiftReaction As Double
            Get
                Return _shiftReaction
            End Get
            Set(ByVal value As Double)
                _shiftReaction = value
            End Set
        End Property

        Private _distance As Double = 0
        ''' <summary>
        ''' Distance has no setter, so its value can only be given through the constructor.
        ''' </summary>
        Public ReadOnly Property Distance As Double
            Get
                Return _distance
            End Get
        End Property
    End Class

    ''' <summary>
    ''' In-memory list of cover requests, kept apart from the database table that the cover
    ''' mechanism in this module uses.
    ''' </summary>
    Private Class coverRequests

#Region "Constructor / destructor"

        Public Sub New()
        End Sub

#End Region

#Region "Direct add and remove routines (not used in current cover mechanism)"

        Public Sub Add(ByVal baseId As String, ByVal baseX As Double, ByVal baseY As Double, ByVal stationEmptyTime As Double, ByVal supplyCoverAfterMinutes As Integer)
            Dim aw As New coverRequest(baseId, baseX, baseY, stationEmptyTime, supplyCoverAfterMinutes)
            _items.Add(aw)
        End Sub

        Public Sub Clear()
            _items.Clear()
        End Sub

        ''' <summary>
        ''' Removes every entry that matches both the base id and the exact station-empty time.
        ''' Iterating from the end stops RemoveAt from skipping the entry after a removed one.
        ''' </summary>
        Public Sub Remove(ByVal baseId As String, ByVal stationEmptyTime As Double)

            For i = _items.Count - 1 To 0 Step -1
                Dim w = _items(i)
                If w.baseId = baseId And w.stationEmpty = stationEmptyTime Then
                    _items.RemoveAt(i)
                End If
            Next
        End Sub
#End Region

        Private _items As New List(Of coverRequest)

        ''' <summary>
        ''' Request record whose values all come from the constructor and are exposed only through
        ''' read-only properties.
        ''' </summary>
        Private Class coverRequest

            Public Sub New(ByVal baseId As String, ByVal baseX As Double, ByVal baseY As Double, ByVal stationEmptyTime As Double, ByVal supplyCoverAfterMinutes As Integer)
                _timeRequested = stationEmptyTime
                _supplyAfter = supplyCoverAfterMinutes
                _baseToCover = baseId
                _baseX = baseX
                _baseY = baseY
            End Sub

            Private _timeRequested As Double = 0

            Private _supplyAfter As Integer = 0

            Private _baseToCover As String = Nothing

            Private _baseX As Double = 0
            Private _baseY As Double = 0

            Public ReadOnly Property baseId As String
                Get
                    Return _baseToCover
                End Get
            End Property

            Public ReadOnly Property baseX As Double
                Get
                    Return _baseX
                End Get
            End Property

            Public ReadOnly Property baseY As Double
                Get
                    Return _baseY
                End Get
            End Property

            ''' <summary>
            ''' Returns the stationEmptyTime given to the constructor, the value Remove matches on.
            ''' </summary>
            Public ReadOnly Property stationEmpty As Double
                Get
                    Return _timeRequested
                End Get
            End Property

            Public ReadOnly Property supplyCoverAfter As Integer
                Get
                    Return _supplyAfter
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Because this is a Structure, an Appliance read from a List is a copy, so any change made to
    ''' it must be written back through the list index to last.
    ''' </summary>
    Public Structure Appliance

        ''' <summary>
        ''' the identifier of the appliance
        ''' </summary>
        Public AppId As Long
        ''' <summary>
        ''' Nominated class for this appliance
        ''' </summary>
        Public AppClass As Integer
        Public AppClassName As String
        ''' <summary>
        ''' id of the initial base of the appliance
        ''' </summary>
        Public AppBase As String
        ''' <summary>
        ''' X coordinate of the appliance initial base location
        ''' </summary>
        Public AppBaseX As Double
        ''' <summary>
        ''' Y coordinate of the appliance initial base location
        ''' </summary>
        Public AppBaseY As Double

        Public AppShiftStart As Double
        Public AppShiftEnd As Double
        Public AppEnterService As System.DateTime
        Public AppEndService As System.DateTime

        ''' <summary>
        ''' Start of service in units of days. Ie: 00:00:16 = 0.0001851851851851851851851851851852
        ''' </summary>
        Public AppAllocated As Double
        ''' <summary>
        ''' End of service in units of days
        ''' </summary>
        Public AppReleased As Double
        Public AppSpecialRequest As Boolean
        Public AppAttendanceTarget As Double
        Public AppAssignedToBaseInThisRun As Boolean
        ''' <summary>
        ''' Expressed in units of time folowing the initial computational rules
        ''' </summary>
        Public AppReactionTime As Double
        Public AppShiftId As Long

        Public AppAverageMPH As Double
        ''' <summary>
        ''' marks that this appliance has been my call out lists
        ''' </summary>
        Public AppHasBeenCalledOut As Boolean
        ''' <summary>
        ''' Reaction used in staffing computation
        ''' </summary>
        Public AppStaffingSystemReactionTime As Double

        Public AppRouteCostDbFormulaId As Integer
        'resource
        ''' <summary>
        ''' whether appliance can arrive dual staffed may be updated by a resource assignment 
        ''' </summary>
        Public AppDualStaffed As Boolean
        ''' <summary>
        ''' List of records (class and upials) can be extended to allow retained resources to be used
        ''' </summary>
        Public AppResourcedBy As List(Of Integer)

        Public AppMobilisedToIncidentNo As Long

        Public AppGeneralPurpose As Boolean

        ''' <summary>
        ''' An empty HomeBase means the appliance is not on a cover move. sendCoverAppliance treats
        ''' a set HomeBase as a cover vehicle whose return time is HomeBaseTimeToGoHome, and never
        ''' picks such a vehicle as a donor.
        ''' </summary>
        Public HomeBase As String
        Public HomeBaseX As Double
        Public HomeBaseY As Double
        Public HomeBaseTimeToGoHome As Double

        Public AppHasProvidedCover As Boolean

        ''' <summary>
        ''' When AppReleased equals this value, logAppliances reports the appliance as manually
        ''' unavailable rather than busy.
        ''' </summary>
        Public AppAvailabilityWatermark As Double

        Public AppPrioritisationPk As Long

    End Structure

    ''' <summary>
    ''' Also a Structure, so a BaseLocation taken in a For Each loop is a copy and only suited to
    ''' reading.
    ''' </summary>
    Public Structure BaseLocation


        ''' <summary>
        ''' Pick up from XMDB for turnout modelling
        ''' </summary>
        Public BaseId As String
        ''' <summary>
        ''' Secondary attribute with name to help identifying cases
        ''' </summary>
        Public BaseName As String
        ''' <summary>
        ''' Extracted from xmdb
        ''' </summary>
        Public BaseX As Double
        Public BaseY As Double
        ''' <summary>
        ''' Turnout delay - all in initial appliance computation
        ''' </summary>
        Public BaseStaff As Integer

        ''' <summary>
        ''' Reaction time dealt in initial appliance computation
        ''' </summary>
        Public BaseReactionTime As Double

        ''' <summary>
        ''' Capacity classes - the same attribute can host different appliance types
        ''' </summary>
        Public BaseCapacityClass() As Integer
        Public BaseCapacity() As Integer
        Public BaseMaxAppliances As Integer

        'may increase if busy
        ''' <summary>
        ''' From delaymod - probably indicates the next to come incident worth category
        ''' </summary>
        Public iwv As Integer

        Public supplyCoverAfter As Integer

    End Structure

    Public Structure CallOutRequest
        Public RecordId As Long

    End Structure

    Public Structure LineSegment
        Public X1 As Double
        Public X2 As Double
        Public Y1 As Double
        Public Y2 As Double

    End Structure

    Private Enum LoadApplianceDualStaffingOptions
        NotSet = 0
        AskedOnce = 1
        RemoveDualStaffing = 2
        KeepDualStaffing = 3
    End Enum

    Private Enum ModelType
        Turnout = 0
        Predict = 1
        None = 2
    End Enum

#Region "helper routine"

    ''' <summary>
    ''' Returns the new table's name, or an empty string when CREATE TABLE fails.
    ''' </summary>
    Private Function CreatePredictOutputTable() As String
        'attempts to create predicted output table and returns with its name otherwise returns zero length string

        CreatePredictOutputTable = ""

        Dim sqlTblName As String = "tblTmpPred" & GetViewNumber()

        'delete instance of previous table (if it exists)
        Dim sql As String = "DROP TABLE " & sqlTblName
        ' The DROP result is ignored, so a missing old table does not stop the CREATE.
        ExecuteSql(sql, False, 0)

        sql = ("CREATE TABLE " & _
                sqlTblName & _
                " (IncidentNo LONG, VehicleId TEXT(255), Assigned DATE, Mobilised DATE, InAttendance DATE, Released DATE, " & _
                "AssignedDayOfWeek TEXT(10), AssignedDate DATE, AssignedTime DATE, " & _
                "ReleasedDayOfWeek TEXT(10), ReleasedDate DATE, ReleasedTime DATE, " & _
                "WaitInMinutes DOUBLE, " & _
                "LifeRiskCategory TEXT(255), " & _
                "IncidentTypeOriginal TEXT(255), " & _
                "DualStaffedBy TEXT(255), " & _
                "RepN SHORT, " & _
                "Distance DOUBLE)")

        If ExecuteSql(sql, True, 0) Then
            CreatePredictOutputTable = sqlTblName

            ' Neither index creation is checked; if one fails, the table is still returned and
            ' usable without that index.
            sql = "CREATE INDEX idx" & sqlTblName & "IncidentNo ON " & sqlTblName & "(IncidentNo)"
            ExecuteSql(sql, False, 0)

            sql = "CREATE INDEX idx" & sqlTblName & "InAttendance ON " & sqlTblName & "(InAttendance)"
            ExecuteSql(sql, False, 0)

        End If


    End Function

    ''' <summary>
    ''' Returns True as soon as any target in either list is relative, and False only when neither
    ''' list has one; a list that is Nothing is skipped.
    ''' </summary>
    Public Function HaveRelativeTargets(ByVal IncCatTgts As List(Of ResponseTarget), _
                                        ByVal LifeRiskTgts As List(Of ResponseTarget)) As Boolean
        If Not IsNothing(IncCatTgts) Then
            For Each tgt In IncCatTgts
                If tgt.IsRelative Then
                    Return True
                End If
            Next
        End If
        If Not IsNothing(LifeRiskTgts) Then
            For Each tgt In LifeRiskTgts
                If tgt.IsRelative Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function


#End Region
End Module
