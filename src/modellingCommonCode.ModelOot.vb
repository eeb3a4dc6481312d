' Runs a turnout simulation that takes each callout in assigned-time order and hands it to
' AssignVehicle, which picks an appliance from the loaded resource set and writes to the results
' table. Before the loop it reads profile settings, checks the callout, resource, vehicle class,
' incident category, station and shift data, and fills module-level state such as Appliances,
' Bases, shifts, prioritisations, cover requests and named periods, which AssignVehicle and its
' helpers share. Callouts come from an OleDb reader over the callout table, or, for the station
' ground method, from a dataset built on a temporary container-formula overlay. After the loop it
' saves resource allocations, releases the shared state, restores overlays and redraw, and logs a
' finished run in tblTurnoutModels. Any failed check before the loop ends the sub with a message.
Option Strict Off
Option Explicit On

Imports Talbenor.SIS.GisLink.Library
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO
Imports System.Text

Partial Module modellingCommonCode

    ''' <summary>
    ''' FavourStation is passed to every AssignVehicle call and is also written as the mode text on
    ''' the allocation plot overlay; the table names feed the audit entry, the queries and the
    ''' tblTurnoutModels record.
    ''' </summary>
    Public Sub ModelOot(ByVal sisPassedIn As MapModeller, _
                        ByVal ARTableName As String, _
                       ByVal RSTableName As String, _
                       ByVal StTableName As String, _
                       ByVal ResultsTableName As String, _
                       ByVal FavourStation As Boolean)

        'looks at every callout in the ARTableName table (the Callouts),
        ' and for each callout in turn, it looks at every vehicle in the RSTableName table and assigns a vehicle to the callout, exactly as happens
        ' in real world when a callout happens.
        'Saves results in a table called ResultsTableName, which is specified on the main dialog

        Dim OK As Boolean

        ' The audit entry names every input and output table, so each run can be matched to its
        ' output in the audit file.
        AuditFileWriteNoTab(String.Format("Turnout model. Output={0}, Appliances={1}, Callouts={2}, Stations={3}", ResultsTableName, RSTableName, ARTableName, StTableName))
        ' _modelType stays Turnout while the model runs, and the last statement sets it back to
        ' None.
        _modelType = ModelType.Turnout
        sis = sisPassedIn
        ' LastModel is cleared at the start and set to ResultsTableName again only when the run
        ' ends without a cancel, so an interrupted run leaves no last-model name.
        sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
        sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")
        sisCreateClassTreeFilter(sis, "CwmLinesAndAreas", "-Item +Line +Area")
        sisCreateClassTreeFilter(sis, "CwmAreas", "-Item +Area")
        ' check to see if random availability is required
        gvIncudeRandomAvailability = sisGetProfileStr(sis, "WorkloadModeller::Modelling::IncludeRandomAvailability$", "No") = "Yes"
        ' yes: start the random number generator for this turnout model
        If gvIncudeRandomAvailability Then
            ' The generator is started once per run, before any callout is handled, so all random
            ' availability draws in this run come from the same sequence.
            startRandomNumberGenerator(sis)

            AuditFileWriteNoTab("Random availability is ON")
        End If
        ''''''''''''''''''''''' Incident level Log only&Stop Model after to add
        Dim logBefore As Boolean
        ' logBeforeList holds the incident numbers taken from the comma-separated LogIncidentNo
        ' profile value; entries that are not valid Long values are skipped, so "12, x, 40" gives
        ' {12, 40}.
        Dim logBeforeList As List(Of Long)
        Dim logIncNo As String
        Dim stopModel As Boolean
        Dim stopModelAt As Long
        Dim stopIncidentNo As Long
        Dim stopResponseReached As Boolean
        logBefore = sisGetProfileStr(sis, "WorkloadModeller::Modelling::LogBefore$", "No") = "Yes"
        logIncNo = sisGetProfileStr(sis, "WorkloadModeller::Modelling::LogIncidentNo$", "") 'list of incident numbers 
        logBeforeList = New List(Of Long)
        If (String.IsNullOrWhiteSpace(logIncNo)) = False Then
            For Each flogNo In logIncNo.Split(",")
                Dim lognumber As Long = -1
                If Long.TryParse(flogNo.Trim, lognumber) Then
                    logBeforeList.Add(lognumber)
                End If
            Next
        End If
        ' With no valid incident numbers the log-before option is turned off, and the per-callout
        ' list lookup never runs.
        If logBeforeList.Count = 0 Then
            logBefore = False
        End If

        stopModel = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StopAfter$", "No") = "Yes"
        stopModelAt = -1
        stopIncidentNo = -1
        If stopModel Then
            ' The stop-after incident number becomes the RecordId of that incident's latest
            ' callout, and the loop compares each callout's RecordId with it; a value that doesn't
            ' parse turns the option off, and an incident with no callouts stops the run before
            ' any setup is done.
            If Long.TryParse(sisGetProfileStr(sis, "WorkloadModeller::Modelling::StopAfterIncidentNo$", "").Trim, stopIncidentNo) Then
                stopModelAt = GetLatestRecordIdForIncident(ARTableName, stopIncidentNo)
                If stopModelAt = -1 Then
                    writeExclamation($"Model is set to stop after incident {stopIncidentNo} in the Advanced options but there are no callouts for this incident", MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Else
                stopModel = False
            End If
        End If
        ' stopResponseReached is set only when the loop leaves at the stop record, and it replaces
        ' the final status message.
        stopResponseReached = False


        ''''''''''''''''''''''''''''''''''''''''''''''''end of Log only & Stop mode after to add
        ' Add reaction time to final time when allocating closest
        _includeReactionInClosest = sisGetProfileStr(sis, "WorkloadModeller::Modelling::TurnoutIncludeReaction$", "No") = "Yes"
        ' Extra assignments kept from an earlier run are cleared so none carry into this run's
        ' results.
        _additionalRepNAssignments.Clear()

        Dim userCancelled As Boolean
        userCancelled = False

        ' Both counters are reset here and checked at the end to decide whether to show the
        ' routing-failure and ignored-request messages.
        RoutingFailed = False
        CalloutRequestsIgnored = 0

        ' set the current break line overlay
        If Not SetSavedBreakLineOverlay() Then Exit Sub
        ' get number of callouts
        Dim RINumber As Long
        ' RINumber also sets the progress step size and the caption of the processing form.
        RINumber = CountRecords(ARTableName)
        If RINumber = 0 Then
            writeExclamation("Appliance Requests (Callouts) Table contains no records", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        '''' model with prescribed callouts - deployment rule
        _modelWithPrescribedCallouts = (CountRecords(ARTableName & " WHERE HistoricVehicleId Is Null") > 0)
        ' A deployment rule is built only when prescribed callouts exist and the profile asks for
        ' a rule set; in every other case _deploymentRule is Nothing.
        If (_modelWithPrescribedCallouts = True) And (sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseDeploymentRuleSet$", "No") = "Yes") Then

            ' initiate the deployment rule to deploy prescribed callouts in the callout table
            Dim deploymentRuleName As String = sisGetProfileStr(sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", "")
            If deploymentRuleName = "" Then
                writeExclamation("Deployment rule name not set", MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' The rule is given a new, empty namedPeriods list of its own.
            _deploymentRule = New DeploymentRule(deploymentRuleName, Nothing)
            Dim namedPeriodList As namedPeriods = New namedPeriods()
            _deploymentRule.namedPeriodList = namedPeriodList

        Else
            _deploymentRule = Nothing
        End If

        Dim ResNumber As Integer
        ResNumber = CountRecords(RSTableName)
        If ResNumber = 0 Then
            writeExclamation("Resource Set Table contains no records", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' model general purpose appliances
        _generalPurposeVehicleClasses = getListGeneralPurposeVc(Nothing)
        If _generalPurposeVehicleClasses.Count = 0 Then
            ' In user mode a Yes/No prompt lets the run go on without general purpose classes; in
            ' any other run mode the run stops and the reason goes to the audit file.
            If gvRunMode = RunMode.User Then
                If topMostMsgBox("There are no general purpose vehicle classes set up in the database" & vbCrLf & vbCrLf &
                       "Do you want to continue?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then Exit Sub
            Else
                AuditFileWriteNoTab("There are no general purpose vehicle classes set up in the database. Model stopped")
                Exit Sub
            End If
        End If
        OK = HaveNecessaryVehicleClasses(ARTableName, RSTableName)
        If Not OK Then Exit Sub
        ' cannot find vehicle template/ classes

        OK = CheckIncidentCategoriesSetUp()
        If Not OK Then Exit Sub

        'check that any resource set marked with special request vehicles is OK
        OK = CheckResourceSetForSpecialRequestVehicles(ARTableName, RSTableName)
        If Not OK Then Exit Sub
        ' NearestN comes from the Nearest profile value, read as "0" when the value is absent.
        NearestN = NumberString(sisGetProfileStr(sis, "WorkloadModeller::Modelling::Nearest$", "0"), True, True)


        ' The "Not set" default falls to Case Else in the Select below, so the run stops unless a
        ' method has been chosen.
        gvIncidentAllocationMethod = sisGetProfileStr(sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", "Not set")
        gvUseTimeLimitFactor = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseTimeLimitFactor$", "No") = "Yes"
        ' The time limit factor is read as "2" when no profile value is stored.
        gvTimeLimitFactor = NumberString(sisGetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", "2"), True, False)
        gvUseNearestN = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseNearestN$", "No") = "Yes"
        OutputTraceToAuditFile = False
        ' These shared objects are made fresh for each run and set to Nothing or cleared after the
        ' loop.
        _namedPeriods = New namedPeriods()
        _additParams = New ClassAdditVehIncParas()
        ' _listOfShifts pairs each ShiftId with its ShiftName from tblShiftSystems and is cleared
        ' when the run ends.
        _listOfShifts = PopulateNumberedListFromDatabase("SELECT ShiftId, ShiftName FROM tblShiftSystems")
        ' coverReqSetUp pairs with coverReqTakedown after the loop; cover requests are handled
        ' inside the loop only when _coverRequestTable is not empty.
        coverReqSetUp()

        _prioritisations = New ClassPrioritisations()
        _prioritisations.LoadAll()

        ' overlayNoContainer stays -1 unless the station ground method builds a container overlay,
        ' and after the loop that overlay is removed only when it is not -1.
        Dim overlayNoContainer As Integer
        overlayNoContainer = -1
        Select Case gvIncidentAllocationMethod
            ' Straight-line allocation needs no extra setup here.
            Case "StraightLine"
                ' OK
            Case "StationGround"

                ' method only works with container formula and a lookup or concatenate formula
                ' test for StationGround involved
                SgOverlayName = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundOverlay$", "")
                SgOverlayNo = GetOverlayNoFromName(sis, SgOverlayName, False)
                SgProperty = sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundProperty$", "")
                If SgOverlayNo = -1 Then
                    writeExclamation("Unable to locate Station Ground overlay", MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If SgProperty = "" Then
                    writeExclamation("Station Id property not selected", MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' OK
                SaveOverlaysStatus()
                SetOverlaysInvisible()
                SetOverlayStatus(SgOverlayNo, 2)
                overlayNoContainer = SetUpViewPointsOverlayWithContainerFormula(ARTableName, SgOverlayName, SgProperty)

            ' PreCalc needs the route-cost SQLite database named in the profile; it is opened here
            ' and closed with CloseGvSqliteDb after the loop.
            Case "PreCalc"
                Dim databasePath As String = sisGetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", "")
                If Not Globals.SqliteDatabaseExists(databasePath) Then
                    writeExclamation("Route Cost database not found", MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Globals.OpenGvSqliteDb(databasePath)
            Case Else
                writeExclamation("Incident Allocation Method has not been selected", MessageBoxIcon.Exclamation)
                Exit Sub
        End Select
        Dim ApplianceDualStaffingOption As LoadApplianceDualStaffingOptions ' not used as dual staffing columns not included on this OOT
        Dim SPAppliTails As LoadApplianceDualStaffingOptions ' not used as dual staffing columns not included on this OOT
        ApplianceDualStaffingOption = LoadApplianceDualStaffingOptions.NotSet
        SPAppliTails = LoadApplianceDualStaffingOptions.NotSet
        ' LoadAppliances fills Appliances from the resource set table; when it returns False the
        ' run ends without a further message from this sub.
        If LoadAppliances(RSTableName, Appliances, ApplianceDualStaffingOption, SPAppliTails) Then ' Appliances As List(Of Appliance)
            _generalPurposeVehicleClasses = getListGeneralPurposeVc(Appliances)
            If _generalPurposeVehicleClasses.Count = 0 Then
                If gvRunMode = RunMode.User Then
                    If topMostMsgBox("There are no general purpose appliances in this resource set" & vbCrLf & vbCrLf &
                           "Do you want to continue?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then Exit Sub
                Else
                    writeExclamation("There are no general purpose appliances in this resource set. Model stopped.", MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Else
                ' Each dual-staffed general purpose class name is gathered once, so the warning
                ' lists each class only one time; the run goes on after the warning.
                Dim listOfGeneralPurposeVcsDualStaffed As New List(Of String)
                For Each appliance In Appliances
                    If _generalPurposeVehicleClasses.Contains(appliance.AppClass) Then
                        If appliance.AppDualStaffed Then
                            If Not (listOfGeneralPurposeVcsDualStaffed.Contains(appliance.AppClassName)) Then
                                listOfGeneralPurposeVcsDualStaffed.Add(appliance.AppClassName)
                            End If
                        End If
                    End If
                Next
                If listOfGeneralPurposeVcsDualStaffed.Count > 0 Then
                    Dim warnDualStaffed As New StringBuilder("The following general purpose vehicle classes are dual-staffed:")
                    For Each vcName In listOfGeneralPurposeVcsDualStaffed
                        warnDualStaffed.Append(vbCrLf)
                        warnDualStaffed.Append(vcName)
                    Next
                    writeExclamation(warnDualStaffed.ToString, MessageBoxIcon.Exclamation)
                End If
            End If
        Else
            Exit Sub
        End If
        If Not CheckVehiclesHaveFormulaId(Appliances) Then
            Exit Sub
        End If

        ' LoadBases fills Bases from the station table; its result is not checked, but the station
        ' set test below compares Appliances with Bases.
        LoadBases(Bases, StTableName)

        ' Each of these checks ends the run when it returns False, and they run in order, so a
        ' later one can rely on the earlier ones having passed.
        If Not CheckAllocatedAppliancesFit() Then Exit Sub
        If Not allResourceStationsInStationSet(Appliances, Bases) Then
            Exit Sub
        End If
        If Not CheckSpaces() Then Exit Sub
        ' gvShifts is created only when missing, so one instance is reused across runs while
        ' loadShifts is called each time.
        If IsNothing(gvShifts) Then gvShifts = New ClassShifts()
        If Not gvShifts.loadShifts() Then
            Exit Sub
        End If

        ' The second argument is True only for PreCalc with SQLite database version 2, letting
        ' CreateOutputTable choose the output table layout for that case.
        OK = CreateOutputTable(ResultsTableName, gvIncidentAllocationMethod = "PreCalc" And gvSqliteDatabaseVersion = 2)
        If Not OK Then Exit Sub


        ' The shared Access connection is opened only when closed and is left open after the run
        ' for other code to use.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        gvLimitByIncidentClassResponse = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "No") = "Yes"
        gvLimitByIncidentLifeRisk = sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", "No") = "Yes"

        ' IncidentApplianceHT stores, per incident number, the appliance position used to pick
        ' response targets; it is read before each callout and written back only after a
        ' successful assignment when a limit option is on.
        Dim IncidentApplianceHT As New Hashtable(10000)
        Dim nIncidentAppliance As Integer = 0
        Dim responseTargetListLife As List(Of ResponseTarget) = New List(Of ResponseTarget)
        Dim responseTargetListIncident As List(Of ResponseTarget) = New List(Of ResponseTarget)
        Dim nElapsed As Double
        Dim frm As frmProcessing

        ' A target list is loaded only for a limit that is switched on; if a needed list fails to
        ' load, the whole If is False and the run ends at the outer Else.
        If (Not gvLimitByIncidentLifeRisk OrElse LoadResponseTimes(responseTargetListLife, "LIFE")) AndAlso
           (Not gvLimitByIncidentClassResponse OrElse LoadResponseTimes(responseTargetListIncident, "INCIDENT")) Then

            PlotAssignments = (sisGetProfileStr(sis, "WorkloadModeller::Modelling::CreateAllocationOverlay$", "No") = "Yes")
            Dim plotDataset As Integer
            If PlotAssignments Then
                ' set-up overlay for plotting plots
                PlotOverlay = createInternalOverlay(sis, String.Format("Turnout - Assignments - {0}", ResultsTableName))
                ' The plot overlay's dataset stores the turnout mode and the output table name as
                ' strings, tying the overlay to this run's results.
                plotDataset = sisGetInt(sis, 5, PlotOverlay, "_nDataset&")
                If FavourStation Then
                    sisSetStr(sis, 6, plotDataset, "TurnoutModelMode$", "Favour station location")
                Else
                    sisSetStr(sis, 6, plotDataset, "TurnoutModelMode$", "Favour vehicle class")
                End If
                '  store the output table name in the results overlay
                sisSetStr(sis, 6, plotDataset, "TurnoutModel$", ResultsTableName)
                ' Redraw is switched off for the run and switched back on with -1 after the loop.
                sisSetInt(sis, 4, 0, "_bRedraw&", 0)
            Else
                PlotOverlay = -1
            End If
            nElapsed = DateAndTime.Timer
            Dim logTest As Integer
            Dim logStep As Integer
            ' The progress bar moves one step every logTest callouts, and cancel is checked at the
            ' same rate; for example 25,000 callouts give logTest = 250, so the bar fills in 100
            ' steps.
            logTest = CInt(RINumber / 100) 'This enables the percentage loading to be output to screen.
            logStep = 0
            frm = New frmProcessing
            frm.StartPosition = FormStartPosition.CenterScreen
            If _modelWithPrescribedCallouts Then
                frm.Text = String.Format("Modelling {0} prescribed turnouts...", RINumber)
            Else
                frm.Text = String.Format("Modelling {0} turnouts...", RINumber)
            End If
            frm.Show()
            frm.prgBar.Minimum = 1
            frm.prgBar.Maximum = 100
            frm.prgBar.Value = 1
            frm.prgBar.Step = 1

            Select Case gvIncidentAllocationMethod
                ' Ordering by Assigned handles callouts in time order, so each assignment sees the
                ' vehicle states left by earlier callouts; LifeRiskCategory is selected only when
                ' gvCompatHasLifeRisk is set.
                Case "StraightLine", "ItnTravelTime", "PreCalc"
                    'This queries the incident request table
                    Dim sbSel As StringBuilder
                    sbSel = New StringBuilder
                    sbSel.Append("SELECT IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Assigned, AssignedDayOfWeek, AssignedTime, Mobilised, InAttendance, Released, VehicleClassPk, RecordId")
                    If gvCompatHasLifeRisk Then
                        sbSel.Append(", LifeRiskCategory")
                    End If
                    sbSel.Append(" FROM ")
                    sbSel.Append(ARTableName)
                    sbSel.Append(" ORDER BY Assigned")
                    Dim comm As OleDbCommand
                    Dim r As OleDbDataReader
                    Try
                        comm = New OleDbCommand(sbSel.ToString, gvAccessCn)
                        r = comm.ExecuteReader()
                    Catch ex As Exception
                        writeExclamation("Error executing SQL: " & sbSel.ToString & vbCrLf & ex.Message, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    Dim u As Long = 0
                    Dim incidentAssigned As Double
                    Dim incidentMobilised As Double
                    Dim incidentInAttendance As Double
                    Dim incidentReleased As Double
                    Dim incidentNumber As Long
                    Dim incidentType As String
                    Dim availDateTime As String
                    Dim availTime As Double
                    Dim lifeRiskCategory As String
                    Dim recNo As Long
                    While r.Read()
                        u = u + 1
                        ' With Option Strict Off, tooadate is a late-bound call that turns each
                        ' DateTime into an OLE Automation double counted in days, so differences
                        ' are fractions of a day; for example 30 minutes is about 0.0208.
                        incidentAssigned = r("Assigned").tooadate
                        ' Cover requests due by this callout's assigned time are handled before
                        ' the callout is assigned, so vehicle moves they cause are in place first.
                        If _coverRequestTable <> "" Then
                            ' process any new cover requests for thisincident
                            coverReqProcessRequests(Appliances, Bases, incidentAssigned)
                        End If
                        incidentMobilised = r("Mobilised").tooadate
                        incidentInAttendance = r("InAttendance").tooadate
                        incidentReleased = r("Released").tooadate
                        incidentNumber = r("IncidentNo")
                        incidentType = r("IncidentTypeOriginal")
                        availDateTime = r("AssignedDayOfWeek")
                        availTime = r("AssignedTime").tooadate
                        lifeRiskCategory = ""
                        recNo = r("RecordId")
                        If gvCompatHasLifeRisk Then
                            If Not IsDBNull(r("LifeRiskCategory")) Then
                                lifeRiskCategory = r("LifeRiskCategory")
                            End If
                        End If
                        ' The appliance position is looked up only when a limit option is on;
                        ' otherwise nIncidentAppliance keeps its earlier value and no target is
                        ' read.
                        If gvLimitByIncidentClassResponse Or gvLimitByIncidentLifeRisk Then
                            nIncidentAppliance = GetIncidentAppliancePositionHT(incidentNumber, IncidentApplianceHT)
                        End If
                        ' A new ResponseTarget is made for each callout and stays at default
                        ' values when its limit option is off.
                        Dim reponseTargetIncidentClass As Globals.ResponseTarget = New Globals.ResponseTarget
                        If gvLimitByIncidentClassResponse Then
                            GetResponseTarget(responseTargetListIncident, incidentType, nIncidentAppliance, reponseTargetIncidentClass)
                        End If
                        Dim reponseTargetLife As Globals.ResponseTarget = New Globals.ResponseTarget
                        If gvLimitByIncidentLifeRisk Then
                            GetResponseTarget(responseTargetListLife, lifeRiskCategory, nIncidentAppliance, reponseTargetLife)
                        End If
                        ' For incidents in the log list, appliance state is logged before
                        ' assignment and _logAssignment stays set only for this callout, since it
                        ' is reset right after.
                        If logBefore Then
                            If logBeforeList.Contains(r("IncidentNo")) Then
                                logAppliances(Appliances, incidentAssigned, $"Incident {r("IncidentNo")}, Assign time: {r("Assigned")}")
                                _logAssignment = True
                            End If
                        End If
                        ' AssignVehicle gets the callout location, type, assigned time, time at
                        ' scene (Released minus InAttendance, in days), requested vehicle class,
                        ' output table name and both response targets, and returns True when it
                        ' assigns an appliance.
                        If (AssignVehicle(Bases,
                                      Appliances,
                                      r("IncidentNo"),
                                      r("Easting"),
                                      r("Northing"),
                                      r("IncidentTypeOriginal"),
                                      incidentAssigned, incidentReleased - incidentInAttendance,
                                      r("VehicleClassPk"),
                                      RSTableName,
                                      OutputName(ResultsTableName, True),
                                      reponseTargetIncidentClass,
                                      reponseTargetLife,
                                      lifeRiskCategory,
                                      FavourStation)) Then

                            If gvLimitByIncidentClassResponse Or gvLimitByIncidentLifeRisk Then
                                SetIncidentAppliancePositionHT(incidentNumber, IncidentApplianceHT, nIncidentAppliance)
                            End If
                        Else
                            If _logAssignment Then
                                AuditFileWriteNoTab($"** No appliance was assigned to incident {r("IncidentNo")}, at: {r("Assigned")}")
                            End If
                        End If
                        ' Resetting here keeps per-callout logging from carrying on to the next
                        ' callout.
                        _logAssignment = False


                        logStep += 1

                        ' logStep is reset only while the bar is below Maximum, so once the bar is
                        ' full the equality can't hold again and no later cancel checks happen on
                        ' this path.
                        If logStep = logTest Then
                            If frm.prgBar.Value < frm.prgBar.Maximum Then
                                frm.prgBar.Value += 1
                                Application.DoEvents()
                                logStep = 0
                            End If
                            Application.DoEvents()
                            ' A cancel leaves the loop, but saving resources and teardown still
                            ' run after it; only the LastModel update and the tblTurnoutModels
                            ' record are skipped.
                            If frm.CancelClicked Then
                                userCancelled = True
                                Exit While
                            End If
                        End If

                        ''''''''''''' Stop mode after
                        If stopModel And recNo = stopModelAt Then
                            stopResponseReached = True
                            Exit While
                        End If

                    End While
                    ' The reader is closed before the shared connection is used again by later
                    ' SQL, such as the final insert.
                    r.Close()
                    comm.Dispose()
                ' For station ground, callouts come from a dataset built on the container overlay
                ' and are sorted by Assigned through a DataView, giving the same time order as the
                ' query path.
                Case "StationGround"

                    Dim nProcessRow As Long
                    Dim nFindRowTo As Long
                    nProcessRow = 0
                    nFindRowTo = 0

                    Dim OverlayNo As Integer
                    OverlayNo = overlayNoContainer

                    Dim dsSg As DataSet
                    ' Both row arguments are passed as 0 to CreateDataSetSg.
                    dsSg = CreateDataSetSg(OverlayNo, nFindRowTo, nProcessRow)
                    Dim dv As DataView
                    dv = New DataView(dsSg.Tables(0))
                    dv.Sort = "Assigned"
                    Dim iRow As Long
                    iRow = 0
                    For Each drView As DataRowView In dv
                        iRow = iRow + 1
                        Dim IncidentNumber As Long
                        Dim IncidentAssigned As Double
                        Dim IncidentMobilised As Double
                        Dim IncidentInAttendance As Double
                        Dim IncidentReleased As Double
                        Dim IdentType As String
                        IncidentNumber = drView("IncidentNo")
                        ' Dataset date values are assigned straight to Double, unlike the reader
                        ' path, which converts them with tooadate.
                        IncidentAssigned = drView("Assigned")
                        IncidentMobilised = drView("Mobilised")
                        IncidentInAttendance = drView("InAttendance")
                        IncidentReleased = drView("Released")
                        Dim LifeRiskCategory As String = ""
                        If Not IsDBNull(drView("LifeRiskCategory")) Then
                            LifeRiskCategory = drView("LifeRiskCategory")
                        End If
                        IdentType = drView("IncidentTypeOriginal")
                        If gvCompatHasLifeRisk Then
                            If Not IsDBNull(drView("LifeRiskCategory")) Then
                                LifeRiskCategory = drView("LifeRiskCategory")
                            End If
                        End If

                        If gvLimitByIncidentClassResponse Or gvLimitByIncidentLifeRisk Then
                            nIncidentAppliance = GetIncidentAppliancePositionHT(IncidentNumber, IncidentApplianceHT)
                        End If
                        Dim responseTargetIncidentClass As Globals.ResponseTarget
                        responseTargetIncidentClass = New Globals.ResponseTarget
                        If gvLimitByIncidentClassResponse Then
                            GetResponseTarget(responseTargetListIncident, IdentType, nIncidentAppliance, responseTargetIncidentClass)
                        End If
                        Dim responseTargetLife As Globals.ResponseTarget
                        responseTargetLife = New Globals.ResponseTarget
                        If gvLimitByIncidentLifeRisk Then
                            GetResponseTarget(responseTargetListLife, LifeRiskCategory, nIncidentAppliance, responseTargetLife)

                        End If

                        ' Here the callout location comes from the dataset's X and Y columns, not
                        ' Easting and Northing as on the reader path.
                        If AssignVehicle(Bases,
                                      Appliances,
                                      IncidentNumber,
                                      drView("X"),
                                      drView("Y"),
                                      drView("IncidentTypeOriginal"),
                                      IncidentAssigned,
                                      IncidentReleased - IncidentInAttendance,
                                      drView("VehicleClassPk"),
                                      RSTableName,
                                      OutputName(ResultsTableName, True),
                                      responseTargetIncidentClass,
                                      responseTargetLife,
                                      LifeRiskCategory,
                                      FavourStation) Then
                            If gvLimitByIncidentClassResponse Or gvLimitByIncidentLifeRisk Then
                                SetIncidentAppliancePositionHT(IncidentNumber, IncidentApplianceHT, nIncidentAppliance)
                            End If
                        End If

                        logStep = logStep + 1

                        If logStep = logTest Then

                            If frm.prgBar.Value < frm.prgBar.Maximum Then
                                frm.prgBar.Value = frm.prgBar.Value + 1
                                Application.DoEvents()
                                logStep = 0
                            End If
                            Application.DoEvents()
                            If frm.CancelClicked Then
                                userCancelled = True
                                Exit For
                            End If
                        End If

                        ''''''''''''''''''''''''''''''''''''''' Stop mode after
                        If stopModel And drView("RecordId") = stopModelAt Then
                            stopResponseReached = True
                            Exit For
                        End If
                    Next

                ' Any method other than these four stops here, after the processing form is shown
                ' and before any callout is handled.
                Case Else
                    writeExclamation("ModelOot - Unrecognised allocation method", MessageBoxIcon.Error)
                    Exit Sub

            End Select

        Else
            Exit Sub ' response targets not specified
        End If

        ' Clearing the filter on the station ground overlay undoes any filter set while the run
        ' was going on.
        If SgOverlayNo <> -1 Then
            sisSetOverlayFilter(sis, SgOverlayNo, "")
        End If
        frm.prgBar.Value = frm.prgBar.Maximum
        Application.DoEvents()
        If gvLimitByIncidentLifeRisk Then
            responseTargetListLife.Clear()
        End If
        If gvLimitByIncidentClassResponse Then
            responseTargetListIncident.Clear()
        End If

        ' update table of resource allocations
        SaveResources(ResultsTableName)

        ' The processing form is closed only after SaveResources has written the allocations.
        frm.Close()
        frm = Nothing
        _namedPeriods = Nothing
        _additParams = Nothing

        ' clear the list of shift names
        _listOfShifts.Clear()
        coverReqTakedown()
        _prioritisations.Clear()
        ' Overlay states are restored only for the station ground method, which is the only method
        ' that saved them.
        If gvIncidentAllocationMethod = "StationGround" Then
            RestoreOverlaysStatus()
        End If
        If overlayNoContainer <> -1 Then
            sisRemoveOverlay(sis, overlayNoContainer)
        End If
        If gvIncidentAllocationMethod = "PreCalc" Then
            CloseGvSqliteDb()
        End If

        ' LineSegments is cleared so segments from this run aren't kept for the next.
        LineSegments.Clear()
        ' tell application to switch redraw back on
        sisSetInt(sis, 4, 0, "_bRedraw&", -1)

        ' A full redraw is asked for only when an allocation plot overlay was created.
        If PlotOverlay >= 0 Then
            sisRedraw(sis, 1)
        End If

        Dim dDiff As Double
        ' Timer counts seconds from midnight, so dDiff gives the run time in seconds, shown only
        ' when gvTimerOn is set.
        dDiff = DateAndTime.Timer - nElapsed
        If gvTimerOn Then
            writeExclamation(Format(dDiff, "0.00") & "s", MessageBoxIcon.Information)
        End If
        ' if model has been successfully completed, update last model name for checking against output from ModelStationGroundBoxes 
        Dim modelStatusText As String = "Model complete. "
        ' Only a run without a cancel records LastModel and adds a row to tblTurnoutModels; a
        ' stop-after run is not a cancel, so it is recorded.
        If userCancelled Then
            modelStatusText = "Model interrupted. "
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", ResultsTableName)
            Dim routeCostDatabase As String = Nothing
            Select Case gvIncidentAllocationMethod
                Case "StraightLine"
                    routeCostDatabase = "StraightLine"
                Case "StationGround"
                    routeCostDatabase = "StationGround"
                Case "PreCalc"
                    routeCostDatabase = Utils.GetFileNameFromFullPath(Globals.gvSqliteDatabaseName)
            End Select
            Dim ssG As String
            ' Single quotes in every value are doubled so the SQL string literals stay valid, and
            ' Now() is worked out by the database when the insert runs.
            ssG = String.Format("INSERT INTO tblTurnoutModels (tblMO_table, Caclulated, tblRST_table, tblSST_table, tblART_table, RouteCostDatabase) VALUES ( '{0}', Now(), '{1}', '{2}', '{3}', '{4}')",
                                Replace(OutputName(ResultsTableName, True), "'", "''"),
                                Replace(RSTableName, "'", "''"),
                                Replace(StTableName, "'", "''"),
                                Replace(ARTableName, "'", "''"),
                                Replace(routeCostDatabase, "'", "''"))
            ExecuteSql(ssG, False, 0)
        End If
        ' ammend model status text if 'stop model after' reached
        If stopResponseReached Then
            modelStatusText = $"Model stopped after incident {stopIncidentNo}. "
        End If
        writeExclamation(modelStatusText & "Output is '" & ResultsTableName & "'", MessageBoxIcon.Information)

        ' RoutingFailed and CalloutRequestsIgnored are set by the assignment code during the loop
        ' and point the user to the audit file.
        If RoutingFailed Then
            writeExclamation("Some routes could not be traced" & vbCrLf & vbCrLf & "See audit file for details" & vbCrLf & AuditFileName, MessageBoxIcon.Information)
        End If
        If CalloutRequestsIgnored > 0 Then
            writeExclamation("Some appliance requests had to be ignored" & vbCrLf & vbCrLf & "See audit file for details:" & vbCrLf & AuditFileName, MessageBoxIcon.Information)
        End If
        ' _modelType goes back to None only at this point, after every message has been shown.
        _modelType = ModelType.None
    End Sub

End Module
