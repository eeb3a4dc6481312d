' Builds Excel comparison workbooks across a list of scenarios from data held in SQLite.
' _compareAttendanceTargets gathers every scenario's targets into one list, finds which scope
' types the base case (workbookId 0) has, and writes one worksheet for each type present, plus an
' "Other" sheet for the scopes in _scopesNotInWmdb. _compareUus writes eight sheets per scenario
' after a title page. Both save to the given path, then quit and release Excel. The two helpers
' split appliance scope text against the shared station, class and shift lists, or look an
' appliance's base and class up in the database.
Imports System.Text.RegularExpressions
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Data.SQLite

Partial Public Class wmWorkbook

#Region "Class-level Variables"
#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Both outputs start empty and stay empty when no record is found. A class stored as
    ''' "UNKNOWN", in any case, is also returned empty. A Nothing name is treated as "", and single
    ''' quotes are doubled so the name stays inside the SQL literal.
    ''' </summary>
    Private Sub _getApplianceHistoricDetails(appName As String, ByRef appStation As String, ByRef appClass As String)
        appStation = ""
        appClass = ""

        'Get base association for appliance
        Dim listAppBase = readSingleRecordFromDatabase("tblApplianceBaseAssociation", "BaseId", String.Format("VehicleId='{0}'", If(appName, "").Replace("'", "''")), True)
        ' Only the first value returned is used, so with several base rows the first one wins.
        If listAppBase.Count > 0 Then appStation = listAppBase(0)
        listAppBase.Clear()

        'Get appliance vehicle class
        listAppBase = readSingleRecordFromDatabase("tblAppliances INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk", "tblVehicleClasses.VehicleClass", String.Format("VehicleId='{0}'", If(appName, "").Replace("'", "''")), True)
        ' The upper-cased check keeps "Unknown" or "unknown" from being returned as a real class.
        If listAppBase.Count > 0 AndAlso listAppBase(0).ToUpper <> "UNKNOWN" Then appClass = listAppBase(0)


    End Sub


    ''' <summary>
    ''' Returns True when the scope text is matched, and sets the outputs that were recognised.
    ''' appNumber is set as soon as the regex matches, so it can hold a number even when the result
    ''' is False. Example, with "NORTH", "PUMP" and "RED" in the lists: "12 (NORTH - PUMP - RED)"
    ''' gives 12, NORTH, PUMP, RED and True.
    ''' </summary>
    Private Function _decodeApplianceScope(ScopeValue As String, ByRef appNumber As Integer, ByRef appStation As String, ByRef appClass As String, ByRef appShift As String) As Boolean
        Dim bOK = False
        appNumber = -1
        appStation = ""
        appClass = ""
        appShift = ""

        'Appliance scopes should be in format "appNumber (appStation-appClass)". If shift is set it will have on the form: "appNumber (appStation-appClass-appShift)", so there should be a hyphen
        Dim regexAppScope As New Regex("^(?<AppNo>\d+)\s*\((?<VehInfo>.+-.+)\)$", RegexOptions.IgnoreCase)

        If regexAppScope.IsMatch(ScopeValue) Then
            Dim matchAppScope = regexAppScope.Match(ScopeValue)
            appNumber = CInt(matchAppScope.Groups("AppNo").Value)

            Dim appStationAndClass = matchAppScope.Groups("VehInfo").Value
            'Only want to work in upper case
            Dim vehInfo = appStationAndClass.ToUpper

            Dim matchStation As String = Nothing
            ' The first list entry that prefixes the text wins, so the list order matters. If
            ' "NORTH" comes before "NORTHGATE", then "NORTHGATE - PUMP" takes the station NORTH.
            ' Entries are compared with the upper-cased text.
            For Each s In _listStations
                If vehInfo.StartsWith(s) Then
                    matchStation = s
                    Exit For
                End If
            Next

            If Not String.IsNullOrWhiteSpace(matchStation) Then
                'Remove matched station and add 3 chars to represent " - "
                Dim vehClassAndShift = vehInfo.Substring(matchStation.Length + 3, vehInfo.Length - matchStation.Length - 3)

                Dim vehClass As String = Nothing
                For Each v In _listVehicleClasses
                    If vehClassAndShift.StartsWith(v) Then
                        vehClass = v
                        Exit For
                    End If
                Next

                ' For "PUMP - RED", the class length is 4, and 10 > 7, so a shift follows. Here
                ' the shift is taken from index 7, which gives "RED".
                If vehClass IsNot Nothing AndAlso vehClassAndShift.Length > vehClass.Length + 3 Then
                    'We have a shift
                    Dim shift = vehClassAndShift.Substring(vehClass.Length + 3, vehClassAndShift.Length - vehClass.Length - 3)

                    Dim matchShift As String = Nothing
                    For Each sh In _listShifts
                        ' The shift must equal a list entry exactly. Any extra text means no
                        ' match, and the result stays False.
                        If sh = shift Then
                            matchShift = sh
                            Exit For
                        End If
                    Next

                    If Not IsNothing(matchShift) Then
                        'We've got a shift
                        appStation = matchStation
                        appClass = vehClass
                        appShift = matchShift
                        bOK = True
                    End If

                Else
                    'We only have station and class information - if the class is null then the scope is probably not an appliance!
                    appStation = matchStation
                    ' vehClass can be Nothing here, so the result is True while appClass is
                    ' Nothing.
                    appClass = vehClass
                    bOK = True

                End If
            End If


        End If

        Return bOK

    End Function


    ''' <summary>
    ''' The scope-type flags are read only from base case rows, so a type present only in other
    ''' scenarios gets no sheet.
    ''' </summary>
    Private Sub _compareAttendanceTargets(sqlCommand As SQLiteCommand, scenarios As List(Of wmWorkbook), outputFile As String)

        'Create a list to hold the targets for the compare attendance spreadsheet
        Dim allScenarioTargets = New List(Of attendanceTarget)
        'Add targets for all scenarios, starting with the first scenario (base case)
        For i = 1 To scenarios.Count
            ' i is the scenario's 1-based position. Every scenario's targets go into one list,
            ' which the sheet writers then compare against the base case targets.
            _addTargetsToList(sqlCommand, i, allScenarioTargets, _baseCaseAttendanceTargets)
        Next

        Dim bBrigadeScope = (0 < CountRecordsInSqlite(sqlCommand, String.Format("tblCompatt WHERE workbookId=0 AND ScopeType='{0}'", "BRIGADE")))
        Dim bStationScope = (0 < CountRecordsInSqlite(sqlCommand, String.Format("tblCompatt WHERE workbookId=0 AND ScopeType='{0}'", "STATION")))
        Dim bVehClassScope = (0 < CountRecordsInSqlite(sqlCommand, String.Format("tblCompatt WHERE workbookId=0 AND ScopeType='{0}'", "VEHICLE CLASS")))
        Dim bApplianceScope = (0 < CountRecordsInSqlite(sqlCommand, String.Format("tblCompatt WHERE workbookId=0 AND ScopeType='{0}'", "APPLIANCE")))

        'Create excel app and workBook, add "Title Page" worksheet: shows selected scenarios
        Dim excelApp As Excel.Application
        ' Excel is started late-bound through COM. It is quit and released at the end of this
        ' method.
        excelApp = CreateObject("Excel.Application")
        Dim wb As Excel.Workbook = excelApp.Workbooks.Add
        ' This sheet becomes the title page. Each later sheet is added after the one before, which
        ' keeps the tab order.
        Dim ws As Excel.Worksheet = wb.Worksheets.Add
        WriteCompareTitlePage(ws, scenarios)

        'Now add a worksheet to hold attendance targets
        Dim wsTarget As Excel.Worksheet = wb.Worksheets.Add(, ws)

        'Create a shaded cell style here so that Columns.AutoFit() works properly when "deleting" shaded cells below
        wb.Styles.Add("shadedCell").Interior.Color = ColorTranslator.ToOle(Color.LightGray)

        Dim rowIndex = 1
        Dim basecaseRequired = False

        ' basecaseRequired only records that the current target sheet is already used. While it is
        ' False, the first section writes onto the empty sheet added above, and each later section
        ' adds a new sheet after it.
        If bBrigadeScope Then
            wsTarget.Name = "Brigade"
            _writeCompareAttendanceMainHeader(wsTarget, scenarios, rowIndex, False, False)
            _writeCompareAttendanceColumnTitles(wsTarget, scenarios.Count, rowIndex, False, False)
            _compareAttendanceTargets_1(sqlCommand, wsTarget, rowIndex, "BRIGADE", _baseCaseAttendanceTargets, allScenarioTargets, scenarios.Count, "")
            ' Borders run from row 1 to the row before rowIndex, which is the row after the last
            ' one written.
            _writeCompareAttendanceBorders(wsTarget, scenarios.Count, 1, rowIndex - 1, False, False)
            wsTarget.Columns.AutoFit()
            basecaseRequired = True
        End If

        If bStationScope Then
            ' Not filtered by workbook, so a station scope from any scenario is listed once, in
            ' alphabetical order.
            Dim stationScope = PopulateListFromSqliteColumn(sqlCommand, String.Format("SELECT scope FROM tblcompatt WHERE scopetype='{0}' GROUP BY scope ORDER BY scope ASC", "STATION"))
            If basecaseRequired Then wsTarget = wb.Worksheets.Add(, wsTarget)
            wsTarget.Name = "Stations"
            rowIndex = 1
            _writeCompareAttendanceMainHeader(wsTarget, scenarios, rowIndex, False, False)
            _writeCompareAttendanceColumnTitles(wsTarget, scenarios.Count, rowIndex, False, False)
            For Each sc In stationScope
                _compareAttendanceTargets_1(sqlCommand, wsTarget, rowIndex, "STATION", _baseCaseAttendanceTargets, allScenarioTargets, scenarios.Count, sc)
            Next
            _writeCompareAttendanceBorders(wsTarget, scenarios.Count, 1, rowIndex - 1, False, False)
            wsTarget.Columns.AutoFit()
            basecaseRequired = True
        End If

        If bVehClassScope Then
            Dim vehClassScope = PopulateListFromSqliteColumn(sqlCommand, String.Format("SELECT scope FROM tblcompatt WHERE scopetype='{0}' GROUP BY scope ORDER BY scope ASC", "VEHICLE CLASS"))
            If basecaseRequired Then wsTarget = wb.Worksheets.Add(, wsTarget)
            wsTarget.Name = "Vehicle Classes"
            rowIndex = 1
            _writeCompareAttendanceMainHeader(wsTarget, scenarios, rowIndex, False, False)
            _writeCompareAttendanceColumnTitles(wsTarget, scenarios.Count, rowIndex, False, False)
            For Each sc In vehClassScope
                _compareAttendanceTargets_1(sqlCommand, wsTarget, rowIndex, "VEHICLE CLASS", _baseCaseAttendanceTargets, allScenarioTargets, scenarios.Count, sc)
            Next
            _writeCompareAttendanceBorders(wsTarget, scenarios.Count, 1, rowIndex - 1, False, False)
            wsTarget.Columns.AutoFit()
            basecaseRequired = True
        End If

        If bApplianceScope Then
            ' A result of 0 lists appliances alphabetically by scope text. Any other value orders
            ' them by ApplianceStation, then ApplianceNumber.
            Dim ApplianceHistoric = _workBookApplianceHistoric(sqlCommand, 0)
            Dim applianceScope As List(Of String) = Nothing
            If ApplianceHistoric = 0 Then
                'All appliance scopes should read the form "VehicleName (Base - HyphenClass)" but its possible that a scope is entered in the database directly
                applianceScope = PopulateListFromSqliteColumn(sqlCommand, String.Format("SELECT scope FROM tblcompatt WHERE scopetype='{0}' AND WorkBookId=0 GROUP BY scope ORDER BY scope ASC", "APPLIANCE"))
            Else
                'All appliance scopes should read the form "VehicleName (Base - HyphenClass)" but its possible that a scope is entered in the database directly
                applianceScope = PopulateListFromSqliteColumn(sqlCommand, String.Format("SELECT scope FROM tblcompatt WHERE scopetype='{0}' AND WorkBookId=0 GROUP BY scope ORDER BY ApplianceStation, ApplianceNumber ASC", "APPLIANCE"))
            End If
            ' True when another scenario has an appliance scope absent from the base case. The
            ' header, column, ruler and border writers are then told to lay out the extra columns
            ' for those rows.
            Dim bScopeTBC = (0 < CountRecordsInSqlite(sqlCommand, "tblCompAtt WHERE ScopeType='APPLIANCE' AND workBookId<>0 AND Scope NOT IN (Select Scope FROM tblCompAtt WHERE ScopeType='APPLIANCE' AND workBookId=0 GROUP BY Scope)"))

            If basecaseRequired Then wsTarget = wb.Worksheets.Add(, wsTarget)
            wsTarget.Name = "Appliances"
            rowIndex = 1
            _writeCompareAttendanceMainHeader(wsTarget, scenarios, rowIndex, bScopeTBC, False)
            _writeCompareAttendanceColumnTitles(wsTarget, scenarios.Count, rowIndex, bScopeTBC, False)
            For Each sc In applianceScope
                _compareAttendanceTargets_Appliances(sqlCommand, wsTarget, rowIndex, "APPLIANCE", _baseCaseAttendanceTargets, allScenarioTargets, scenarios.Count, sc, bScopeTBC)
            Next

            applianceScope.Clear()

            If ApplianceHistoric = 0 Then
                ' Second pass over scopes from the non-base scenarios. Rows named 'Total' or 'No
                ' target' are ignored when choosing them.
                applianceScope = PopulateListFromSqliteColumn(sqlCommand, String.Format("SELECT scope FROM tblcompatt WHERE scopetype='{0}' AND WorkBookId<>0 AND TargetName NOT IN ('Total', 'No target') GROUP BY scope ORDER BY scope ASC", "APPLIANCE"))
            Else
                applianceScope = PopulateListFromSqliteColumn(sqlCommand, String.Format("SELECT scope FROM tblcompatt WHERE scopetype='{0}' AND WorkBookId<>0 AND TargetName NOT IN ('Total', 'No target') GROUP BY scope ORDER BY ApplianceStation, ApplianceNumber ASC", "APPLIANCE"))
            End If
            If applianceScope.Count > 0 Then
                ' Leaves a blank row before the ruler that separates these rows from the base case
                ' rows above.
                rowIndex = rowIndex + 1
                _writeCompareAttendanceBasecaseRuler(wsTarget, scenarios.Count, rowIndex, bScopeTBC)
                For Each sc In applianceScope
                    _compareAttendanceTargets_Appliances(sqlCommand, wsTarget, rowIndex, "APPLIANCE", _baseCaseAttendanceTargets, allScenarioTargets, scenarios.Count, sc, bScopeTBC)
                Next
            End If

            _writeCompareAttendanceBorders(wsTarget, scenarios.Count, 1, rowIndex - 1, bScopeTBC, False)
            wsTarget.Columns.AutoFit()
            ' Runs after AutoFit, so its widths are not overwritten by the fit.
            _writeCompareAttendanceColumnAdjust(wsTarget, scenarios.Count, bScopeTBC)
            basecaseRequired = True
        End If

        ' Scopes collected in _scopesNotInWmdb go on their own sheet, under the scope type "NOT IN
        ' WM DB".
        If _scopesNotInWmdb.Count > 0 Then
            If basecaseRequired Then wsTarget = wb.Worksheets.Add(, wsTarget)
            wsTarget.Name = "Other"
            rowIndex = 1
            _writeCompareAttendanceMainHeader(wsTarget, scenarios, rowIndex, False, False)
            _writeCompareAttendanceColumnTitles(wsTarget, scenarios.Count, rowIndex, False, False)
            For Each sc In _scopesNotInWmdb
                _compareAttendanceTargets_1(sqlCommand, wsTarget, rowIndex, "NOT IN WM DB", _baseCaseAttendanceTargets, allScenarioTargets, scenarios.Count, sc)
            Next
            _writeCompareAttendanceBorders(wsTarget, scenarios.Count, 1, rowIndex - 1, False, False)
            basecaseRequired = True
            wsTarget.Columns.AutoFit()
        End If

        ' The list is set to Nothing here, so it must be filled again before this method runs
        ' another time.
        _scopesNotInWmdb.Clear()
        _scopesNotInWmdb = Nothing

        ' The title page sits first, so index 2 opens the workbook on the first results sheet.
        wb.Worksheets(2).activate()

        DeleteUnwantedSheets(wb)

        ' EndsWith is case-sensitive, so "out.XLSX" or "out.xls" is saved in the Excel 5 format.
        If outputFile.EndsWith(".xlsx") Then
            wb.SaveAs(outputFile, Excel.XlFileFormat.xlOpenXMLWorkbook)
        Else
            wb.SaveAs(outputFile, Excel.XlFileFormat.xlExcel5)
        End If
        wb.Close()
        wb = Nothing

        excelApp.Quit()
        ' Releasing the COM reference and collecting twice lets the Excel process exit. The second
        ' collection reclaims objects freed by the finalizers.
        If System.Runtime.InteropServices.Marshal.IsComObject(excelApp) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(excelApp)
        excelApp = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()

    End Sub


    ''' <summary>
    ''' Eight sheets are written for each scenario, each placed after the previous one so the tab
    ''' order follows scenario and index. Scenario 2 with index 0 is named "S2-Base " followed by
    ''' _daySheetNameShort(0).
    ''' </summary>
    Private Sub _compareUus(sqlCommand As SQLiteCommand, scenarios As List(Of wmWorkbook), outputFile As String)

        'Build lists of base case and non-basecase stations
        Dim baseCaseStations = PopulateListFromSqliteColumn(sqlCommand, "SELECT stationName FROM tblStations WHERE inBaseCase='YES' ORDER BY Id")
        Dim nonBaseCaseStations = PopulateListFromSqliteColumn(sqlCommand, "SELECT stationName FROM tblStations WHERE inBaseCase='NO' ORDER BY Id")

        'Create excel app and workBook, add "Title Page" worksheet
        Dim excelApp As Excel.Application
        excelApp = CreateObject("Excel.Application")
        Dim wb As Excel.Workbook = excelApp.Workbooks.Add()
        Dim ws As Excel.Worksheet = wb.Worksheets.Add
        WriteCompareTitlePage(ws, scenarios)

        Dim UusWorkSheet As Excel.Worksheet
        Dim prevWorkSheet = ws

        'Now create a new sheet for each day
        wb.Styles.Add("shadedCell").Interior.Color = ColorTranslator.ToOle(Color.LightGray)
        ' Both styles are created once on the workbook, so every sheet written by the per-day
        ' overload can use them by name.
        wb.Styles.Add("blackCell").Interior.Color = ColorTranslator.ToOle(Color.Black)

        Dim wbCount = 0
        For Each tempWb In scenarios

            wbCount += 1

            For index = 0 To 7

                UusWorkSheet = wb.Worksheets.Add(, prevWorkSheet)
                UusWorkSheet.Name = String.Format("S{0}-Base {1}", wbCount, _daySheetNameShort(index))

                _compareUus(sqlCommand, UusWorkSheet, baseCaseStations, nonBaseCaseStations, wbCount, index)

                prevWorkSheet = UusWorkSheet

            Next

        Next

        ' Opens the saved workbook on the title page.
        wb.Worksheets(1).activate()

        DeleteUnwantedSheets(wb)

        'Save it
        If outputFile.EndsWith(".xlsx") Then
            wb.SaveAs(outputFile, Excel.XlFileFormat.xlOpenXMLWorkbook)
        Else
            wb.SaveAs(outputFile, Excel.XlFileFormat.xlExcel5)
        End If
        wb.Close()
        wb = Nothing

        'Now quit Excel
        excelApp.Quit()
        If System.Runtime.InteropServices.Marshal.IsComObject(excelApp) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(excelApp)
        excelApp = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()

    End Sub


#End Region

End Class
