Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports Talbenor.SIS.GisLink.Library


Partial Module Globals

    'general global variables


#Region "New Stuff"
    Public Function WriteFiltersToExcel(ByVal sis As MapModeller, ByVal exws As Excel.Worksheet, ByVal rowNo As Integer, ByRef filterTextAsString As String, Optional ByVal specialDate As DateTime = Nothing) As Integer

        ' routine to get the filters used and print these on both the output sheet on the Excel spreadsheet, and also as a string to help with the final report when it goes to the helpdesk
        'gather the filters together
        Dim dateFileterOnAfterOn As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No")
        ' Only the exact value "Yes" turns a filter on. A missing key falls back to "No".
        Dim applyDateFilterOnAfter As Boolean = dateFileterOnAfterOn = "Yes"

        Dim dateFilterBeforeOn As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No")
        Dim applyDateFilterBefore As Boolean = dateFilterBeforeOn = "Yes"

        Dim dateFilterOnAfterdate As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", "")
        Dim dateFilterBeforeDate As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", "")

        Dim applyIncidentTypeFilterSpatial As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No")
        Dim applySpatialFilterSpatial As Boolean = applyIncidentTypeFilterSpatial = "Yes"

        Dim applyIncidentTypeFilterActual As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No")
        Dim actualTypeFilterOn As Boolean = applyIncidentTypeFilterActual = "Yes"
        Dim filterIncidentTypeActual As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")

        Dim applyIncidentTypeFilterOriginal As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No")
        Dim originalTypeFilterOn As Boolean = applyIncidentTypeFilterOriginal = "Yes"
        Dim filterIncidentTypeOriginal As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")

        Dim applyApplianceFilter As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No")
        Dim vehicleTypeFilterOn As Boolean = applyApplianceFilter = "Yes"
        Dim filterApplianceType As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")

        ' This key is spelled the same way in WriteFiltersToAuditFile. Both routines must read the
        ' same profile entries or they will report different filters.
        Dim applyStationFilter As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No")
        Dim stationFilterOn As Boolean = applyStationFilter = "Yes"
        Dim filterStation As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")

        Dim applyLifeRiskFilter As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No")
        Dim lifeRiskFilterOn As Boolean = applyLifeRiskFilter = "Yes"
        Dim filterLifeRisk As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")

        'create the string var and append the filter details to it before returning it
        Dim sb As New System.Text.StringBuilder
        ' Rows rowNo to rowNo + 7 are used: a heading row and then one row per filter. The last
        ' row is returned, so a caller passing 5 gets back 12 and should continue at 13.
        Dim rno As Integer = rowNo
        ' With exws Nothing, only the summary string is built and the row numbers still advance.
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Filters"
        End If
        sb.Append("Filters: ")

        '-------------Writes out Date Filter filter to String--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Date range:"
        End If
        sb.Append("Date range: ")
        ' The Optional default Nothing is Date.MinValue, so any call without a specialDate takes
        ' this branch and reports the profile date settings.
        If specialDate = Date.MinValue Then
            If applyDateFilterOnAfter = False And applyDateFilterBefore = False Then
                If Not IsNothing(exws) Then
                    exws.Cells(rno, 2) = "No filter, all dates included"
                End If
                sb.Append("No filter, all dates included.")
            ElseIf applyDateFilterOnAfter = True Then
                If applyDateFilterBefore Then
                    If Not IsNothing(exws) Then
                        exws.Cells(rno, 2) = "Dates on/after " & DateFromAccessDate(dateFilterOnAfterdate) & " and before " & DateFromAccessDate(dateFilterBeforeDate)
                    End If
                    sb.Append("Dates on/after " & DateFromAccessDate(dateFilterOnAfterdate) & " and before " & DateFromAccessDate(dateFilterBeforeDate) & ".")
                Else
                    If Not IsNothing(exws) Then
                        exws.Cells(rno, 2) = "Dates on/after " & DateFromAccessDate(dateFilterOnAfterdate)
                    End If
                    sb.Append("Dates on/after " & DateFromAccessDate(dateFilterOnAfterdate) & ".")
                End If
            Else
                If applyDateFilterBefore Then
                    If Not IsNothing(exws) Then
                        exws.Cells(rno, 2) = " Dates before " & DateFromAccessDate(dateFilterBeforeDate)
                    End If
                    sb.Append(" Dates before " & DateFromAccessDate(dateFilterBeforeDate) & ".")
                End If
            End If
        Else
            If Not IsNothing(exws) Then
                ' LongDate formatting follows the current culture, so the text differs between
                ' machines.
                exws.Cells(rno, 2) = FormatDateTime(specialDate, DateFormat.LongDate)
                exws.Cells(rno, 3) = "(extended date filter)"
            End If
            sb.Append("Date: " & FormatDateTime(specialDate, DateFormat.LongDate) & "(extended date filter)")
        End If

        '-------------Write out Spatial Filter filter to String--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Spatial Filter:"
        End If
        sb.Append(" Spatial Filter: ")
        If applySpatialFilterSpatial = True Then
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "Has been applied"
            End If
            sb.Append("Has been applied.")

        Else
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "No filter, all incident co-ordinates"
            End If
            sb.Append("No filter, all incident co-ordinates.")
        End If

        '-------------Write Incident Type Filter to String  (Actual Column)--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Actual Incident Type:"
        End If
        sb.Append(" Actual Incident Type: ")
        If actualTypeFilterOn = True Then
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = filterIncidentTypeActual
            End If
            sb.Append(filterIncidentTypeActual & ".")
        Else
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "No filter, all types included"
            End If
            sb.Append("No filter, all types included.")
        End If

        '-------------Write Incident Type Filter to String  (Original Column)--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Original Incident Type:"
        End If
        sb.Append(" Original Incident Type: ")
        If originalTypeFilterOn = True Then
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = filterIncidentTypeOriginal
            End If
            sb.Append(filterIncidentTypeOriginal & ".")
        Else
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "No filter, all types included"
            End If
            sb.Append("No filter, all types included.")
        End If

        '-------------Write Vehcile filter to Excel--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Appliance type:"
        End If
        sb.Append(" Appliance type: ")
        If vehicleTypeFilterOn = True Then
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = filterApplianceType
            End If
            sb.Append(filterApplianceType & ".")
        Else
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "No filter, all types included"
            End If
            sb.Append("No filter, all types included.")
        End If

        '-------------Write station filter to Excel--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Stations:"
        End If
        sb.Append(" Stations: ")
        If stationFilterOn = True Then
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = filterStation
            End If
            sb.Append(filterStation & ".")
        Else
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "No filter, all stations included"
            End If
            sb.Append("No filter, all stations included.")
        End If

        '-------------Write life risk filter to Excel--------------------------
        rno += 1
        If Not IsNothing(exws) Then
            exws.Cells(rno, 1) = "Life Risk:"
        End If
        sb.Append(" Life Risk: ")
        If lifeRiskFilterOn = True Then
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = filterLifeRisk
            End If
            sb.Append(filterLifeRisk & ".")
        Else
            If Not IsNothing(exws) Then
                exws.Cells(rno, 2) = "No filter, all life risks included"
            End If
            sb.Append("No filter, all life risks included.")
        End If

        ' The text is only handed back when the caller passes a non-Nothing string, such as "".
        ' Passing Nothing skips it.
        If Not IsNothing(filterTextAsString) Then
            filterTextAsString = sb.ToString()
        End If

        Return rno
    End Function

    Public Function LoadResponseTimes(ByVal ResponseTargets As List(Of ResponseTarget), ByVal ResponseType As String) As Boolean

        'get the response times and load into data structures
        'this sub moved from Incidents.
        'returns True if load OK, False if failed or invalid data
        Dim ReturnValue As Boolean = True
        Dim SQLString As String = ""
        ' The list is emptied first, so a load that fails part way leaves only the rows read
        ' before the failure.
        ResponseTargets.Clear()

        Select Case ResponseType
            Case "LIFE"
                SQLString = "SELECT tblLifeRiskResponseTimes.Category, tblLifeRiskResponseTimes.VehicleArrivalPosition, " _
                          & "tblLifeRiskResponseTimes.ResponseTime, tblLifeRiskResponseTimes.TargetType " _
                          & "FROM tblLifeRiskResponseTimes INNER JOIN tblLifeRiskCategories " _
                          & "ON tblLifeRiskResponseTimes.Category = tblLifeRiskCategories.Category " _
                          & "ORDER BY tblLifeRiskCategories.SortOrder, tblLifeRiskResponseTimes.VehicleArrivalPosition"
            ' The ORDER BY also ends with VehicleArrivalPosition, which the relative-target search
            ' below and GetResponseTarget both rely on.
            Case "INCIDENT"
                'IF YOU CHANGE THE ORDER BY CLAUSE BELOW YOU MUST MOVE THE INCIDENT CATEGORY TYPE FIELD SO THAT IT IS NOT FIELD 0
                SQLString = "SELECT tblIncidentTypeOriginal.IncidentType, tblIncidentResponseTimes.VehicleArrivalPosition, " _
                          & "tblIncidentResponseTimes.ResponseTime, tblIncidentResponseTimes.TargetType, " _
                          & "tblIncidentCategories.IncidentCategoryType " _
                          & "FROM (tblIncidentTypeOriginal INNER JOIN tblIncidentCategories " _
                          & "ON tblIncidentTypeOriginal.IncidentCategory = tblIncidentCategories.IncidentCategoryPk) " _
                          & "INNER JOIN tblIncidentResponseTimes ON tblIncidentCategories.IncidentCategoryPk = " _
                          & "tblIncidentResponseTimes.IncidentCategoryPk " _
                          & "ORDER BY tblIncidentTypeOriginal.IncidentType, " _
                          & "tblIncidentCategories.IncidentCategoryType, tblIncidentResponseTimes.VehicleArrivalPosition"
            Case Else
                MsgBox("ResponseType unrecognised: " & ResponseType, MsgBoxStyle.Critical, gvMsgBoxTitle)
                Return False
        End Select

        ' The connection is shared by all these routines. It is opened on first use and left open
        ' here for the next call.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim acmd As New OleDbCommand(SQLString, gvAccessCn)
        Dim ardr As OleDbDataReader = Nothing
        Try
            ardr = acmd.ExecuteReader
            While ardr.Read
                Dim lResponseCategory As String = Nothing
                If ResponseType = "LIFE" Then
                    lResponseCategory = ardr("Category")
                ElseIf ResponseType = "INCIDENT" Then
                    lResponseCategory = ardr("IncidentType")
                End If

                ' Only TargetType is checked for null. A null in the other columns fails its
                ' conversion and ends the load in the Catch.
                Dim lVehiclePosition As Integer = ardr("VehicleArrivalPosition")
                Dim lTime As Double = ardr("ResponseTime")
                Dim lTargetType As String = Nothing
                If Not IsDBNull(ardr("TargetType")) Then lTargetType = ardr("TargetType")

                Dim lIncidentCategory As String = lResponseCategory
                If ResponseType = "INCIDENT" Then
                    lIncidentCategory = ardr("IncidentCategoryType")
                End If
                Dim rt As New ResponseTarget(lResponseCategory, lVehiclePosition, lTime, lTargetType, lIncidentCategory)

                'first, check if data is valid.  Target for vehicle 1 cannot be Relative
                If rt.IsRelative And rt.Position = 1 Then
                    ReturnValue = False
                    topMostMsgBox(String.Format("Target for vehicle 1 in {0} cannot be Relative", rt.ResponseCategory), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Exit While
                End If

                'at this point the loaded data has not been yet been checked for having target time
                'for the 1st appliance set to relative.
                'to help with handling this requirement ALSO check if the current objecty is relative.
                'if it is then find the most previous absolute time and put that value into the 
                'PrecedingAbsolutePosition property on the object. The AbsoluteTime property will always be zero
                If rt.IsRelative Then
                    ' Only rows already loaded are searched, so this depends on the ORDER BY
                    ' listing each category's rows in ascending VehicleArrivalPosition. With no
                    ' Exit For, the last match wins, which is the highest absolute position below
                    ' this one. For example, with absolute targets at positions 1 and 2 and a
                    ' relative one at 3, it gets 2.
                    For Each resp As ResponseTarget In ResponseTargets
                        If resp.Category = rt.Category And resp.Position < rt.Position And Not resp.IsRelative Then
                            rt.PrecedingAbsolutePosition = resp.Position
                        End If
                    Next
                End If
                'add the new item to the list
                ResponseTargets.Add(rt)
            End While
            ardr.Close()
            acmd.Dispose()
        Catch Ex As Exception
            ReturnValue = False
            MsgBox("Error getting response times: " & vbCrLf & Ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
        Finally
            If ardr IsNot Nothing AndAlso Not ardr.IsClosed Then ardr.Close()
            acmd.Dispose()
        End Try
        Return ReturnValue
    End Function

    Public Function GetResponseTarget(ByVal alRespTimes As List(Of ResponseTarget), ByVal ResponseCategory As String, ByVal ThisAppliancePosition As Integer, ByRef ResponseTarget As ResponseTarget) As Boolean

        'looks for the passed ResponseCategory in the passed list and returns the response
        'time object with that code and the the least Position that is >= ThisApplianceCount.
        'Returns False if a resposne category is not found, otherise True, in which case ResponseTarget
        'parameter will contain the data. If Flase is returned the object will have its values set to zero

        Dim ReturnValue As Boolean = False
        ResponseTarget = Nothing
        If Not String.IsNullOrWhiteSpace(ResponseCategory) = True Then
            ' The first entry in list order with a Position at or above the one asked for is
            ' taken. Because LoadResponseTimes sorts by position, that is the least such position.
            ' For example, with positions 1, 2 and 4, asking for 3 returns the target for 4.
            For Each respT As ResponseTarget In alRespTimes
                If UCase(respT.Category) = UCase(ResponseCategory) Then
                    If respT.Position >= ThisAppliancePosition Then
                        'Vehicle 1 target cannot be Relative
                        If (respT.IsRelative And ThisAppliancePosition = 1) Then Exit For
                        ResponseTarget = respT
                        ReturnValue = True
                        Exit For
                    End If
                End If
            Next
        End If
        ' Callers always get an object back, never Nothing. When no target is found it is a
        ' default ResponseTarget.
        If IsNothing(ResponseTarget) Then ResponseTarget = New ResponseTarget

        Return ReturnValue

    End Function

    Public Sub CreateViewOfQuery(ByVal ViewName As String, ByVal strSql As String)
        ' routine to drop and re-create a view in the database
        Dim DropViewSQL As String = "DROP VIEW " & ViewName
        ' The drop comes first because CREATE VIEW fails when the name is already in use. The view
        ' may not exist yet, which is why the drop is run with False.
        ExecuteSql(DropViewSQL, False, 0)
        Dim sb As New System.Text.StringBuilder
        sb.Append("CREATE VIEW ")
        sb.Append(ViewName)
        ' The query is wrapped as a subquery, so the view's columns are whatever strSql selects.
        sb.Append(" AS SELECT * FROM (")
        sb.Append(strSql)
        sb.Append(")")
        Dim CreateViewSql As String = sb.ToString
        ExecuteSql(CreateViewSql, True, 0)

    End Sub

    ''' <summary>
    ''' Date.MinValue in either output means there are no incident start dates.
    ''' </summary>
    Public Sub GetDateRange(ByRef StartDate As Date, ByRef EndDate As Date)

        'gets the earliest and latest incident start dates
        Dim SQLString As String = "SELECT Min(Start) AS MinOfStart, Max(Start) AS MaxOfStart " _
                & "FROM tblIncidents"

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            Dim acmd As New OleDbCommand(SQLString, gvAccessCn)
            Dim ardr As OleDbDataReader
            ardr = acmd.ExecuteReader
            ardr.Read()

            ' An aggregate query always returns one row, even when tblIncidents is empty. In that
            ' case both values are null and the dates come back as Date.MinValue.
            If IsDBNull(ardr("MinOfStart")) Then
                StartDate = Nothing
            Else
                StartDate = ardr("MinOfStart")
            End If

            If IsDBNull(ardr("MaxOfStart")) Then
                EndDate = Nothing
            Else
                EndDate = ardr("MaxOfStart")
            End If

            ardr.Close()
            acmd.Dispose()
        Catch Ex As Exception
            MsgBox("Error getting Incident date range" & vbCrLf & Ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Try

    End Sub

    Public Function ExcelColRef(ByVal colno As Integer) As String

        'translates a numeric column reference as used in Core heats and Impact lists into the equivalent
        'Excel column. Assumes only a maximum of 2 characters are required, so colref can only be up to ZZ.
        Dim ReturnVal As String
        If colno < 1 Or colno > 702 Then 'ie, cannot be > ZZ, because max: 26 + (26*26) = 702
            MsgBox("Unable to work Excel column reference for column " & colno, MsgBoxStyle.Critical, gvMsgBoxTitle)
            ReturnVal = ""
        Else
            'work out letter for first digit. Will be ? if col no up to 26;  ZZ if 702
            Dim FirstChar As Integer = Int((colno - 1) / 26)
            'work out the 2nd digit. If FirstChar is zero this will be 1 to 26; otherwise 0 to 25
            Dim SecondChar As Integer = colno - (FirstChar * 26)
            Dim col1 As String = If(FirstChar > 0, Chr(FirstChar + 64), "")
            Dim col2 As String = Chr(SecondChar + 64)
            ReturnVal = col1 & col2
        End If
        Return ReturnVal

    End Function

    Public Sub GetArrayListOfSuffixedTables(ByVal al As ArrayList, ByVal TableSuffix As String)


        al.Clear()
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim dt As DataTable
        ' The four restrictions are catalog, schema, table name and table type. Setting only the
        ' type to "Table" leaves out views and system tables.
        Dim filters(3) As String
        filters(3) = "Table"
        dt = gvAccessCn.GetSchema("Tables", filters)

        For i As Integer = 0 To dt.Rows.Count - 1
            ' Column 2 of the Tables schema is TABLE_NAME.
            Dim TableName As String = dt.Rows(i)(2).ToString()
            ' The first seven characters of the name are compared with TableSuffix, ignoring case,
            ' so TableSuffix must be seven characters long to match anything. What follows those
            ' seven characters is what is collected. For example, with "tblResp", "tblRespLIFE"
            ' adds "LIFE".
            If UCase(Left(TableName, 7)) = UCase(TableSuffix) Then
                Dim li As New ListViewItem  'holds each response type
                Dim ResponseCode As String = Right(TableName, Len(TableName) - 7)
                al.Add(ResponseCode)
                li.Text = ResponseCode  'li wiill hold a line to be displayed in the ListView
            End If
        Next
        ' The list is sorted so callers get the codes in alphabetical order, whatever order the
        ' schema returns them in.
        al.Sort()

    End Sub

    Public Function getStrValue(ByVal TableName As String, ByVal KeyFieldName As String, ByVal keyFieldValue As String, ByVal FieldToReturn As String) As String
        Dim ReturnVal As String = ""

        'creates an SQL string to query table where TableName where KeyFieldname is keyFieldValue and returns FieldToReturn

        Dim sb As New System.Text.StringBuilder
        ' TableName, KeyFieldName and FieldToReturn go into the SQL text as given, so they must be
        ' valid Access identifiers. Only the key value is passed as a parameter.
        sb.Append("SELECT ")
        sb.Append(FieldToReturn)
        sb.Append(" FROM ")
        sb.Append(TableName)
        sb.Append(" WHERE ")
        sb.Append(KeyFieldName)
        sb.Append("=?")

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim acmd As New OleDbCommand(sb.ToString, gvAccessCn)
        ' OLE DB binds parameters by the position of "?", not by name. A Nothing key is sent as an
        ' empty string.
        acmd.Parameters.AddWithValue("@KeyValue", If(keyFieldValue, ""))
        Dim ardr As OleDbDataReader
        ardr = acmd.ExecuteReader
        ' Only the first row is read. When there are no rows or the value is null, the result is
        ' "".
        If ardr.HasRows Then
            ardr.Read()
            If Not IsDBNull(ardr(0)) Then ReturnVal = ardr(0).ToString
        End If
        ardr.Close()
        acmd.Dispose()

        Return ReturnVal

    End Function

    Public Sub WriteFiltersToAuditFile(ByVal sis As MapModeller)

        'writes the filters to the audit file
        'assumes that the file is already open.

        Dim socd As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No")
        Dim applyDateFilterOnAfter As Boolean = socd = "Yes"

        Dim bfe As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No")
        Dim applyDateFilterBefore As Boolean = bfe = "Yes"

        Dim dateFilterOnAfterdate As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", "")
        Dim dateFilterBeforeDate As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", "")

        Dim spn As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No")
        Dim applySpatialFilterSpatial As Boolean = spn = "Yes"

        Dim posact As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No")
        Dim actualTypeFilterOn As Boolean = posact = "Yes"
        Dim filterIncidentTypeActual As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")

        Dim posorg As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No")
        Dim originalTypeFilterOn As Boolean = posorg = "Yes"
        Dim filterIncidentTypeOriginal As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")

        Dim posappliance As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No")
        Dim vehicleTypeFilterOn As Boolean = posappliance = "Yes"
        Dim filterApplianceType As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")

        Dim posstation As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No")
        Dim stationFilterOn As Boolean = posstation = "Yes"
        Dim filterStation As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")

        Dim poslife As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No")
        Dim lifeRiskFilterOn As Boolean = poslife = "Yes"
        Dim filterLifeRisk As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")


        ' Unlike WriteFiltersToExcel, there is no extended date here; only the profile date
        ' settings are written.
        AuditFile.WriteLine("Filters")

        AuditFile.WriteLine("Date range:")
        If applyDateFilterOnAfter = False And applyDateFilterBefore = False Then AuditFile.WriteLine("No filter, all dates included")
        If applyDateFilterOnAfter = True Then
            If applyDateFilterBefore = True Then
                AuditFile.WriteLine("Dates on/after " & DateFromAccessDate(dateFilterOnAfterdate) & " and before " & DateFromAccessDate(dateFilterBeforeDate))
            Else
                AuditFile.WriteLine("Dates on/after " & DateFromAccessDate(dateFilterOnAfterdate))
            End If
        Else
            If applyDateFilterBefore = True Then
                AuditFile.WriteLine(" Dates before " & DateFromAccessDate(dateFilterBeforeDate))
            End If
        End If

        AuditFile.WriteLine("Spatial Filter:")
        If applySpatialFilterSpatial = True Then
            AuditFile.WriteLine("Has been applied")
        Else
            AuditFile.WriteLine("No filter, all incident co-ordinates")
        End If

        AuditFile.WriteLine("Actual Incident Type:")
        If actualTypeFilterOn = True Then
            AuditFile.WriteLine(filterIncidentTypeActual)
        Else
            AuditFile.WriteLine("No filter, all types included")
        End If

        AuditFile.WriteLine("Original Incident Type:")
        If originalTypeFilterOn = True Then
            AuditFile.WriteLine(filterIncidentTypeOriginal)
        Else
            AuditFile.WriteLine("No filter, all types included")
        End If

        AuditFile.WriteLine("Appliance type:")
        If vehicleTypeFilterOn = True Then
            AuditFile.WriteLine(filterApplianceType)
        Else
            AuditFile.WriteLine("No filter, all types included")
        End If

        AuditFile.WriteLine("Stations:")
        If stationFilterOn = True Then
            AuditFile.WriteLine(filterStation)
        Else
            AuditFile.WriteLine("No filter, all stations included")
        End If

        AuditFile.WriteLine("Life Risk:")
        If lifeRiskFilterOn = True Then
            AuditFile.WriteLine(filterLifeRisk)
        Else
            AuditFile.WriteLine("No filter, all life risks included")
        End If

        ' Flushing puts the filter block on disk now, not when the writer is next flushed or
        ' closed.
        AuditFile.Flush()

    End Sub

    Public Function GetDistanceBetween2Points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        'returns the distance in metres between the passed points.
        Dim xDistance As Double = x1 - x2
        Dim yDistance As Double = y1 - y2
        ' This is a plain Euclidean distance. It is in metres only when the coordinates are in a
        ' metric projected system.
        Dim distance As Double = Math.Sqrt(xDistance * xDistance + yDistance * yDistance)

        Return distance

    End Function

    Public Function GetTimeBetween2PointsAtMph(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal MPH As Double) As Double

        'returns the time in minutes taken to travel between the 2 passed points at the passed speed
        'metres per minute is MPH/0.0372833

        Dim metreDist As Double = GetDistanceBetween2Points(x1, y1, x2, y2)
        ' 1 mph is 1609.344 m per 60 min, about 26.82 m/min, and MPH/0.0372833 gives that rate. At
        ' 30 mph that is about 804.6 m/min, so 1000 m takes about 1.24 minutes. An MPH of zero
        ' gives Infinity, or NaN when the points coincide.
        Dim time As Double = metreDist / (MPH / 0.0372833)
        Return time

    End Function

    Public Function SqliteConString(ByVal DatabaseFileName As String) As String

        'creates a connection string to the passed Sqlite database and returns it
        Dim sb As New StringBuilder
        ' The file name goes in unquoted, so it must not contain a semicolon.
        sb.Append("Data Source=")
        sb.Append(DatabaseFileName)
        sb.Append(";")
        Return sb.ToString

    End Function

    Public Sub ConvertOverlayToInternal(ByVal sis As MapModeller, ByVal OverlayNo As Integer, ByVal OverlayName As String)
        ' routine to convert an external layer to an internal one so that the disk footprint of the data can be reduced.

        'create a new internal overlay based on the passed external overlay.
        sisLib.sisCreateInternalOverlay(sis, OverlayName, CShort(OverlayNo + 1))
        'create a list and load it with the items from the overlay to be copied
        sisLib.sisCreateListFromOverlay(sis, OverlayNo, "ItemsToCopy")
        ' The copy goes into the default overlay, so that is pointed at the new overlay before
        ' copying.
        sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", OverlayNo + 1)
        'copy the items from the old to the new
        sisLib.sisCopyListItems(sis, "ItemsToCopy")
        'empty the list
        sisLib.sisEmptyList(sis, "ItemsToCopy")
        'remove the old overlay
        sisLib.sisRemoveOverlay(sis, OverlayNo)

    End Sub
    Public Function CopyOverlayToInternal(ByVal sis As MapModeller, ByVal OverlayNo As Integer) As Integer

        'create a new overlay and copy the items from the passed overlay into it.
        'return new overlay no. Used when creeating calcs so the results can have their own overlay.

        Dim NewOverlayNo As Integer = sisLib.sisGetInt(sis, 4, 0, "_nOverlay&")
        ' The current _nOverlay& value is used as the new overlay's position and is the number
        ' returned.
        Dim CopyOverlayName As String = sisLib.sisGetStr(sis, 5, OverlayNo, "_name$")
        sisLib.sisCreateInternalOverlay(sis, CopyOverlayName & " - copy", NewOverlayNo)
        'create a list and load it with the items from the overlay to be copied
        sisLib.sisCreateListFromOverlay(sis, OverlayNo, "ItemsToCopy")
        sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", NewOverlayNo)
        'copy the items from the old to the new
        sisLib.sisCopyListItems(sis, "ItemsToCopy")
        'empty the list
        sisLib.sisEmptyList(sis, "ItemsToCopy")

        Return NewOverlayNo

    End Function
#End Region


End Module
