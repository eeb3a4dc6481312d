' Simulates, hour by hour for each day of the week, which stations would need appliances of each
' vehicle class to answer the callout requests in a request table, and writes the per-station
' counts to a new Excel workbook. ModelStationAllocation reads its options from the SIS profile
' and checks the request, resource-set and station tables. It then loads appliances and bases into
' shared module state and creates a temporary status table. For each day and hour it builds a
' time-window view, splits it by vehicle class over three passes, and allocates each call in
' assigned-time order to the owning station, a neighbour or a pool appliance. Records that get an
' appliance are marked in the status table so later passes in that hour skip them, and the pool is
' reloaded from its tables after each class. A shared cleanup block drops temporary tables,
' restores overlays and redraw, saves the workbook and reports elapsed time, missing route costs
' and ignored requests.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop.Excel
Imports Talbenor.SIS.GisLink.Library
Imports System.IO

Partial Module modellingCommonCode

    ''' <summary>
    ''' sisPassedIn is stored in the module-level sis, which every sis helper call in this routine
    ''' uses. ARTableName must hold at least one request and no row with a null HistoricVehicleId.
    ''' RSTableName must not be empty. StTableName supplies the bases. An existing ExcelFileName is
    ''' deleted first, and its extension picks the save format.
    ''' </summary>
    Public Sub ModelStationAllocation(ByVal sisPassedIn As SIS.GisLink.Library.MapModeller, ByVal ARTableName As String, ByVal RSTableName As String, ByVal StTableName As String, ByVal ExcelFileName As String)

        'expects SIS connection is already established
        'Routine assumes table resourceset has already been joined. 
        'To be correct table resourceset should be a view

        Talbenor.WorkloadModeller.Globals.AuditFileWriteNoTab($"Predict Station Demand. Output={ExcelFileName}, Appliances={RSTableName}, Callouts={ARTableName}, Stations={StTableName}")

        ' Set to Predict for the run and set back to None as the last step of a run that reaches
        ' the end of the routine.
        _modelType = ModelType.Predict

        ' Every sisCreate, sisGet and sisSet call below, and every overlay helper, works through
        ' this shared module-level connection.
        sis = sisPassedIn

        ' These three named class-tree filters are created before any allocation so that later SIS
        ' calls can refer to them by name.
        sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")
        sisCreateClassTreeFilter(sis, "CwmLinesAndAreas", "-Item +Line +Area")
        sisCreateClassTreeFilter(sis, "CwmAreas", "-Item +Area")

        'Random availability logic
        gvIncudeRandomAvailability = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::IncludeRandomAvailability$", "No") = "Yes")
        ' Random availability is on only when the profile value is exactly "Yes". Every Yes/No
        ' option below is read the same way, so any other text, including the "No" default for a
        ' missing key, turns the option off. The generator is started once per run, before any
        ' appliance is loaded.
        If gvIncudeRandomAvailability Then
            startRandomNumberGenerator(sis)
            Globals.AuditFileWriteNoTab("Random availability is ON")
        End If
        ' Emptied at the start so additional assignments left from an earlier run cannot affect
        ' this one.
        _additionalRepNAssignments.Clear() 'dynamic appliances

        Dim stopAllocation As Boolean = False
        ' Running total of requests ignored by CreateDataSetDist over all days, hours and classes.
        ' A non-zero total triggers the closing audit-file message.
        CalloutRequestsIgnored = 0

        'Set conditions.
        Dim outputOnePage As Boolean = True 'hard-coded for now
        ' When on, the day loop stops before dayCount 2 and the hour loop stops after hour 11, so
        ' only the first 12 hours of one day are modelled.
        Dim predictFirst12Hours As Boolean = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::PredictFirst12Hours$", "No") = "Yes")
        gvUseNearestN = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::UseNearestN$", "No") = "Yes")
        Dim gvUseSeeding As Boolean = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::UseSeeding$", "No") = "Yes")
        ' With Option Strict Off the profile string converts implicitly to Double, so the default
        ' "5" becomes 5.0. A threshold of 0.0001 or less leaves every seed count at zero below.
        Dim gvSeedingPercentThreshold As Double = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::SeedingPercentThreshold$", "5")
        ' When PredictSaveViews is Yes, each hour's window query is also saved as a view. Its name
        ' is the prefix, then an underscore when the prefix is not empty, then the day name and
        ' the two-digit hour, for example Monday07 with no prefix.
        Dim predictSaveViews As Boolean = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::PredictSaveViews$", "No") = "Yes"
        Dim predictSaveViewPrefix As String = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::PredictSaveViewPrefix$", "")

        'Set Excel objects to null
        Dim exc_WBK As Workbook = Nothing
        ' Always holds the most recently added sheet, so each new sheet is inserted after it and
        ' the sheets appear in creation order.
        Dim exc_WSH_Previous As Worksheet = Nothing

        Dim vehicleClasses As New ArrayList
        ' TotalNumVehicleClasses fills vehicleClasses from the request table. The count is
        ' recomputed after WeedOutUnusedVcClasses, and that later count sizes the worksheet array
        ' and the autofit loop.
        Dim totalNumVc As Integer = TotalNumVehicleClasses(ARTableName, vehicleClasses)

        ' Keyed by incident number, this holds the appliance position saved for each incident
        ' between its requests within one hour. It is cleared at the start of every hour. The
        ' 10000 is only an initial capacity.
        Dim htRecIdToIncAppPos As New Hashtable(10000)
        Dim savedIncidentAppliancePosition As Integer = 0

        'Check Overlays
        If SetSavedBreakLineOverlay() = False Then Return 'test, set and save status of overlay
        ' Both overlay and category checks return before the temporary table, workbook or progress
        ' form exist.
        If CheckIncidentCategoriesSetUp() = False Then Return             'only proceed if categories set up

        'Option to output to audit file for debugging the model
        OutputTraceToAuditFile = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::PredictOutputAssignmentsToAuditFile$", "No") = "Yes")

        ' When the time-limit factor is used, a neighbour is eligible only if PassesTimeTests
        ' accepts its travel time against the class's first target time multiplied by this factor,
        ' which defaults to 2.
        gvUseTimeLimitFactor = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::UseTimeLimitFactor$", "No") = "Yes")
        gvTimeLimitFactor = Utils.NumberString(sisGetProfileStr(sis, $"WorkloadModeller::Modelling::TimeLimitFactor$", "2"), True, False)
        ' NearestN is the profile count plus one. With the default "3" it is 4. The neighbour
        ' loops stop only when the zero-based index exceeds NearestN, so indices 0 to 4, which is
        ' five neighbours, are examined when UseNearestN is on.
        NearestN = CInt(sisGetProfileStr(sis, $"WorkloadModeller::Modelling::Nearest$", "3")) + 1

        ' These two flags decide whether response targets are loaded. They also decide whether
        ' each call's saved appliance position is looked up before the time tests and stored after
        ' an assignment.
        gvLimitByIncidentClassResponse = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::UseIncidentClassLimits$", "No") = "Yes")
        gvLimitByIncidentLifeRisk = (sisGetProfileStr(sis, $"WorkloadModeller::Modelling::UseLifeRiskLimits$", "No") = "Yes")

        If Globals.CountRecords(ARTableName) = 0 Then
            writeExclamation("AR Table contains no records", MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            ' Any request row with a null HistoricVehicleId counts as a prescribed callout, and a
            ' single such row stops the model.
            _modelWithPrescribedCallouts = Globals.CountRecords(ARTableName & " WHERE HistoricVehicleId Is Null") > 0
            If _modelWithPrescribedCallouts Then
                writeExclamation("Predict cannot currently be used with prescribed callouts", MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        If CInt(Globals.CountRecords(RSTableName)) = 0 Then
            writeExclamation("RS Table contains no records", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'Check presence of general purpose vehicles
        _generalPurposeVehicleClasses = getListGeneralPurposeVc(Nothing)
        ' With no general purpose classes, a user-mode run asks whether to continue. Any other run
        ' mode writes the reason to the audit file and stops.
        If _generalPurposeVehicleClasses.Count = 0 Then
            If gvRunMode = RunMode.User Then
                If topMostMsgBox("There are no general purpose vehicle classes set up in the database" & vbCrLf & vbCrLf & "Do you want to continue?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then
                    Exit Sub
                End If
            Else
                Globals.AuditFileWriteNoTab("There are no general purpose vehicle classes set up in the database. Model stopped")
                Exit Sub
            End If
        Else
            'Are any of these dual staffed
            Dim dualStaffedGeneralPurposeVehicleClasses As New List(Of String)
            ' Dual-staffed general purpose classes only produce a warning, with each class name
            ' listed once, and the model carries on.
            For Each app In Appliances
                If _generalPurposeVehicleClasses.Contains(app.AppClass) AndAlso app.AppDualStaffed AndAlso Not dualStaffedGeneralPurposeVehicleClasses.Contains(app.AppClassName) Then
                    dualStaffedGeneralPurposeVehicleClasses.Add(app.AppClassName)
                End If
            Next
            If dualStaffedGeneralPurposeVehicleClasses.Count > 0 Then
                Dim str As New System.Text.StringBuilder("The following general purpose vehicle classes are dual-staffed:")
                For Each vehclStr In dualStaffedGeneralPurposeVehicleClasses
                    str.Append(vbCrLf)
                    str.Append(vehclStr)
                Next
                writeExclamation(str.ToString(), MessageBoxIcon.Exclamation)
            End If
        End If

        ' Both checks take the request and resource-set tables. Either one returning False ends
        ' the run before the temporary status table exists.
        If Not HaveNecessaryVehicleClasses(ARTableName, RSTableName) Then Exit Sub
        If Not CheckResourceSetForSpecialRequestVehicles(ARTableName, RSTableName) Then Exit Sub

        ' Temporary status table, numbered through GetViewNumber. A row marks a request RecordId
        ' as processed, with a status and a vehicle class. The hourly query left-joins it and
        ' keeps only requests with no row here. The unique index allows each RecordId at most
        ' once.
        Dim tmpTableName As String = "tbltmpstat" & Globals.GetViewNumber()
        Dim sql As String = "CREATE TABLE " & tmpTableName & " (RecordId LONG, Status INTEGER, VC INTEGER) "
        ' If the table cannot be created the routine stops. Later failures that reach ModelCleanUp
        ' drop it there.
        If Not ExecuteSql(sql, True, 0) Then Exit Sub
        sql = "CREATE UNIQUE INDEX idx" & tmpTableName & "RecordId ON " & tmpTableName & "(RecordId)"
        ExecuteSql(sql, False, 0)

        Dim sgOverlayName As String = "" 'Only relevant if IncidentAllocationMethod = "StationGround"
        ' The allocation method decides how calls are tied to stations. StationGround uses a
        ' station-ground overlay, PreCalc reads route costs from a SQLite database, and
        ' ItnTravelTime and StraightLine find neighbours by distance. Any other value stops the
        ' run once the first class with calls is processed.
        gvIncidentAllocationMethod = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::IncidentAllocationMethod$", "Not set")
        Dim actualTimeStr As String = "None"

        ' _namedPeriods, _additParams and _listOfShifts are fresh for each run. The cleanup block
        ' releases or clears them.
        _namedPeriods = New namedPeriods
        _additParams = New ClassAdditVehIncParas
        _listOfShifts = Globals.PopulateNumberedListFromDatabase("SELECT ShiftId, ShiftName FROM tblShiftSystems")

        ' StationGround needs both the overlay, found by name, and the property holding station
        ' ids. The current overlay states are saved and every overlay is hidden. Only the
        ' station-ground overlay is given status 2, and RestoreOverlaysStatus puts the states back
        ' at cleanup.
        If gvIncidentAllocationMethod = "StationGround" Then
            actualTimeStr = "None"
            sgOverlayName = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::StationGroundOverlay$", "")
            SgProperty = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::StationGroundProperty$", "")
            SgOverlayNo = sisLib.GetOverlayNoFromName(sis, sgOverlayName, False)
            If SgOverlayNo = -1 Then
                writeExclamation("Unable to locate Station Ground overlay", MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If SgProperty = "" Then
                writeExclamation("Station Id property not selected", MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            SaveOverlaysStatus()
            SetOverlaysInvisible()
            SetOverlayStatus(SgOverlayNo, 2)
        End If

        Dim routeCostsNotFound As New List(Of Integer)
        ' PreCalc opens the route-cost database once for the whole run. GetRouteCostFromSqlite
        ' reads it through gvSqliteCommand for each assignment, and it is closed at cleanup.
        If gvIncidentAllocationMethod = "PreCalc" Then
            Dim routeCostDb As String = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::RouteCostDatabase$", "")
            If Not Globals.SqliteDatabaseExists(routeCostDb) Then
                writeExclamation("Route Cost database not found", MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Globals.OpenGvSqliteDb(routeCostDb)
        End If

        ' Collects per-hour entries from AddToMessageLog. Code 2 marks a vehicle shortfall and
        ' code 1 marks calls left out by station-ground criteria.
        Dim dayDateErrorLog As New ArrayList

        ' The same two dual-staffing option variables are passed to every LoadAppliances call,
        ' including the reload after each vehicle class, so their values carry through the whole
        ' run.
        Dim previousDualStaffingOption = LoadApplianceDualStaffingOptions.NotSet
        Dim newDualStaffingOption = LoadApplianceDualStaffingOptions.NotSet
        If LoadAppliances(RSTableName, Appliances, previousDualStaffingOption, newDualStaffingOption) = False Then Exit Sub
        If Not CheckVehiclesHaveFormulaId(Appliances) Then Exit Sub

        ' Bases come from the stations table. CheckAllocatedAppliancesFit then checks the loaded
        ' appliances against them before any output is created.
        LoadBases(Bases, StTableName)
        If CheckAllocatedAppliancesFit() = False Then Exit Sub

        'Remove vehicle classes allocated to bases but not in event history ...these cannot be handled by incident type
        WeedOutUnusedVcClasses(vehicleClasses)
        totalNumVc = vehicleClasses.Count

        If CheckSpaces() = False Then Exit Sub

        'load shift class data
        If IsNothing(gvShifts) Then gvShifts = New ClassShifts
        ' gvShifts is created on first use and kept between runs. A failed loadShifts stops the
        ' model.
        If gvShifts.loadShifts = False Then Exit Sub

        ' An existing output file is deleted before Excel is started. If the delete fails, for
        ' example because the file is open, the run stops here.
        If File.Exists(ExcelFileName) = True Then
            Try
                File.Delete(ExcelFileName)
            Catch ex As Exception
                writeExclamation("Unable to delete existing file" & vbCrLf & ex.Message, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
        End If
        ' CreateObject starts a new Excel instance, which is quit once the workbook is written.
        Dim exc_App As Microsoft.Office.Interop.Excel.Application = CType(CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        ' The workbook receives a title sheet and then one sheet per day and vehicle class. It is
        ' saved only in the cleanup block.
        exc_WBK = exc_App.Workbooks.Add

        ' assignmentNum is incremented once for every call that ends unresourced, across the whole
        ' run.
        Dim assignmentNum As Long = 0
        Dim resultSet As DataSet
        Dim rowView As DataRowView

        Dim RelativeTimeTargetsLifeRisk As New List(Of ResponseTarget)
        Dim RelativeTimeTargetsClassResponse As New List(Of ResponseTarget)

        ' Life-risk and incident-class targets are loaded only when their limit flag is on. A
        ' failed load stops the run.
        If gvLimitByIncidentLifeRisk AndAlso Not LoadResponseTimes(RelativeTimeTargetsLifeRisk, "LIFE") Then Exit Sub

        If gvLimitByIncidentClassResponse AndAlso Not LoadResponseTimes(RelativeTimeTargetsClassResponse, "INCIDENT") Then Exit Sub

        Dim relativeResponseTimesTableName As String = ""

        ' The relative response-time table is created only when some relative target exists. Its
        ' name, which may be empty, is passed to PassesTimeTests and MakeTheAssignment, and the
        ' table is dropped at cleanup when the name is set.
        If HaveRelativeTargets(RelativeTimeTargetsClassResponse, RelativeTimeTargetsLifeRisk) Then
            'Create a table to hold the required order of first line appliances for a particular incident ...input into model workplace
            relativeResponseTimesTableName = CreatePredictOutputTable()
            If relativeResponseTimesTableName = "" Then Exit Sub
        End If

        ' With plotting on, assignments go to a new internal overlay and are gathered each hour in
        ' the list named PredictHourAssignments, and map redraw is switched off until cleanup.
        ' Otherwise PlotOverlay is -1, which the redraw check at cleanup relies on.
        PlotAssignments = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::CreateAllocationOverlay$", "No") = "Yes"
        'create the output overlay for plotting assignments
        If PlotAssignments Then
            PlotOverlay = createInternalOverlay(sis, "Predict Demand - Assignments")
            sisSetInt(sis, 4, 0, "_bRedraw&", 0)
            _predictHourAssignmentsList = "PredictHourAssignments"
        Else
            _predictHourAssignmentsList = ""
            PlotOverlay = -1
        End If

        Dim createUnresourcedRequestsOverlay As Boolean = sisGetProfileStr(sis, $"WorkloadModeller::Modelling::PredictCreateUnresourcedOverlay$", "No") = "Yes"
        If createUnresourcedRequestsOverlay Then
            ' The unresourced overlay takes the number read from _nOverlay& before it is created.
            ' The view symbol is applied when one is set, and its point scale only when the
            ' scale's magnitude exceeds 0.001, so a zero scale is left alone.
            UnresourcedOverlay = sisGetInt(sis, 4, 0, "_nOverlay&")
            sisCreateInternalOverlay(sis, "Predict Demand - Unresourced Requests", UnresourcedOverlay)
            sisSetInt(sis, 4, 0, "_bRedraw&", 0)
            If gvViewSymbol <> "" Then
                sisSetStr(sis, 5, UnresourcedOverlay, "_shape$", gvViewSymbol)
                If Math.Abs(gvViewGPointScale) > 0.001 Then sisSetFlt(sis, 5, UnresourcedOverlay, "GPointScaleOverride#", gvViewGPointScale)
            End If
        End If

        ' Timer gives seconds since midnight. The difference at the end is shown only when
        ' gvTimerOn is set.
        Dim startTime As Double = DateAndTime.Timer

        ' The model covers 24 one-hour periods per day. periodDuration is the number of hours
        ' between progress-bar steps.
        Dim numPeriods As Integer = 24
        Dim periodDuration As Integer = 2
        Dim refreshScreen As Integer = 0

        'Model speed is very slow if always refreshing the screen ...refresh only every 2 hours
        Dim progressForm As New frmProcessing
        progressForm.StartPosition = FormStartPosition.CenterScreen
        progressForm.Text = "Calculating..."
        progressForm.Show()
        progressForm.prgBar.Minimum = 1
        ' Maximum is 24 × 7 / 2 + 1 = 85: one step for every two hours of seven days, plus the
        ' starting value of 1.
        progressForm.prgBar.Maximum = (numPeriods * 7 / periodDuration) + 1
        progressForm.prgBar.Value = 1

        ' Indexed by dayCount − 1 (0 to 6) and by the class's position in vehicleClasses. The
        ' composite pass, dayCount 8, gets no sheets.
        Dim exc_WSHs(6, totalNumVc - 1) As Worksheet
        If outputOnePage Then
            'Create the title page
            Dim exc_WSH_Title As Worksheet = exc_WBK.Worksheets.Add
            ' The title sheet is written first. The default Sheet1 to Sheet3 are then deleted, and
            ' the error raised when one of them does not exist is ignored.
            exc_WSH_Title.Name = "Title"
            WriteStationAllocationTitlePage(exc_WSH_Title, "Modelling Station Allocation of Appliances", ARTableName, RSTableName, StTableName)
            exc_WSH_Previous = exc_WSH_Title
            Try
                exc_WBK.Worksheets("Sheet1").delete
                exc_WBK.Worksheets("Sheet2").delete
                exc_WBK.Worksheets("Sheet3").delete
            Catch ex As Exception
                'Ignore
            End Try
        End If

        'Day names
        Dim days() As String = {"Saturday", "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"}

        ' Set the number of days we want to model
        Dim numDays(7) As Integer
        'Check max name length (for the incidentType label in the worksheet
        Dim gvbRotateIncidentTypes As Boolean = GetMaxLenVehicleClass(Appliances) >= 19
        'populate numDays() ...put the first callout day and num of days in that period to the FIRST element
        GetDaysCountAssigned(numDays, ARTableName)

        ' days runs Saturday, Sunday … Saturday, Sunday, so indices 1 to 7 are Sunday to Saturday,
        ' and dayCount − 1 and dayCount + 1 always stay inside the array. For dayCount 1 the
        ' previous day is days(0), Saturday; for 7 the next day is days(8), Sunday.
        ' numDays(dayCount) later sizes bothFirstTwo.
        Dim dayCount As Integer
        ' Passes 1 to 7 are the weekdays. Pass 8 builds no sheets and runs no queries, so its hour
        ' loop only advances the progress bar and flushes the assignment list.
        For dayCount = 1 To 8

            ' With predictFirst12Hours set, the loop leaves before dayCount 2, so only days(1),
            ' Sunday, is modelled.
            If (predictFirst12Hours) Then If (dayCount > 1) Then Exit For 'only moves on once, to add composite sheet

            'for each worksheet (including composite), loop through records in ARtable
            'MODELLING FOR A DAY OF THE WEEK => e.g. model saturdays =>asssumes the incident is starting on that day
            'if incident is dual-staffed - ignore the second vehicle leaving the base station e.g. we wish to find out if the first responders are there before sending the second 'lot'

            Dim baseCounter As Integer = Bases.Count
            ' By the end of the header code this holds the first data row. It is 3 when station
            ' names are output (names in row 1, headings in row 2) and 2 otherwise. Hour h is then
            ' written to row h + assignmentCounter.
            Dim assignmentCounter As Integer = 1    'hour number to display on left hand side of worksheet (also used to index series to plot)

            If dayCount < 8 Then

                If outputOnePage Then

                    'create the worksheet, name it and tell Excel to use it
                    Dim basesCount As Integer = 0

                    ' One sheet is added per vehicle class for this day. basesCount counts classes
                    ' here, not bases, and supplies the second index of exc_WSHs. Rows are later
                    ' written to the sheet at the index SpreadSheetIndex gives for the class.
                    For Each vehicleClassName As String In vehicleClasses

                        'Level 2 Header
                        assignmentCounter = 1


                        'create the worksheet, name it and tell Excel to use it
                        exc_WSHs(dayCount - 1, basesCount) = exc_WBK.Worksheets.Add(, exc_WSH_Previous)
                        ' The sheet name is built from the day name, the class name from
                        ' VehicleClass and the rotate flag. The flag is set when the longest
                        ' vehicle class name among the appliances has 19 or more characters.
                        exc_WSHs(dayCount - 1, basesCount).Name = WorkSheetNamePredictStations(days(dayCount), gvbRotateIncidentTypes, VehicleClass(vehicleClassName))
                        exc_WSH_Previous = exc_WSHs(dayCount - 1, basesCount)

                        'output info headings first time round 
                        If Globals.ExcelFormatting.OutputStationNames Then
                            ' Station names start in column 2 so column 1 stays free for hour
                            ' numbers. They take a whole row above the headings.
                            Dim count As Integer = 2
                            For Each base As BaseLocation In Bases
                                exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, count) = base.BaseName
                                exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, count).HorizontalAlignment = XlHAlign.xlHAlignCenter
                                exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, count).orientation = XlOrientation.xlUpward
                                count += 1
                            Next
                            assignmentCounter += 1
                        End If

                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, 1) = "Hour"
                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, 1).HorizontalAlignment = XlHAlign.xlHAlignRight

                        ' Heading row: column 1 is Hour, then one column per base id in Bases
                        ' order, then Total, Requests and Unresourced, plus Outside for
                        ' StationGround. With 10 bases, Total is column 12, Requests 13,
                        ' Unresourced 14 and Outside 15.
                        Dim baseCount As Integer = 2
                        For Each base As BaseLocation In Bases
                            exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount) = base.BaseId
                            exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).interior.colorindex = Globals.ExcelFormatting.ChartColourIndexHeading
                            If Globals.ExcelFormatting.RotateStationIds Then
                                exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).HorizontalAlignment = XlHAlign.xlHAlignCenter
                                exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).orientation = XlOrientation.xlUpward
                            Else
                                exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).HorizontalAlignment = XlHAlign.xlHAlignRight
                            End If
                            baseCount += 1
                        Next

                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount) = "Total"
                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).HorizontalAlignment = XlHAlign.xlHAlignRight

                        baseCount += 1
                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount) = "Requests"
                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).HorizontalAlignment = XlHAlign.xlHAlignRight

                        baseCount += 1
                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount) = "Unresourced"
                        exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).HorizontalAlignment = XlHAlign.xlHAlignRight

                        If gvIncidentAllocationMethod = "StationGround" Then
                            baseCount += 1
                            exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount) = "Outside"
                            exc_WSHs(dayCount - 1, basesCount).Cells(assignmentCounter, baseCount).HorizontalAlignment = XlHAlign.xlHAlignRight
                        End If

                        assignmentCounter += 1
                        basesCount += 1
                    Next
                End If

                'day value for worksheet label
                progressForm.lblProg.Text = days(dayCount)
            Else
                'day value for worksheet label
                progressForm.lblProg.Text = "Composite"

            End If
            ' Lets the progress form repaint with the new day label before the hour loop starts.
            System.Windows.Forms.Application.DoEvents()

            If OutputTraceToAuditFile Then
                Globals.AuditFileWrite("Predict Demand: " & ExcelFileName, False)
            End If

            Dim hourTestCounter As Integer
            ' Each hour runs its own window query. Marks in the status table last only until the
            ' table is emptied at the end of the hour.
            For hourTestCounter = 0 To numPeriods - 1

                htRecIdToIncAppPos.Clear()  'reset ability to add additional assignments in preference to heirarchy based on based ID order

                If (predictFirst12Hours) Then
                    If (hourTestCounter > 11) Then
                        Exit For
                    End If
                End If

                'used to track vehicle class assignments in audit file
                If OutputTraceToAuditFile Then Globals.AuditFileWrite(days(dayCount) & vbTab & CStr(hourTestCounter), False)

                'List for recordset status update
                Dim msaRecordList As New List(Of String)

                ' The hour as a fraction of a day. Hour 13 gives 13/24 ≈ 0.5417, which FromOADate
                ' turns into 13:00:00. Adding 1/24 − 1/86400 gives 13:59:59, the inclusive end of
                ' the window.
                Dim fractHrs As Double = (hourTestCounter / 24)

                'to keep track of last day of week and reset days done = 1 if next day ...assumes vehicle class can only go to one incident at a time
                If dayCount < 8 Then

                    Dim bothFirstTwo(numDays(dayCount), baseCounter) As Integer

                    For rowCount = 0 To (numDays(dayCount)) - 1
                        For colCount = 0 To baseCounter - 1
                            bothFirstTwo(rowCount, colCount) = 0
                        Next
                    Next

                    Dim startTimeText As String = Format(DateTime.FromOADate(fractHrs), "HH:mm:ss")
                    Dim endTimeText As String = Format(DateTime.FromOADate(fractHrs + (1 / 24) - (1 / 86400)), "HH:mm:ss")

                    'top of sql statement
                    Dim sqlQueryBuilder As New System.Text.StringBuilder
                    ' Two near-identical queries are built. The working query also left-joins the
                    ' status table and, in each of its five branches, keeps only rows with no
                    ' status. The saved view has the same five time branches without that join.
                    Dim sqlViewBuilder As New System.Text.StringBuilder
                    sqlQueryBuilder.Append("SELECT ")
                    sqlViewBuilder.Append("SELECT ")
                    sqlQueryBuilder.Append(ARTableName)
                    sqlViewBuilder.Append(ARTableName)
                    sqlQueryBuilder.Append(".* FROM ")
                    sqlViewBuilder.Append(".* FROM ")

                    sqlQueryBuilder.Append(ARTableName)
                    sqlViewBuilder.Append(ARTableName)
                    sqlQueryBuilder.Append(" LEFT JOIN ")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(" ON ")
                    sqlQueryBuilder.Append(ARTableName)
                    sqlQueryBuilder.Append(".RecordId = ")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(".RecordId")
                    ' Branch 1: requests assigned on this day within the hour.
                    sqlQueryBuilder.Append(" WHERE ((AssignedDayOfWeek='")
                    sqlViewBuilder.Append(" WHERE ((AssignedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount))
                    sqlViewBuilder.Append(days(dayCount))
                    sqlQueryBuilder.Append("') AND (AssignedTime>=#")
                    sqlViewBuilder.Append("') AND (AssignedTime>=#")
                    sqlQueryBuilder.Append(startTimeText)
                    sqlViewBuilder.Append(startTimeText)
                    sqlQueryBuilder.Append("# And AssignedTime<=#")
                    sqlViewBuilder.Append("# And AssignedTime<=#")
                    sqlQueryBuilder.Append(endTimeText)
                    sqlViewBuilder.Append(endTimeText)
                    sqlQueryBuilder.Append("#)")
                    sqlViewBuilder.Append("#)")
                    sqlQueryBuilder.Append(" AND (")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(".Status Is Null)")
                    sqlQueryBuilder.Append(")")
                    sqlViewBuilder.Append(")")

                    ' Branch 2: requests released on this day within the hour.
                    sqlQueryBuilder.Append(" OR ((ReleasedDayOfWeek='")
                    sqlViewBuilder.Append(" OR ((ReleasedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount))
                    sqlViewBuilder.Append(days(dayCount))
                    sqlQueryBuilder.Append("') AND (ReleasedTime>=#")
                    sqlViewBuilder.Append("') AND (ReleasedTime>=#")
                    sqlQueryBuilder.Append(startTimeText)
                    sqlViewBuilder.Append(startTimeText)
                    sqlQueryBuilder.Append("# And ReleasedTime<=#")
                    sqlViewBuilder.Append("# And ReleasedTime<=#")
                    sqlQueryBuilder.Append(endTimeText)
                    sqlViewBuilder.Append(endTimeText)
                    sqlQueryBuilder.Append("#)")
                    sqlViewBuilder.Append("#)")
                    sqlQueryBuilder.Append(" AND (")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(".Status Is Null)")
                    sqlQueryBuilder.Append(")")
                    sqlViewBuilder.Append(")")

                    ' Branch 3: requests assigned on this day at or before the hour's start and
                    ' released the same day after the hour's end, so they are active through the
                    ' whole hour.
                    sqlQueryBuilder.Append(" OR ((AssignedDayOfWeek='")
                    sqlViewBuilder.Append(" OR ((AssignedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount))
                    sqlViewBuilder.Append(days(dayCount))
                    sqlQueryBuilder.Append("') AND (AssignedTime<=#")
                    sqlViewBuilder.Append("') AND (AssignedTime<=#")
                    sqlQueryBuilder.Append(startTimeText)
                    sqlViewBuilder.Append(startTimeText)
                    sqlQueryBuilder.Append("#) AND (ReleasedDayOfWeek='")
                    sqlViewBuilder.Append("#) AND (ReleasedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount))
                    sqlViewBuilder.Append(days(dayCount))
                    sqlQueryBuilder.Append("') AND (ReleasedTime>#")
                    sqlViewBuilder.Append("') AND (ReleasedTime>#")
                    sqlQueryBuilder.Append(endTimeText)
                    sqlViewBuilder.Append(endTimeText)
                    sqlQueryBuilder.Append("#)")
                    sqlViewBuilder.Append("#)")
                    sqlQueryBuilder.Append(" AND (")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(".Status Is Null)")
                    sqlQueryBuilder.Append(")")
                    sqlViewBuilder.Append(")")

                    ' Branch 4: requests assigned on the previous day and released on this day
                    ' after the hour's end. The AssignedTime<=23:59:59 test admits any time of
                    ' day.
                    sqlQueryBuilder.Append(" OR ((AssignedDayOfWeek='")
                    sqlViewBuilder.Append(" OR ((AssignedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount - 1))
                    sqlViewBuilder.Append(days(dayCount - 1))
                    sqlQueryBuilder.Append("') AND (AssignedTime<=#23:59:59#) AND (ReleasedDayOfWeek='")
                    sqlViewBuilder.Append("') AND (AssignedTime<=#23:59:59#) AND (ReleasedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount))
                    sqlViewBuilder.Append(days(dayCount))
                    sqlQueryBuilder.Append("') AND (ReleasedTime>#")
                    sqlViewBuilder.Append("') AND (ReleasedTime>#")
                    sqlQueryBuilder.Append(endTimeText)
                    sqlViewBuilder.Append(endTimeText)
                    sqlQueryBuilder.Append("#)")
                    sqlViewBuilder.Append("#)")
                    sqlQueryBuilder.Append(" AND (")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(".Status Is Null)")
                    sqlQueryBuilder.Append(")")
                    sqlViewBuilder.Append(")")

                    ' Branch 5: requests assigned on this day before the hour's start and released
                    ' on the next day at any time.
                    sqlQueryBuilder.Append(" OR ((AssignedDayOfWeek='")
                    sqlViewBuilder.Append(" OR ((AssignedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount))
                    sqlViewBuilder.Append(days(dayCount))
                    sqlQueryBuilder.Append("') AND (AssignedTime<#")
                    sqlViewBuilder.Append("') AND (AssignedTime<#")
                    sqlQueryBuilder.Append(startTimeText)
                    sqlViewBuilder.Append(startTimeText)
                    sqlQueryBuilder.Append("#) AND (ReleasedDayOfWeek='")
                    sqlViewBuilder.Append("#) AND (ReleasedDayOfWeek='")
                    sqlQueryBuilder.Append(days(dayCount + 1))
                    sqlViewBuilder.Append(days(dayCount + 1))
                    sqlQueryBuilder.Append("') AND (ReleasedTime>=#0:0:0#)")
                    sqlViewBuilder.Append("') AND (ReleasedTime>=#0:0:0#)")

                    sqlQueryBuilder.Append(" AND (")
                    sqlQueryBuilder.Append(tmpTableName)
                    sqlQueryBuilder.Append(".Status Is Null)")
                    sqlQueryBuilder.Append(")")
                    sqlViewBuilder.Append(")")

                    ' Ordering by AssignedDate affects only the view rows. Calls are sorted again
                    ' on Assigned before allocation.
                    sqlQueryBuilder.Append(" ORDER BY AssignedDate")
                    sqlViewBuilder.Append(" ORDER BY AssignedDate")

                    ' The saved copy comes from the view builder, so it shows every request in the
                    ' window whether or not it was allocated.
                    If predictSaveViews Then
                        Dim viewNamePredict As String = predictSaveViewPrefix
                        If viewNamePredict <> "" Then viewNamePredict &= "_"
                        viewNamePredict &= days(dayCount) & Format(hourTestCounter, "00")
                        CreateViewOfQuery(viewNamePredict, sqlViewBuilder.ToString)
                    End If

                    'Create the view for the query
                    Dim viewName As String = "msa" & Globals.GetViewNumber()
                    ' The working view is a stored query, so each later read evaluates it again
                    ' against the status table. Records marked earlier in the hour therefore drop
                    ' out of later classes and passes.
                    CreateViewOfQuery(viewName, sqlQueryBuilder.ToString())

                    Dim incTypeList As New ArrayList
                    ' incTypeList is filled from the whole hour view at level 0. It is then passed
                    ' to the sub-view builder for levels 1 and 2.
                    GetAListOfVehicleClasses(viewName, incTypeList, 0)

                    'do the allocations for the different information levels 
                    For subProcess = 0 To 2    '0 = na, 1 = cat, 2 = risk

                        ' Each of the three passes lists its own vehicle class ids from the hour
                        ' view. Levels 1 and 2 both build their sub-view with
                        ' CreateSubViewOnVcAndIncidentType and incTypeList.
                        Dim outerList As ArrayList

                        outerList = New ArrayList
                        Dim innerList As New ArrayList
                        GetAListOfVehicleClasses(viewName, outerList, subProcess)

                        For Each vehicleClassId As String In outerList

                            If OutputTraceToAuditFile Then
                                Globals.AuditFileWrite(VehicleClass(vehicleClassId), False)
                            End If

                            ' Classes whose pool type is 2 are skipped entirely: no sub-view is
                            ' built, dropped or marked for them.
                            Dim vehiclePoolType As Integer = CheckVehiclePoolForType(Appliances, CInt(vehicleClassId))
                            If vehiclePoolType = 2 Then Continue For

                            ' Speed and first target time come from the appliance pool for this
                            ' class. The target lookup uses the absolute value of the class id,
                            ' while the other lookups use it as given.
                            Dim mph As Double = GetVehicleClassMph(Appliances, CInt(vehicleClassId))
                            Dim target1Time As Double = GetVehicleClassTarget1TimeFromPool(Appliances, Math.Abs(CInt(vehicleClassId)))

                            Dim unresourcedCount As Integer = 0
                            Dim criteriaTextList As String = ""

                            ' criteriaTextList names the sub-view limited to this class. It is
                            ' dropped after the class is processed, whether or not it had calls.
                            If subProcess = 0 Then
                                criteriaTextList = CreateSubViewOnVc(viewName, vehicleClassId)
                            ElseIf subProcess = 1 Then
                                criteriaTextList = CreateSubViewOnVcAndIncidentType(viewName, vehicleClassId, incTypeList)
                            ElseIf subProcess = 2 Then
                                criteriaTextList = CreateSubViewOnVcAndIncidentType(viewName, vehicleClassId, incTypeList)
                            End If

                            ' totalCalls is the number of requests in the sub-view and fills the
                            ' Requests column. When it is zero, no allocation, sheet row or pool
                            ' reload happens for this class.
                            Dim totalCalls As Integer = CInt(Globals.CountRecords(criteriaTextList))

                            If totalCalls > 0 Then

                                ' allocate appliances to bases
                                Dim numVehiclesNotInPool As Integer = -1
                                ' Both counts start at -1 and are passed to
                                ' CountVehiclesInPoolByType. numVehiclesNotInPool is then compared
                                ' with the call count to decide whether stations must be removed.
                                Dim numVehiclesInPool As Integer = -1
                                CountVehiclesInPoolByType(CInt(vehicleClassId), numVehiclesNotInPool, numVehiclesInPool)

                                Dim numBases As Integer = NumBasesWithCapacityForVc(CInt(vehicleClassId))

                                Dim incidentLayerNo As Integer = -1 'view points overlay
                                Dim actualRecordsCount As Long = 0
                                Dim criteriaIgnoredCount As Integer = 0
                                Dim requestsIgnored As Long = 0

                                Select Case gvIncidentAllocationMethod
                                    Case "StationGround"

                                        Dim stationGroundFilter As String = ""
                                        ' MakeStationGroundFilter builds a property filter for
                                        ' this class. An empty string clears the overlay filter
                                        ' instead of applying one.
                                        stationGroundFilter = MakeStationGroundFilter(SgProperty, vehicleClassId)

                                        If stationGroundFilter <> "" Then
                                            sisCreatePropertyFilter(sis, "IAS_StationGround_Filter", stationGroundFilter)
                                            sisSetOverlayFilter(sis, CShort(SgOverlayNo), "IAS_StationGround_Filter")
                                        Else
                                            sisSetOverlayFilter(sis, CShort(SgOverlayNo), "")
                                        End If

                                        ' The sub-view's calls are placed on a points overlay
                                        ' built against the station-ground overlay and its id
                                        ' property. incidentLayerNo is removed once the class has
                                        ' been processed.
                                        incidentLayerNo = SetUpViewPointsOverlayWithContainerFormula(criteriaTextList, sgOverlayName, SgProperty) ' as type is sub-view points

                                        Dim numCalls As Integer = CountCalloutsByBase(incidentLayerNo)
                                        ' When fewer vehicles are outside the pool than
                                        ' CountCalloutsByBase returns, the shortfall is logged
                                        ' with code 2. The difference, for example 7 − 4 = 3, is
                                        ' the number of stations taken out of the filter.
                                        If numVehiclesNotInPool < numCalls Then

                                            ' Record the fact that all bases with available capacity were not used in the algorithm for this vehicle classifs
                                            AddToMessageLog(dayDateErrorLog, days(dayCount), hourTestCounter, 2, CInt(vehicleClassId), numCalls, 0)

                                            Dim resTable As System.Data.DataTable = GroupBases(CollateCalloutsByBase(incidentLayerNo))
                                            Dim sortView As New DataView(resTable)
                                            ' Sorting on Count is ascending, so the stations with
                                            ' the fewest calls are tried for removal first.
                                            sortView.Sort = "Count"

                                            ' Make sure that enough bases can be removed
                                            Dim numBasesToRemove As Integer = numCalls - numVehiclesNotInPool
                                            ' The reduced filter is applied to the station-ground
                                            ' overlay again before the data set is built.
                                            Dim nbr As Integer = 0, snr As Integer = 0
                                            ' snr walks the sorted rows while nbr counts only the
                                            ' bases BaseCanBeRemoved accepts. The loop also stops
                                            ' at the last sorted row.
                                            While nbr < numBasesToRemove AndAlso snr < sortView.Count
                                                Dim bid As String = sortView(snr).Row(0), cnt As Integer = sortView(snr).Row(1)
                                                If BaseCanBeRemoved(bid, CInt(vehicleClassId)) Then
                                                    RemoveBaseFromFilter(stationGroundFilter, bid, SgProperty)
                                                    nbr = nbr + 1
                                                End If
                                                snr = snr + 1
                                            End While

                                            sisCreatePropertyFilter(sis, "IAS_StationGround_Filter", stationGroundFilter)
                                            sisSetOverlayFilter(sis, CShort(SgOverlayNo), "IAS_StationGround_Filter")
                                        Else
                                            ' Seeding runs only when there is no shortfall.
                                            ' requestDay is the hour's start as a day fraction
                                            ' plus 0.00002 day, about 1.7 seconds. The seed count
                                            ' is that percent of the overlay's items rounded down:
                                            ' 57 items at 5% gives Int(2.85) = 2.
                                            If gvUseSeeding Then
                                                Dim requestDay As Double = (hourTestCounter / 24) + 0.00002
                                                Dim iSeeds As Integer = 0
                                                If gvSeedingPercentThreshold > 0.0001 Then
                                                    actualRecordsCount = GetNumItemsInOverlay(incidentLayerNo)
                                                    iSeeds = Int(actualRecordsCount * (gvSeedingPercentThreshold / 100))
                                                End If
                                                SeedAppliances(incidentLayerNo, vehicleClassId, requestDay, iSeeds)
                                            End If
                                        End If

                                        ' CreateDataSetSg returns the calls' data set and reports
                                        ' how many records were read and how many criteria left
                                        ' out. Left-out calls are logged with code 1 and written
                                        ' to the Outside column.
                                        resultSet = CreateDataSetSg(incidentLayerNo, actualRecordsCount, criteriaIgnoredCount)
                                        If criteriaIgnoredCount > 0 Then AddToMessageLog(dayDateErrorLog, days(dayCount), hourTestCounter, 1, CInt(vehicleClassId), actualRecordsCount, criteriaIgnoredCount)

                                    Case "ItnTravelTime", "StraightLine", "PreCalc"

                                        'Table holding one record per incident with X, Y values
                                        resultSet = CreateDataSetDist("SELECT * FROM " & criteriaTextList, gvIncidentAllocationMethod, CInt(vehicleClassId), mph, actualRecordsCount, requestsIgnored)
                                        ' For the distance methods the data set is built straight
                                        ' from the sub-view at the class speed, and the requests
                                        ' it ignores are added to the run total.
                                        CalloutRequestsIgnored += requestsIgnored
                                        Dim resTable As System.Data.DataTable = GroupBases(CollateCalloutsByBase(resultSet.Tables(0)))
                                        Dim sortView As New DataView(resTable)
                                        sortView.Sort = "Count"

                                        ' Here numCalls is the row count of the table grouped by
                                        ' station, not the number of calls in the data set.
                                        Dim numCalls As Integer = resTable.Rows.Count
                                        ' On a shortfall, stations that BaseCanBeRemoved accepts,
                                        ' fewest calls first, get capacity 0 for this class. The
                                        ' data set is then rebuilt, and requests ignored by the
                                        ' rebuild are added to the total as well.
                                        If numVehiclesNotInPool < numCalls Then

                                            ' Make sure that enough bases can be removed
                                            Dim numBasesToRemove As Integer = numCalls - numVehiclesNotInPool
                                            Dim nbr As Integer = 0, snr As Integer = 0
                                            ' snr walks the sorted rows while nbr counts only the
                                            ' bases BaseCanBeRemoved accepts, so skipped bases do
                                            ' not count toward numBasesToRemove. The loop also
                                            ' stops at the last sorted row.
                                            While nbr < numBasesToRemove AndAlso snr < sortView.Count
                                                Dim bid As String = sortView(snr).Row(0), cnt As Integer = sortView(snr).Row(1)
                                                If BaseCanBeRemoved(bid, CInt(vehicleClassId)) Then
                                                    SetBaseCapacity(bid, CInt(vehicleClassId), 0)
                                                    nbr += 1
                                                End If
                                                snr += 1
                                            End While

                                            resultSet.Clear()

                                            resultSet = CreateDataSetDist("SELECT * FROM " & criteriaTextList, gvIncidentAllocationMethod, CInt(vehicleClassId), mph, actualRecordsCount, requestsIgnored)
                                            CalloutRequestsIgnored += requestsIgnored

                                        ElseIf gvUseSeeding Then

                                            Dim requestDay As Double = (hourTestCounter / 24) + 0.00002
                                            Dim iSeeds As Integer = 0
                                            If gvSeedingPercentThreshold > 0.0001 Then
                                                actualRecordsCount = resultSet.Tables(0).Rows.Count
                                                iSeeds = Int(actualRecordsCount * (gvSeedingPercentThreshold / 100))
                                            End If
                                            ' In the distance methods seeding works from the
                                            ' sorted grouped-station view rather than an overlay,
                                            ' and the seed count comes from the data set's row
                                            ' count.
                                            SeedAppliances(sortView, vehicleClassId, requestDay, iSeeds)

                                        End If

                                    Case Else
                                        ' An allocation method not handled above closes the
                                        ' progress form, reports the method and leaves the
                                        ' routine.
                                        progressForm.Close()
                                        progressForm = Nothing
                                        writeExclamation("Unsupported Incident Allocation Method: " & gvIncidentAllocationMethod, MessageBoxIcon.Stop)
                                        Exit Sub

                                End Select

                                ' Sort the calls into assigned time order
                                Dim callsView As New DataView(resultSet.Tables(0))
                                ' Calls are handled in Assigned order, so within one class earlier
                                ' calls are allocated before later ones.
                                callsView.Sort = "Assigned"

                                ' Process all the calls
                                Dim i As Long = 0

                                For Each rowView In callsView
                                    i += 1
                                    Dim assigned As Double = rowView("Assigned")
                                    Dim released As Double = rowView("Released")
                                    ' realeased holds InAttendance, not Released.
                                    ' MakeTheAssignment receives Released minus InAttendance.
                                    Dim realeased As Double = rowView("InAttendance")
                                    Dim station As String = rowView("OwningStation")
                                    Dim mtlXpos As Double = rowView("X")
                                    Dim mtlYpos As Double = rowView("Y")
                                    ' TimeToNearest becomes the travel time when the owning
                                    ' station or the pool at it supplies the appliance, for every
                                    ' method except StationGround.
                                    Dim timeToNearest As Double = rowView("TimeToNearest")

                                    Dim checkVpPoolType As Long = -1
                                    Dim previous As Double = -1
                                    ' The incident number keys appliance positions and route
                                    ' costs, while RecordId is what gets marked processed.
                                    Dim callId As Long = rowView("IncidentNo")
                                    Dim callType As String = rowView("IncidentTypeOriginal")

                                    'Test response times
                                    Dim lifeRiskCategory As String = ""
                                    ' The life-risk category is read only when gvCompatHasLifeRisk
                                    ' is set and the field is not null; otherwise it stays empty.
                                    If gvCompatHasLifeRisk AndAlso Not IsDBNull(rowView("LifeRiskCategory")) Then lifeRiskCategory = CStr(rowView("LifeRiskCategory"))
                                    Dim bestSpecialRT As Double = 0

                                    ' With either limit on, the appliance position saved for this
                                    ' incident earlier in the hour selects the class-response and
                                    ' life-risk targets. A fresh ResponseTarget is created for
                                    ' each call either way.
                                    If gvLimitByIncidentClassResponse Or gvLimitByIncidentLifeRisk Then
                                        savedIncidentAppliancePosition = GetIncidentAppliancePositionHT(callId, htRecIdToIncAppPos)
                                    End If

                                    Dim RelativeTimeTargetClassResponse As New ResponseTarget
                                    If gvLimitByIncidentClassResponse Then GetResponseTarget(RelativeTimeTargetsClassResponse, callType, savedIncidentAppliancePosition, RelativeTimeTargetClassResponse)

                                    Dim RelativeTimeTargetLifeRisk As New ResponseTarget
                                    If gvLimitByIncidentLifeRisk Then GetResponseTarget(RelativeTimeTargetsLifeRisk, lifeRiskCategory, savedIncidentAppliancePosition, RelativeTimeTargetLifeRisk)

                                    ' Order of attempts for a call: an appliance at the owning
                                    ' station; then the nearest neighbour that passes the time
                                    ' tests and has one; then a pool appliance at the owning
                                    ' station if capacity allows; then a pool appliance at the
                                    ' nearest neighbour with room. checkVpPoolType stays -1 until
                                    ' one succeeds.
                                    If CheckVehiclePoolForTypeAtBase(Appliances, CInt(vehicleClassId), station, assigned, checkVpPoolType, bestSpecialRT) Then
                                        If gvIncidentAllocationMethod <> "StationGround" Then previous = timeToNearest
                                    Else
                                        'flag that this was originally allocated to another base, but needs reallocating to nearest available vehicle

                                        'get nearest free appliance, but only if station is not removed for this vehicle class
                                        Dim neighboursRs As System.Data.DataTable
                                        ' Neighbours come from the station-ground overlay for
                                        ' StationGround and from distances for the other methods.
                                        ' Each row holds a base id in column 0 and a distance in
                                        ' column 1.
                                        If gvIncidentAllocationMethod = "StationGround" Then
                                            neighboursRs = FindNeighbours(SgOverlayNo, mtlXpos, mtlYpos, station, CInt(vehicleClassId))
                                        Else
                                            neighboursRs = FindNeighboursByDist(gvIncidentAllocationMethod, vehicleClassId, mph, assigned, mtlXpos, mtlYpos, station)
                                        End If
                                        Dim neighCount As Integer = neighboursRs.Rows.Count
                                        If neighCount > 0 Then
                                            'sort in order of closeness
                                            Dim neighView As New DataView(neighboursRs)
                                            ' Sorting on Distance puts the closest neighbour
                                            ' first, so the first one that qualifies is taken.
                                            neighView.Sort = "Distance"
                                            For Nth = 0 To neighCount - 1    'iterate through l2 recordset comparing length calculated to that already saved
                                                If gvUseNearestN And Nth > NearestN Then Exit For 'nth is zero based
                                                Dim dist As Double = neighView(Nth).Row(1)
                                                If gvIncidentAllocationMethod = "StationGround" Then
                                                    'test time to base is within limit
                                                    dist = dist / 1609.344
                                                    ' Station-ground distances are in metres. Dividing
                                                    ' by 1609.344 gives miles, and miles / mph × 60
                                                    ' gives minutes: 8046.72 m at 30 mph is 5 miles and
                                                    ' 10 minutes. Distances from the other methods reach
                                                    ' the tests unchanged.
                                                    dist = (dist / mph) * 60
                                                End If
                                                ' The time tests receive the factor-scaled first
                                                ' target, the class-response and life-risk targets
                                                ' chosen for this call, and the relative response
                                                ' table name.
                                                If PassesTimeTests(callId, assigned, dist, 0, 0, gvUseTimeLimitFactor, target1Time * gvTimeLimitFactor, gvLimitByIncidentClassResponse, RelativeTimeTargetClassResponse, gvLimitByIncidentLifeRisk, RelativeTimeTargetLifeRisk, relativeResponseTimesTableName) Then
                                                    Dim baseId As String = neighView(Nth).Row(0)
                                                    If CheckVehiclePoolForTypeAtBase(Appliances, CInt(vehicleClassId), baseId, assigned, checkVpPoolType, bestSpecialRT) Then
                                                        ' A neighbour that passes and has an appliance
                                                        ' becomes the call's station. For the distance
                                                        ' methods its distance column also becomes the
                                                        ' travel time, while for StationGround previous
                                                        ' stays -1 until it is set to 0 below.
                                                        station = baseId 'the new station for these appliances
                                                        If gvIncidentAllocationMethod = "StationGround" Then
                                                            Exit For
                                                        Else
                                                            previous = neighView(Nth).Row(1)
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' Pool fallback at the original station. It applies only
                                        ' when the station's capacity for this class exceeds its
                                        ' vehicles of that class and its overall total is under
                                        ' the pool limit, where -1 means no limit. For example,
                                        ' capacity 2 with 1 present and limit 5 with 3 allocated
                                        ' means a pool appliance is tried.
                                        If checkVpPoolType = -1 Then
                                            Dim junk As Integer = CountVehiclesAtBase(Appliances, station, CInt(vehicleClassId), False)
                                            Dim numbergAllocated As Integer = GetBaseCapacity(station, vehicleClassId)
                                            If numbergAllocated > junk Then
                                                'There is still room at this base
                                                Dim baseLimit As Integer = GetBaseMaxAppliancesFromPool(station)
                                                Dim currentNumAllocated As Integer = CountVehiclesAtBase(Appliances, station, 0, False)
                                                If baseLimit = -1 Or currentNumAllocated < baseLimit Then
                                                    'Check there is an appliance in the pool
                                                    'If not in pool ignore, BUT note here incidents are never referred
                                                    checkVpPoolType = CheckVehiclePoolForTypeUnallocated(Appliances, CInt(vehicleClassId), assigned, bestSpecialRT)
                                                    If gvIncidentAllocationMethod <> "StationGround" Then previous = timeToNearest
                                                End If
                                            End If
                                        End If

                                        ' Second pool fallback over the same sorted neighbours and
                                        ' time tests. A neighbour qualifies when its class
                                        ' capacity exceeds its vehicles of that class. If that
                                        ' neighbour has already reached its overall pool limit,
                                        ' the search ends there rather than moving to the next
                                        ' neighbour.
                                        If checkVpPoolType = -1 AndAlso neighCount > 0 Then
                                            'look for the nearest neighbouring base with room for an appliance from the pool
                                            Dim neighView As New DataView(neighboursRs)
                                            neighView.Sort = "Distance"
                                            For Nth = 0 To neighCount - 1
                                                If gvUseNearestN And Nth > NearestN Then Exit For 'nth is zero based
                                                Dim dist As Double = neighView(Nth).Row(1)
                                                If gvIncidentAllocationMethod = "StationGround" Then
                                                    'test time to base is within limit
                                                    dist = dist / 1609.344
                                                    dist = (dist / mph) * 60
                                                End If
                                                If PassesTimeTests(callId, assigned, dist, 0, 0, gvUseTimeLimitFactor, target1Time * gvTimeLimitFactor, gvLimitByIncidentClassResponse, RelativeTimeTargetClassResponse, gvLimitByIncidentLifeRisk, RelativeTimeTargetLifeRisk, relativeResponseTimesTableName) Then
                                                    Dim baseId As String = neighView(Nth).Row(0)
                                                    Dim vehiclesAtNeighbour As Integer = CountVehiclesAtBase(Appliances, baseId, CInt(vehicleClassId), False)
                                                    If GetBaseCapacity(baseId, vehicleClassId) > vehiclesAtNeighbour Then
                                                        Dim neighbourLimit As Integer = GetBaseMaxAppliancesFromPool(baseId)
                                                        Dim neighbourAllocated As Integer = CountVehiclesAtBase(Appliances, baseId, 0, False)
                                                        If Not (neighbourLimit = -1 Or neighbourAllocated < neighbourLimit) Then Exit For
                                                        checkVpPoolType = CheckVehiclePoolForTypeUnallocated(Appliances, CInt(vehicleClassId), assigned, bestSpecialRT)
                                                        station = baseId 'the new station for these appliances
                                                        If gvIncidentAllocationMethod = "StationGround" Then
                                                            Exit For
                                                        Else
                                                            previous = neighView(Nth).Row(1)
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    'Check that the selected appliance fits the criteria...Formula Id, Is Available etc
                                    If checkVpPoolType <> -1 AndAlso passesAdditionalParameters(checkVpPoolType, Appliances, callId, callType, assigned, Bases, mtlXpos, mtlYpos) = False Then
                                        'If the additional parameters are not matched the nearest appliance cannot be used
                                        checkVpPoolType = -1
                                    End If

                                    ' A call is assigned only if an appliance was found and
                                    ' passesAdditionalParameters accepted it. Otherwise it is
                                    ' counted as unresourced.
                                    If checkVpPoolType <> -1 Then
                                        Dim sRTtoSS As Double = 0

                                        Select Case gvIncidentAllocationMethod
                                            Case "StraightLine"
                                                ' StraightLine: when previous is still negative, the
                                                ' time is computed from the call's coordinates to
                                                ' the station's at the class speed.
                                                If previous < 0 Then
                                                    'Get X Y from base table
                                                    Dim baseXpos As Double
                                                    Dim baseYpos As Double
                                                    GetBaseXyFromPool(station, baseXpos, baseYpos)                                    'Get base location
                                                    previous = GetTimeBetween2PointsAtMph(mtlXpos, mtlYpos, baseXpos, baseYpos, mph)
                                                End If

                                            ' For None and StationGround the travel time passed on
                                            ' is 0.
                                            Case "None", "StationGround"
                                                previous = 0    'No previous time to use when nearest incident exceeded call-out request

                                            Case "PreCalc"
                                                ' PreCalc replaces previous with the stored route
                                                ' cost from the station to this incident for the
                                                ' class's formula id, and sRTtoSS is filled as well.
                                                ' A negative cost adds the incident once to
                                                ' routeCostsNotFound for the closing report.
                                                previous = GetRouteCostFromSqlite(gvSqliteCommand, station, CInt(callId), GetFormulaIdFromPool(CInt(vehicleClassId)), sRTtoSS)
                                                If previous < 0 AndAlso Not routeCostsNotFound.Contains(CInt(callId)) Then
                                                    routeCostsNotFound.Add(CInt(callId))
                                                End If

                                            Case Else
                                                ' Any other method stops the whole run and jumps to
                                                ' ModelCleanUp, where the workbook written so far is
                                                ' still saved.
                                                writeExclamation("Unrecognised travel time option in ModelStationAllocation - " & actualTimeStr, MessageBoxIcon.Stop)
                                                stopAllocation = True
                                                GoTo ModelCleanUp
                                        End Select

                                        ' MakeTheAssignment receives the appliance type, chosen
                                        ' station, travel time, call times, category data and
                                        ' coordinates. The call's RecordId is then queued to be
                                        ' marked once the class is done.
                                        MakeTheAssignment(Appliances, Bases, checkVpPoolType, station, previous, callId, assigned, released - realeased, relativeResponseTimesTableName, 0, lifeRiskCategory, callType, bestSpecialRT, mtlXpos, mtlYpos, CInt(vehicleClassId), sRTtoSS)
                                        msaRecordList.Add(CStr(rowView("RecordId")))

                                        ' The updated appliance position for the incident is
                                        ' stored back, so a later request for the same incident in
                                        ' this hour starts from it.
                                        If gvLimitByIncidentClassResponse Or gvLimitByIncidentLifeRisk Then
                                            SetIncidentAppliancePositionHT(callId, htRecIdToIncAppPos, savedIncidentAppliancePosition)
                                        End If

                                    Else
                                        ' Unresourced calls are not added to msaRecordList. They
                                        ' stay unmarked and can appear again in the later passes
                                        ' of this hour.
                                        assignmentNum += 1
                                        unresourcedCount += 1
                                        If OutputTraceToAuditFile Then
                                            Dim criteriaIgnoredStr = New System.Text.StringBuilder
                                            criteriaIgnoredStr.Append("Unable to respond to callout. Record: ")
                                            criteriaIgnoredStr.Append(CStr(rowView("RecordId")))
                                            criteriaIgnoredStr.Append(", Incident: ")
                                            criteriaIgnoredStr.Append(CStr(rowView("IncidentNo")))
                                            Globals.AuditFileWrite(criteriaIgnoredStr.ToString, False)
                                        End If
                                    End If
                                Next 'callout

                                'output remaining call count total for the base numbers and remove this series before proceeding to next time period
                                Dim fullStationsSummarySb As New System.Text.StringBuilder

                                fullStationsSummarySb.Append(days(dayCount))
                                fullStationsSummarySb.Append(", ")
                                fullStationsSummarySb.Append(CStr(hourTestCounter))
                                fullStationsSummarySb.Append(", (")
                                fullStationsSummarySb.Append(vehicleClassId)
                                fullStationsSummarySb.Append(")")

                                For Each base As BaseLocation In Bases
                                    Dim bo As Integer = CountVehiclesAtBase(Appliances, base.BaseId, CInt(vehicleClassId), False)
                                    Dim bi As Integer = CountVehiclesAtBase(Appliances, base.BaseId, CInt(vehicleClassId), True)
                                    fullStationsSummarySb.Append(", ")
                                    fullStationsSummarySb.Append(CStr(bi))
                                    fullStationsSummarySb.Append("/")
                                    fullStationsSummarySb.Append(CStr(bo))
                                Next

                                'delete records for this series
                                sisRemoveOverlay(sis, incidentLayerNo)
                                incidentLayerNo = -1

                                If outputOnePage Then
                                    ' This hour's row goes on the sheet at the class's position in
                                    ' vehicleClasses, at row hour + assignmentCounter; hour 0
                                    ' lands on row 3 when station names are shown.
                                    Dim allocIndex As Integer = SpreadSheetIndex(vehicleClasses, vehicleClassId)
                                    Dim c As Integer = 1

                                    exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c) = hourTestCounter

                                    For Each base As BaseLocation In Bases
                                        c += 1
                                        ' Each base cell holds CountVehiclesAtBase with the True
                                        ' flag for this class and is shaded by value. Values 1, 2
                                        ' and 3 each have their own colour index, 0 is left plain,
                                        ' and any other value uses the higher colour.
                                        Dim baseIsPresent As Integer = CountVehiclesAtBase(Appliances, base.BaseId, CInt(vehicleClassId), True)

                                        exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c) = baseIsPresent

                                        Select Case baseIsPresent
                                            Case 1
                                                exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c).interior.colorindex = Globals.ExcelFormatting.ChartColourIndex1
                                            Case 2
                                                exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c).interior.colorindex = Globals.ExcelFormatting.ChartColourIndex2
                                            Case 3
                                                exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c).interior.colorindex = Globals.ExcelFormatting.ChartColourIndex3
                                            Case 0
                                                'don't highlight
                                            Case Else
                                                exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c).interior.colorindex = Globals.ExcelFormatting.ChartColourIndexHigher
                                        End Select
                                    Next

                                    c += 1

                                    Dim sbSum As New System.Text.StringBuilder
                                    ' Total is a worksheet formula that sums column B through the
                                    ' last base column on the same row, so it follows later edits.
                                    ' With 10 bases on row 5 it spans B5 to the column ExcelColRef
                                    ' gives for 11, also on row 5.
                                    sbSum.Append("=SUM(B")
                                    sbSum.Append(CStr(hourTestCounter + assignmentCounter))
                                    sbSum.Append(":")
                                    sbSum.Append(ExcelColRef(Bases.Count + 1))
                                    sbSum.Append(CStr(hourTestCounter + assignmentCounter))
                                    sbSum.Append(")")

                                    exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c) = (sbSum.ToString)

                                    c += 1
                                    exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c) = totalCalls
                                    c += 1
                                    exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c) = unresourcedCount

                                    ' A non-zero unresourced count is shown in font colour index
                                    ' 3.
                                    If unresourcedCount > 0 Then exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c).font.colorindex = 3

                                    'Add extra column when stationground analysis used.
                                    If gvIncidentAllocationMethod = "StationGround" Then
                                        c += 1
                                        exc_WSHs(dayCount - 1, allocIndex).Cells(hourTestCounter + assignmentCounter, c) = criteriaIgnoredCount
                                    End If
                                End If

                                'IF ASS CHANGED, repopulate pool for each test …easier than amending pool after an allocation 
                                If Not LoadAppliances(RSTableName, Appliances, previousDualStaffingOption, newDualStaffingOption) Then
                                    ' Appliances are reloaded from the resource set after each
                                    ' class with calls, so the next class and hour start from the
                                    ' stored allocations. Bases are reloaded from the stations
                                    ' table. A failed reload stops the run and jumps to cleanup.
                                    stopAllocation = True
                                    GoTo ModelCleanUp
                                End If
                                LoadBases(Bases, StTableName)
                                If incidentLayerNo <> -1 Then sisRemoveOverlay(sis, CShort(incidentLayerNo))

                            End If
                            ' The class sub-view is dropped, and the RecordIds assigned in it are
                            ' written to the status table with this class id so the hour view
                            ' drops them for later passes.
                            sql = "DROP VIEW " & criteriaTextList
                            ExecuteSql(sql, False, 0)
                            MarkRecordsProcessedInStatusTable(tmpTableName, msaRecordList, vehicleClassId)
                            msaRecordList.Clear()
                        Next 'next vehicle class
                    Next 'next allocation type

                    ' The hour view, which now leaves out every marked record, is passed for
                    ' plotting with the day and hour.
                    If createUnresourcedRequestsOverlay Then PlotUnresourcedRequests(viewName, UnresourcedOverlay, days(dayCount), hourTestCounter)

                    'Clean up the temporary table and view
                    sql = "DELETE * FROM " & tmpTableName
                    ' The status table is emptied every hour, so marks only suppress records
                    ' within the same hour. The hour view is then dropped.
                    ExecuteSql(sql, True, 0)

                    sql = "DROP VIEW " & viewName
                    ExecuteSql(sql, True, 0)

                End If   'end of test for appropriate day

                ' Every periodDuration hours (2) the bar moves one step while it is below its
                ' maximum, and the Cancel button is checked. Cancelling sets stopAllocation and
                ' leaves the hour loop, and the day loop then exits as well.
                refreshScreen += 1
                If refreshScreen = periodDuration Then
                    If progressForm.prgBar.Value < progressForm.prgBar.Maximum Then
                        progressForm.prgBar.Value = progressForm.prgBar.Value + 1
                        System.Windows.Forms.Application.DoEvents()
                        refreshScreen = 0
                    End If

                    System.Windows.Forms.Application.DoEvents()

                    If progressForm.CancelClicked Then
                        stopAllocation = True
                        Exit For
                    End If
                End If

                'Bit of code to add the assignments to the temp overlay for the hour 
                If PlotAssignments Then
                    ' The hour's assignments in the list are stamped with the hour and day, and
                    ' the list is emptied so each hour's items are labelled separately.
                    If sisGetListSize(sis, _predictHourAssignmentsList) > 0 Then
                        sis.SetListInt(_predictHourAssignmentsList, "Hour&", hourTestCounter)
                        sis.SetListStr(_predictHourAssignmentsList, "Day$", days(dayCount))
                        sis.EmptyList(_predictHourAssignmentsList)
                    End If
                End If

            Next 'hour number calculations

            'Autofit columns to ensure text displayed
            If dayCount < 8 Then
                If outputOnePage Then
                    ' Columns A through baseCounter + 4 are auto-fitted on each class sheet of the
                    ' day: the hour column, the base columns, Total, Requests and Unresourced. An
                    ' Excel error is logged and the next sheet is tried.
                    For i As Integer = 0 To totalNumVc - 1
                        Dim col As String = ExcelColRef(baseCounter + 4)
                        Try
                            exc_WSHs(dayCount - 1, i).Range("A1", col & "1").EntireColumn.AutoFit()
                        Catch ex As Exception
                            Globals.AuditFileWrite("Excel error whilst setting column widths:", False)
                            Globals.AuditFileWrite(ex.Message, False)
                        End Try
                    Next
                End If
            End If

            If progressForm.CancelClicked Then Exit For
        Next 'next day

' Reached after the last day, after a cancel, or by GoTo when an appliance reload fails or the
' travel-time method is not handled. Every path that arrives here saves the workbook.
ModelCleanUp:
        'delete temporary table
        sql = "DROP TABLE " & tmpTableName
        ' Dropping the status table and the optional relative response table is done without
        ' checking for failure.
        ExecuteSql(sql, False, 0)

        If relativeResponseTimesTableName <> "" Then
            sql = "DROP TABLE " & relativeResponseTimesTableName
            ExecuteSql(sql, False, 0)
        End If

        ' The station-ground filter is cleared whenever SgOverlayNo is set, and the progress bar
        ' is shown full before the form closes.
        If SgOverlayNo <> -1 Then sisSetOverlayFilter(sis, CShort(SgOverlayNo), "")
        progressForm.prgBar.Value = progressForm.prgBar.Maximum
        System.Windows.Forms.Application.DoEvents()

        If gvLimitByIncidentClassResponse Then RelativeTimeTargetsClassResponse.Clear()
        If gvLimitByIncidentLifeRisk Then RelativeTimeTargetsLifeRisk.Clear()

        progressForm.Close()
        progressForm = Nothing

        ' Run-scoped state is released so the next run starts fresh; LineSegments is also emptied.
        _namedPeriods = Nothing
        _additParams = Nothing
        _listOfShifts.Clear()

        LineSegments.Clear()

        ' Redraw, switched off during the run, is restored, and the map is redrawn if either
        ' output overlay exists.
        sisSetInt(sis, 4, 0, "_bRedraw&", True)
        If PlotOverlay >= 0 Or UnresourcedOverlay >= 0 Then sisRedraw(sis, 1)
        If gvIncidentAllocationMethod = "StationGround" Then RestoreOverlaysStatus()
        If gvIncidentAllocationMethod = "PreCalc" Then Globals.CloseGvSqliteDb()

        'Write Workbook to disk and close
        If outputOnePage Then
            ' Names ending in .xlsx are saved in the Open XML format, and any other name in the
            ' older Excel 5 format. The chosen extension is stored in the profile.
            If ExcelFileName.EndsWith(".xlsx") Then
                exc_WBK.SaveAs(ExcelFileName, XlFileFormat.xlOpenXMLWorkbook)
                sisSetProfileStr(sis, $"WorkloadModeller::Excel::Extension$", "xlsx")
            Else
                'assume the file extension is .xls as the name doesn't specify .xlsx but it may specify another 3 character extension
                exc_WBK.SaveAs(ExcelFileName, XlFileFormat.xlExcel5)
                sisSetProfileStr(sis, $"WorkloadModeller::Excel::Extension$", "xls")
            End If
            exc_WBK.Close()
        End If
        ' Quitting and then releasing the COM object ends this routine's hold on the Excel
        ' instance it started.
        exc_App.Quit()
        If System.Runtime.InteropServices.Marshal.IsComObject(exc_App) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(exc_App)

        'Get and display elapsed time
        Dim elapsedTime As Double
        ' Elapsed time is the difference between two Timer readings in seconds.
        elapsedTime = DateAndTime.Timer - startTime
        If gvTimerOn Then
            writeExclamation(Format(elapsedTime, "0.00") & "s", MessageBoxIcon.Asterisk)
        End If

        ' The final message reads "interrupted" whenever stopAllocation was set, whether by Cancel
        ' or by a stop inside the loop.
        Dim s As String = "Model complete. "
        If stopAllocation Then
            s = "Model interrupted. "
        End If
        writeExclamation(s & "Output is '" & Utils.GetFileNameFromFullPath(ExcelFileName) & "'", MessageBoxIcon.Asterisk)

        ' Incidents without route costs are listed in the audit file, each once and numbered from
        ' 1. The message gives the count in singular or plural form.
        If routeCostsNotFound.Count > 0 Then
            AuditFile.WriteLine("Routes to the following incidents are not in the " &
                    "routecost database", False)
            Dim count As Integer = 0
            For Each incId As Integer In routeCostsNotFound
                count += 1
                AuditFile.WriteLine(String.Format("{0}) {1}", count, incId))
            Next
            Dim notInSqliteDbStr = "1 incident is not in the routecosts database"
            If routeCostsNotFound.Count > 1 Then notInSqliteDbStr = String.Format("{0} incidents are not in the routecosts database", routeCostsNotFound.Count)
            writeExclamation(notInSqliteDbStr & vbCrLf & vbCrLf &
                             "See audit file for details" & vbCrLf &
             AuditFileName, MessageBoxIcon.Asterisk)
        End If
        ' The total ignored by CreateDataSetDist only triggers a message pointing to the audit
        ' file.
        If CalloutRequestsIgnored > 0 Then
            writeExclamation("Some appliance requests had to be ignored" & vbCrLf & vbCrLf & "See audit file for details:" & vbCrLf & AuditFileName, MessageBoxIcon.Asterisk)
        End If

        ' The model type is cleared last, after all output and messages.
        _modelType = ModelType.None

    End Sub

End Module
