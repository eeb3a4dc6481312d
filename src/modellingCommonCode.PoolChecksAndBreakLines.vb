#Region "Imports statements"
Imports System.Collections.Generic
Imports Talbenor.SIS.GisLink.Library
Imports System.Data.OleDb
Imports System.Text
#End Region

Partial Module modellingCommonCode

#Region "Module-level Variables"

    ' i.e. basically cap the number of nearest appliances considered for allocation, to reduce the time-wasting
    ' of totally checking every single station.

    ' Overlay holding the break-lines, -1 if none

    ' Global options/variables for the model run. These are stored in global variables to prevent repeated access to the Access database
    ' during the model run (There are thousands of jobs to be allocated in each run).

#End Region

#Region "Code entry point "


#Region "Populate Combo lists with Table names "

    Sub PopulateCbWithResouceTables(ByVal cb As ComboBox, ByVal ResourceType As String, Optional EntryToSelect As String = "")
        ' ResourceType is CallOuts, Stations or Appliances.  This determines (1) where the tables will be in the database, and (2) the prefix of the table name.
        Dim Prefix As String = ""
        Dim RecType As String = ""
        Dim alT As ArrayList
        Select Case UCase(ResourceType)
            Case "CALLOUTS"
                Prefix = "tblART_"
                RecType = "tblApplianceRequestTables"
            Case "STATIONS"
                Prefix = "tblSST_"
                RecType = "tblStationSetTables"
            Case "APPLIANCES"
                Prefix = "tblRST_"
                RecType = "tblResourceSetTables"
            Case Else
                ' An unknown type leaves the combo box as it was.
                Globals.topMostMsgBox("Resource type not recognised in PopulateCbWithResouceTables: " & ResourceType, MessageBoxButtons.OK, MessageBoxIcon.Error, Globals.gvMsgBoxTitle)
                Exit Sub
        End Select
        alT = New ArrayList()
        cb.Items.Clear()
        FillArrayListWithResourceTables(alT, Prefix)

        ' Loop through each table of the right type, look up the table name and comment in the appropriate record,
        ' and add them to a combo box
        For Each s As String In alT
            Dim tblName As String = Prefix & s
            Dim Comment As String
            Comment = Globals.getStrValue(RecType, "TableName", tblName, "Comment")
            If Comment = "" Then ' table suffix only
                cb.Items.Add(s)
            Else ' otherwise the suffix followed by the comment in brackets
                cb.Items.Add(s & " (" & Comment & ")")
            End If
        Next

        ' Setting Sorted after the items are added sorts them, so the search below runs over the
        ' sorted order.
        cb.Sorted = True
        If EntryToSelect <> "" Then
            Dim PosOfEntryToSelect As Integer = -1
            For i As Integer = 0 To cb.Items.Count - 1
                Dim s As String = cb.Items(i).ToString
                ' Items may carry " (comment)" after the suffix, so EntryToSelect is matched as a
                ' prefix. The first match in sorted order wins. No match sets SelectedIndex to -1,
                ' which clears the selection.
                If s.Length >= EntryToSelect.Length AndAlso s.Substring(0, EntryToSelect.Length) = EntryToSelect Then
                    PosOfEntryToSelect = i
                    Exit For
                End If
            Next
            cb.SelectedIndex = PosOfEntryToSelect
        End If
    End Sub

    Private Sub FillArrayListWithResourceTables(ByVal al As ArrayList, ByVal Prefix As String)
        ' This gets a list of the tables in the database that have the relevant prefix and adds their 'suffix' to an ArrayList

        ' Get a count of the number of characters in the prefix
        Dim Count As Integer
        Count = Len(Prefix)

        al.Clear()

        ' Open database connection
        Dim cn As New OleDbConnection
        cn.ConnectionString = Globals.AccessConString
        cn.Open()

        Dim dt As DataTable
        Dim res(3) As String
        res(3) = "Table"
        ' The fourth restriction is TABLE_TYPE, so views and system tables are left out. Column 2
        ' of each row is TABLE_NAME.
        dt = cn.GetSchema("Tables", res)

        For i As Integer = 0 To dt.Rows.Count - 1
            Dim name As String = dt.Rows(i).Item(2).ToString
            If Left(name, Count) = Prefix Then
                ' A table named exactly the prefix gives an empty suffix.
                Dim suffix As String = Right(name, Len(name) - Count)
                al.Add(suffix)
            End If
        Next
        cn.Close()
        cn = Nothing
    End Sub
#End Region

#End Region

#Region "Potential procedures that may never get called"

#Region "Retrieval routines for the modelling results "

    Private Function GetNumItemsInOverlay(ByVal OverlayNo As Integer) As Long

        ' Clear GIS Link's notion of the current list of selected items
        sisLib.sisEmptyList(sis, "ItemList")

        ' Scan the overlay into the list and count its items
        GetNumItemsInOverlay = sisLib.sisScanOverlay(sis, "ItemList", OverlayNo, "", "")

        ' Clear GIS Link's notion of the current list of selected items
        sisLib.sisEmptyList(sis, "ItemList")
    End Function

    Private Function CreateDataSetDist(ByVal strSqlViewDef As String, ByVal AllocationMethod As String, ByVal vc As Integer, ByVal AverageMph As Double, ByRef NumCallouts As Long, ByRef Dropped As Long) As System.Data.DataSet
        ' Creates a DataSet of calls from the AART table of callout requests.

        ' For each incident only the 'n' nearest stations, ordered by straight-line distance, are considered,
        ' and the first ranked candidate is chosen.  Because of the cut-off for nearest N, incidents may be dropped here.

        ' Declarations
        Dim TotalCallouts As Long

        Dropped = 0 ' Reset output parameter

        ' Make a local object to accumulate a DataSet for arranged appliance destination data.
        Dim ds As New System.Data.DataSet

        ' Add basic callout request data to the ApplianceDestinations dataset
        Dim ApplianceData As New System.Data.DataTable("CalloutRequests")
        ' This only reserves space; more rows can still be added.
        ApplianceData.MinimumCapacity = 200
        Dim dc As New System.Data.DataColumn("RecordId", GetType(System.Int64))
        ApplianceData.Columns.Add(dc)
        Dim dcAssigned As New System.Data.DataColumn("Assigned", GetType(System.Double)) 'Single is too small to contain Date.ToOADate()
        ApplianceData.Columns.Add(dcAssigned)
        Dim dcMobilised As New System.Data.DataColumn("Mobilised", GetType(System.Double)) 'Single is too small to contain Date.ToOADate()
        ApplianceData.Columns.Add(dcMobilised)
        Dim dcInAttendance As New System.Data.DataColumn("InAttendance", GetType(System.Double)) 'Single is too small to contain Date.ToOADate()
        ApplianceData.Columns.Add(dcInAttendance)
        Dim dcReleased As New System.Data.DataColumn("Released", GetType(System.Double)) 'Single is too small to contain Date.ToOADate()
        ApplianceData.Columns.Add(dcReleased)
        Dim dcOwningStation As New System.Data.DataColumn("OwningStation", GetType(System.String))
        ApplianceData.Columns.Add(dcOwningStation)
        Dim dcX As New System.Data.DataColumn("X", GetType(System.Double))
        ApplianceData.Columns.Add(dcX)
        Dim dcY As New System.Data.DataColumn("Y", GetType(System.Double))
        ApplianceData.Columns.Add(dcY)
        Dim dcTimeToNearest As New System.Data.DataColumn("TimeToNearest", GetType(System.Double))
        ApplianceData.Columns.Add(dcTimeToNearest)
        Dim dcIncno As New System.Data.DataColumn("IncidentNo", GetType(System.Int64))
        ApplianceData.Columns.Add(dcIncno)
        Dim dcIncidentTypeOriginal As New System.Data.DataColumn("IncidentTypeOriginal", GetType(System.String))
        ApplianceData.Columns.Add(dcIncidentTypeOriginal)
        If Globals.gvCompatHasLifeRisk Then
            Dim dcLifeRiskCategory As New System.Data.DataColumn("LifeRiskCategory", GetType(System.String))
            ApplianceData.Columns.Add(dcLifeRiskCategory)
        End If

        ' Prepare read of AART table
        If Globals.gvAccessCn Is Nothing Then Globals.gvAccessCn = New OleDbConnection
        ' The shared connection is opened once and left open for later reads.
        If Globals.gvAccessCn.State = ConnectionState.Closed Then
            Globals.gvAccessCn.ConnectionString = Globals.AccessConString
            Globals.gvAccessCn.Open()
        End If

        ' Read callout requests
        Dim cmdString As String = strSqlViewDef
        Dim cmd = New OleDbCommand(cmdString, Globals.gvAccessCn)
        Dim rs As OleDbDataReader = cmd.ExecuteReader
        TotalCallouts = 0
        Try

        Dim iCandidate As Integer       ' for loop on candidate stations
        ' Loop through all jobs to see what station responds to which incident
        Do While rs.Read
            ' Read values from current AART record
            TotalCallouts += 1
            ' These four columns must hold dates, since the calls are late-bound. Each becomes a
            ' Double counting days since 30 December 1899.
            Dim Assigned As Double = rs.Item("Assigned").tooadate()
            Dim Mobilised As Double = rs.Item("Mobilised").tooadate()
            Dim InAttendance As Double = rs.Item("InAttendance").tooadate()
            Dim Released As Double = rs.Item("Released").tooadate()
            Dim CalloutX As Double = rs.Item("Easting")
            Dim CalloutY As Double = rs.Item("Northing")
            Dim IncidentNo As Long = rs.Item("IncidentNo")
            Dim IncidentTypeOriginal As String = rs.Item("IncidentTypeOriginal")
            Dim IncidentLifeRiskCategory As String = ""
            ' A missing life-risk value becomes an empty string. The column is only read when the
            ' compatibility flag says it exists.
            If Globals.gvCompatHasLifeRisk AndAlso Not IsDBNull(rs.Item("LifeRiskCategory")) Then IncidentLifeRiskCategory = rs.Item("LifeRiskCategory")

            ' Build a list of the N nearest candidate stations to which a vehicle can be sent.
            Dim CandidateStations As New List(Of CandidateStation)
            BuildListOfNearestCandidates(Bases, Appliances, CalloutX, CalloutY, NearestN, vc, CandidateStations)

            ' So now we have a list of stations, in order of their straight-line (crow-flies) distance.

            If CandidateStations.Count > 0 Then

                Dim ListOfRejectedCandidates As New List(Of String)
                ' For pre-calculated routes, look up the route cost of each candidate;
                ' candidates without a route are remembered for rejection.
                For iCandidate = 0 To CandidateStations.Count - 1
                    Dim cand As CandidateStation = CandidateStations(iCandidate)
                    Select Case AllocationMethod ' "StraightLine" or "PreCalc"
                        Case "StraightLine"
                            ' nothing for now...
                        Case "PreCalc"
                            cand.RouteCost = Globals.GetRouteCostFromSqlite(Globals.gvSqliteCommand, cand.BaseId, IncidentNo, GetFormulaIdFromPool(vc), cand.Distance)
                            ' A negative route cost means no route is stored for this base and
                            ' incident. Removal waits until after the loop, because deleting
                            ' inside this indexed loop would shift the later candidates.
                            If cand.RouteCost < 0 Then ' Don't add to rejected candidates yet, just remember it was rejected
                                ListOfRejectedCandidates.Add(cand.BaseId)
                            End If
                        ' An unrecognised method shows this message once for every candidate of
                        ' every callout, and leaves every candidate in place.
                        Case Else
                            Globals.topMostMsgBox("CreateDataSetDist - unrecognised Allocation Method: " & AllocationMethod, MessageBoxButtons.OK, MessageBoxIcon.Error, Globals.gvMsgBoxTitle)
                    End Select
                    ' Update values
                    CandidateStations(iCandidate) = cand
                Next

                ' Get rid of all rejected candidates
                For Each BaseToReject As String In ListOfRejectedCandidates
                    For Each cand As CandidateStation In CandidateStations
                        If cand.BaseId = BaseToReject Then
                            ' Removing an item inside For Each is only allowed because the loop is
                            ' left straight away. Each rejected id removes the first candidate
                            ' with that BaseId.
                            CandidateStations.Remove(cand)
                            Exit For
                        End If
                    Next
                Next

                ' Sort
                If CandidateStations.Count > 0 Then   ' If any base within range
                    If AllocationMethod <> "StraightLine" Then ' Order is already correct for Straight-line
                        CandidateStations.Sort(AddressOf sortCandidateStations)
                    End If

                    ' Use the nearest ranked station (which is the first in the list because list is non-empty)
                    Dim row As System.Data.DataRow = ApplianceData.NewRow
                    row("RecordId") = rs.Item("RecordId")
                    'Assigned
                    row("Assigned") = Assigned
                    'Mobilised
                    row("Mobilised") = Mobilised
                    'In attendance
                    row("InAttendance") = InAttendance
                    'Released
                    row("Released") = Released
                    row("X") = CalloutX
                    row("Y") = CalloutY
                    row("IncidentNo") = IncidentNo
                    row("IncidentTypeOriginal") = IncidentTypeOriginal
                    If Globals.gvCompatHasLifeRisk Then row("LifeRiskCategory") = IncidentLifeRiskCategory

                    ' The best ranked candidate owns the callout
                    row("OwningStation") = CandidateStations(0).BaseId
                    ' RouteCost is only looked up in this method for PreCalc. For StraightLine it
                    ' keeps whatever value the candidate list already held.
                    row("TimeToNearest") = CandidateStations(0).RouteCost
                    ' Add the row to the datatable
                    ApplianceData.Rows.Add(row)

                Else
                    ' This callout had candidates, but none of them had a pre-calculated route.
                    Dropped = Dropped + 1
                    Dim sbDetailedMsg As New StringBuilder
                    sbDetailedMsg.Append("Unable to send appliance to incident ")
                    sbDetailedMsg.Append(CStr(IncidentNo))
                    sbDetailedMsg.Append(" at ")
                    sbDetailedMsg.Append(FormatDateTime(Date.FromOADate(Assigned), DateFormat.LongTime))
                    sbDetailedMsg.Append(".")
                    sbDetailedMsg.Append(" Check routes to ")
                    sbDetailedMsg.Append(Format(CalloutX, "##.00"))
                    sbDetailedMsg.Append("m,")
                    sbDetailedMsg.Append(Format(CalloutY, "##.00"))
                    sbDetailedMsg.Append("m,0m")
                    Globals.AuditFileWrite(sbDetailedMsg.ToString, False)
                End If

            Else
                ' No candidate station was found at all for this callout.
                Dropped = Dropped + 1
            End If

        Loop
        ' NumCallouts counts every record read, dropped ones included, so the table holds
        ' NumCallouts minus Dropped rows.
        NumCallouts = TotalCallouts
        Finally
            rs.Close()
            cmd.Dispose()
        End Try
        ds.Tables.Add(ApplianceData)
        Return ds
    End Function

    Private Function GetListOfBasesWhichCanTake(ByVal vc As Integer) As ArrayList

        Dim alBaseIds As New ArrayList
        For Each base As BaseLocation In Bases
            ' BaseCapacityClasses is the highest slot index, so the loop includes it.
            For i As Integer = 0 To BaseCapacityClasses
                ' A base is added once for each matching slot with non-zero capacity. It can
                ' therefore appear more than once if two slots share a class.
                If base.BaseCapacityClass(i) = vc Then
                    If base.BaseCapacity(i) > 0 Then
                        alBaseIds.Add(base.BaseId)
                    End If
                End If
            Next
        Next
        Return alBaseIds
    End Function
#End Region

#End Region

#Region "General functions "

    Private Function CheckAllocatedAppliancesFit() As Boolean
        ' Check that the appliances placed at each station do not exceed its capacity for that class.
        ' If they do, warn the user and give the option to continue or not.
        Dim ExceedExists As Boolean = False
        Dim sbBaseWithTooManyAppliances As New Text.StringBuilder
        sbBaseWithTooManyAppliances.Append("Appliances assigned to stations in the resource set exceed capacity:")
        ' Append(Char, Integer) adds two carriage returns.
        sbBaseWithTooManyAppliances.Append(ControlChars.Cr, 2)
        For Each base As BaseLocation In Bases
            For i As Integer = 0 To BaseCapacityClasses
                Dim VehicleClass As Integer = base.BaseCapacityClass(i)
                ' Class 0 marks an empty slot and is skipped.
                If VehicleClass > 0 Then
                    Dim Capacity As Integer = base.BaseCapacity(i)
                    ' Check the number of appliances of this class placed at the base against its capacity
                    Dim count As Integer = CountVehiclesAtBase(Appliances, base.BaseId, VehicleClass, False)
                    If count > Capacity Then
                        ExceedExists = True
                        sbBaseWithTooManyAppliances.Append(base.BaseId)
                        sbBaseWithTooManyAppliances.Append(" has capacity for ")
                        sbBaseWithTooManyAppliances.Append(CStr(Capacity))
                        sbBaseWithTooManyAppliances.Append(" ")
                        sbBaseWithTooManyAppliances.Append(GetVehicleClassNameFromPool(VehicleClass))
                        sbBaseWithTooManyAppliances.Append(" but ")
                        sbBaseWithTooManyAppliances.Append(CStr(count))
                        sbBaseWithTooManyAppliances.Append(" are placed there")
                        sbBaseWithTooManyAppliances.Append(vbNewLine)
                    End If
                End If
            Next
        Next
        If ExceedExists Then
            sbBaseWithTooManyAppliances.Append(vbNewLine)
            sbBaseWithTooManyAppliances.Append("Do you want to continue?")
            If Globals.topMostMsgBox(sbBaseWithTooManyAppliances.ToString, MessageBoxButtons.YesNo, MessageBoxIcon.Question, Globals.gvMsgBoxTitle) = MsgBoxResult.No Then
                Return False
            End If
        End If
        ' True when no station exceeds its capacity or the user chose to continue.
        Return True
    End Function

    Private Function GetVehicleClassNameFromPool(ByVal ivc As Integer) As String
        ' Warning: this will not give a sensible answer if more than one vehicle
        ' type has the same number.
        For Each app As Appliance In Appliances
            If app.AppClass = ivc Then
                Return app.AppClassName
            End If
        Next
        Return "Not in pool"
    End Function

    ''' <summary>
    ''' An unknown vehicle reads the same as one that is not dual-staffed.
    ''' </summary>
    Private Function vehicleInPoolDualStaffed(ByVal Appliances As List(Of Appliance), ByVal vehicleId As Integer) As Boolean
        For Each app As Appliance In Appliances
            If app.AppId = vehicleId Then
                Return app.AppDualStaffed
            End If
        Next
        ' Default in case not found
        Return False
    End Function

    ''' <summary>
    ''' Returns -1 when the vehicle is absent, so check the result before using it as an index.
    ''' </summary>
    Private Function vehicleInPoolIndex(ByVal Appliances As List(Of Appliance), ByVal vehicleId As Integer) As Integer
        For i As Integer = 0 To Appliances.Count - 1
            If Appliances(i).AppId = vehicleId Then
                Return i
            End If
        Next
        ' default in case vehicleId not in list of appliances
        Return -1
    End Function

    ''' <summary>
    ''' Returns Nothing when no base has this id.
    ''' </summary>
    Private Function baseFromList(ByVal baseList As List(Of BaseLocation), ByVal baseId As String) As BaseLocation
        For Each base_iterator As BaseLocation In baseList
            If base_iterator.BaseId = baseId Then
                Return base_iterator
            End If
        Next
        ' Default in case not found
        Return Nothing
    End Function

    ''' <summary>
    ''' Keys are boxed Long values, and a boxed Integer of the same value would not match them.
    ''' IncidentNo must therefore stay Long here and in SetIncidentAppliancePositionHT. The result
    ''' is the position the next appliance for this incident takes, 1 for the first.
    ''' </summary>
    Private Function GetIncidentAppliancePositionHT(ByVal IncidentNo As Long, ByVal ht As Hashtable) As Integer
        If IsNothing(ht(IncidentNo)) Then
            ' No appliance recorded yet for this incident, so this is the first
            Return 1
        Else
            Return ht(IncidentNo) + 1
        End If
    End Function

    Private Sub SetIncidentAppliancePositionHT(ByVal IncidentNo As Long, ByVal ht As Hashtable, ByVal Position As Integer)
        If IsNothing(ht(IncidentNo)) Then
            ht.Add(IncidentNo, Position)
        Else
            ht(IncidentNo) = Position
        End If
    End Sub

    ''' <summary>
    ''' Only the nearest candidate is tested. Any failed limit empties the list, so the caller sees
    ''' no candidates. An empty list returns False without any test.
    ''' </summary>
    Private Function CheckCandidateAgainstTimeLimits(ByVal CandidateStations As List(Of CandidateStation), ByVal IncCatResponseTarget As Double, ByVal LifeRiskResponseTarget As Double, ByVal VehicleClassTargetTime As Double) As Boolean
        ' Returns True if the Nearest candidate is within limits, otherwise clears the list of candidates and returns False.
        ' This is applied in the choice of appliance, and separately in the choice of base to send it from, for a given appliance
        If CandidateStations.Count = 0 Then Return False
        If CandidateStations.Count > 0 Then
            Dim NearestBase As String = ""
            Dim NearestRouteTime As Long = -1
            Dim NearestTime As Double = 0
            Dim NearestDistance As Double = 0
            GetNearestOfCandidates(CandidateStations, NearestBase, NearestTime, NearestRouteTime, NearestDistance)

            ' Check incident type category times
            If gvLimitByIncidentClassResponse AndAlso NearestTime > IncCatResponseTarget Then
                CandidateStations.Clear()
                Return False
            End If

            ' Check life risk times
            If gvLimitByIncidentLifeRisk AndAlso NearestTime > LifeRiskResponseTarget Then
                CandidateStations.Clear()
                Return False
            End If

            ' Check specific vehicle class global time factor
            If gvUseTimeLimitFactor Then
                Dim TimeLimitFactor As Double
                ' The profile value must parse as a number, or CDbl throws. A factor of zero or
                ' less turns this limit off.
                TimeLimitFactor = CDbl(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", "2"))

                If TimeLimitFactor > 0 Then
                    ' With a class target of 8 and a factor of 2, a nearest time of 17 fails and
                    ' 16 passes.
                    If NearestTime > VehicleClassTargetTime * TimeLimitFactor Then
                        CandidateStations.Clear()
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function

    Private Function CheckIncidentCategoriesSetUp() As Boolean
        Dim returnValue As Boolean = True
        ' Don't bother checking incident categories tables have been set up if not limiting by incident class
        If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "No") <> "Yes" Then
            Return returnValue
        End If
        ' Ensure connection exists and is open before reading table
        If Globals.gvAccessCn Is Nothing Then Globals.gvAccessCn = New OleDbConnection
        If Globals.gvAccessCn.State = ConnectionState.Closed Then
            Globals.gvAccessCn.ConnectionString = Globals.AccessConString
            Globals.gvAccessCn.Open()
        End If

        Dim cmd As OleDbCommand
        Dim rs As OleDbDataReader
        Dim sql As String
        ' Types recorded as '*' are left out of this check.
        sql = _
            "SELECT IncidentType, IncidentCategory " & _
            "FROM tblIncidentTypeOriginal " & _
            "WHERE tblIncidentTypeOriginal.IncidentType <> '*' " & _
            "AND IncidentCategory Is Null"
        Try
            cmd = New OleDbCommand(sql, Globals.gvAccessCn)
            rs = cmd.ExecuteReader

            If rs.HasRows Then
                Dim lstIncidentTypes As New List(Of String)
                Do While rs.Read
                    lstIncidentTypes.Add(rs.Item("IncidentType"))
                Loop
                rs.Close()
                cmd.Dispose()
                ' Answering No stops the run. Yes goes on to the second check.
                If Globals.topMostMsgBox(ShortenedListMessage(lstIncidentTypes, "The following Original Incident Types do not have a category assigned:", 40), _
                                 MessageBoxButtons.YesNo, MessageBoxIcon.Question, Globals.gvMsgBoxTitle) = MsgBoxResult.No Then
                    Return False
                End If
            Else
                rs.Close()
                cmd.Dispose()
            End If

            ' Lists categories that have no response time for the first arriving appliance
            ' (VehicleArrivalPosition 1).
            sql = _
                "SELECT tblIncidentCategories.IncidentCategoryType " & _
                "FROM tblIncidentCategories " & _
                "WHERE tblIncidentCategories.IncidentCategoryPk Not In (SELECT IncidentCategoryPk  FROM tblIncidentResponseTimes WHERE VehicleArrivalPosition=1) " & _
                "ORDER BY tblIncidentCategories.IncidentCategoryType"

            cmd = New OleDbCommand(sql, Globals.gvAccessCn)
            rs = cmd.ExecuteReader

            If rs.HasRows Then
                Dim lstIncidentCategories As New List(Of String)
                Do While rs.Read
                    lstIncidentCategories.Add(rs.Item("IncidentCategoryType"))
                Loop
                rs.Close()
                cmd.Dispose()
                If Globals.topMostMsgBox(ShortenedListMessage(lstIncidentCategories, "The following Incident Categories do not contain a response time for at least the first appliance:", 40), _
                                 MessageBoxButtons.YesNo, MessageBoxIcon.Question, Globals.gvMsgBoxTitle) = MsgBoxResult.No Then
                    Return False
                End If
            Else
                rs.Close()
                cmd.Dispose()
            End If

        Catch ex As Exception
            Globals.topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, Globals.gvMsgBoxTitle)
            ' Any database error is shown and counts as a failed check.
            returnValue = False
        End Try
        Return returnValue
    End Function

    Private Function ShortenedListMessage(ByVal list As List(Of String), ByVal MainPrompt As String, ByVal lineLimit As Integer) As String
        ' This is to prepare a list that never exceeds linelimit, for display in a messagebox
        Dim sbList As New StringBuilder(MainPrompt)
        Dim NumToInclude As Integer = list.Count
        ' Three lines are kept for the prompt, the "others" line and the closing question, so the
        ' message stays within lineLimit lines. With 50 items and a limit of 40, 37 are listed,
        ' followed by "... and 13 others". A lineLimit of zero or less lists every item.
        If lineLimit > 0 AndAlso list.Count > lineLimit - 3 Then
            NumToInclude = lineLimit - 3
        End If
        For i As Integer = 0 To NumToInclude - 1
            sbList.Append(vbNewLine)
            sbList.Append(list(i))
        Next
        If NumToInclude < list.Count Then
            sbList.Append(vbNewLine)
            sbList.AppendFormat("... and {0} others", list.Count - lineLimit + 3)
        End If
        sbList.Append(vbNewLine)
        sbList.Append("Do you want to continue?")
        Return sbList.ToString
    End Function
#End Region

#Region "Break line routines "

    Private Sub LoadLineSegments(ByVal al As List(Of LineSegment), ByVal OverlayPos As Integer)
        ' Clear the list to be loaded with the break-lines
        al.Clear()

        ' Set CwmLinesAndAreas filter 
        sisLib.sisCreateClassTreeFilter(sis, "CwmLinesAndAreas", "-Item +Line +Area")

        ' Create 'Items' list 
        Dim _nGeometries As Integer
        Dim _nPoints As Integer
        Dim pt As String
        Dim _nXp As Double
        Dim _nYp As Double
        Dim _nZp As Double
        Dim prev_X As Double
        Dim prev_Y As Double
        Dim count As Integer
        ' Only Line and Area items pass the CwmLinesAndAreas filter, so area outlines become
        ' break-lines as well.
        _nGeometries = sisLib.sisScanOverlay(sis, "Items", OverlayPos, "CwmLinesAndAreas", "")
        For count = 0 To _nGeometries - 1
            sisLib.sisOpenList(sis, "Items", count)

            For _nGeometry As Integer = 0 To sisLib.sisGetNumGeom(sis) - 1

                _nPoints = sisLib.SisGetGeomNumPt(sis, _nGeometry)
                ' The previous point is reset for each geometry, so no segment joins two separate
                ' geometries.
                prev_X = 0
                prev_Y = 0

                For _nPoint As Integer = 0 To _nPoints - 1

                    pt = sisLib.SisGetGeomPt(sis, _nGeometry, _nPoint)
                    _nXp = 0
                    _nYp = 0
                    _nZp = 0

                    'split the point string into x and y coords
                    sisLib.sisSplitPos(sis, _nXp, _nYp, _nZp, pt)

                    ' Each pair of consecutive points gives one segment, so a geometry with n
                    ' points yields n-1 segments.
                    If _nPoint > 0 Then
                        ' Height is read but not stored, so segments are tested in plan only.
                        Dim ls As LineSegment
                        ls = New LineSegment
                        ls.X1 = prev_X
                        ls.Y1 = prev_Y
                        ls.X2 = _nXp
                        ls.Y2 = _nYp

                        al.Add(ls)
                    End If
                    prev_X = _nXp
                    prev_Y = _nYp

                Next _nPoint
            Next _nGeometry
        Next count

        ' Clear GIS Link's notion of the current list of selected items
        sisLib.sisEmptyList(sis, "Items")

    End Sub

    ''' <summary>
    ''' Returns False only when a break-lines overlay is named but no open overlay has that name.
    ''' Not allocating by straight line, or naming no overlay, both return True with
    ''' BreakLineOverlay at -1. On those early returns LineSegments is left as it was.
    ''' </summary>
    Function SetSavedBreakLineOverlay() As Boolean

        ' Sets BreakLineOverlay and loads LineSegments, uses global variable gvIncidentAllocationMethod and the .sip setting BreakLinesOverlay$

        BreakLineOverlay = -1

        ' Break-lines are only used when allocating by straight-line, otherwise do not do any break-line loading
        If gvIncidentAllocationMethod <> "StraightLine" Then Return True

        Dim BreakLineOverlayName As String
        BreakLineOverlayName = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::BreakLinesOverlay$", "")

        ' Check to see if they've overlays defined, if not just ignore the break-lines stuff
        If BreakLineOverlayName = "" Then Return True

        ' Now actually find the overlayname that exists
        Dim OverlayPos As Integer
        ' The first overlay whose name matches exactly is used. LineSegments must already be a
        ' list, because LoadLineSegments clears it and fills it.
        For OverlayPos = 0 To sisLib.sisGetInt(sis, 4, 0, "_nOverlay&") - 1
            Dim name As String
            name = sisLib.sisGetStr(sis, 5, OverlayPos, "_name$")
            If name = BreakLineOverlayName Then
                BreakLineOverlay = OverlayPos
                ' Load the break-lines into a list
                LoadLineSegments(LineSegments, BreakLineOverlay)
                Return True
            End If
        Next

        ' No overlay with the specified name has been found
        writeExclamation("Break-lines overlay is not available" & vbNewLine & vbNewLine & "Check the Options", MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' True when the straight line from station to incident crosses any break-line. An empty list
    ''' gives False.
    ''' </summary>
    Private Function LinesIntersectionTest(ByVal StationX As Double, ByVal StationY As Double, ByVal IncidentX As Double, ByVal IncidentY As Double, ByVal BreakLines As List(Of LineSegment)) As Boolean
        For Each ls As LineSegment In BreakLines
            If Globals.SegmentsIntersect(StationX, StationY, IncidentX, IncidentY, ls.X1, ls.Y1, ls.X2, ls.Y2) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Plotting routines "

    Private Sub PlotAssignment(ByVal OverlayNo As Integer, ByVal BaseId As String, ByVal IncidentX As Double, ByVal IncidentY As Double, ByVal IncidentNo As Long, ByVal IncidentType As String, ByVal VehicleClassPk As Integer, ByVal DateTimeAssigned As Double, ByVal TimeRequired As Double, ByVal shiftId As Integer, ByVal repN As Boolean, ByVal vehicleId As Long)

        Dim bBaseX As Double
        Dim bBaseY As Double
        Dim _nDefaultOverlay As Integer
        Dim _bDefaultChanged As Boolean

        ' A negative overlay number draws nothing.
        If OverlayNo < 0 Then
            GoTo ErrorHandler
        End If

        ' Get and remember the current default overlay
        _nDefaultOverlay = sisLib.sisGetInt(sis, 4, 0, "_nDefaultOverlay&")
        _bDefaultChanged = False

        ' The previous default is only restored when there was one. If none was set (-1),
        ' OverlayNo stays the default after this call.
        If ((_nDefaultOverlay >= 0) And (_nDefaultOverlay <> OverlayNo)) Then
            _bDefaultChanged = True
        End If

        ' Set the overlay we want to work in
        If _nDefaultOverlay <> OverlayNo Then
            ' Makes OverlayNo the default overlay so the new line is created in it.
            sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", OverlayNo)
        End If

        ' Get the base from where the app left from
        GetBaseXyFromPool(BaseId, bBaseX, bBaseY)

        ' Create a line from the base to the incident
        sisLib.sisMoveTo(sis, bBaseX, bBaseY, 0)
        sisLib.sisLineTo(sis, IncidentX, IncidentY, 0)
        sisLib.sisStoreAsLine(sis)

        ' Populate line with some useful attributes
        sisLib.sisSetInt(sis, 0, 0, "IncidentNo&", IncidentNo)
        sisLib.sisSetStr(sis, 0, 0, "StationId$", BaseId)
        sisLib.sisSetStr(sis, 0, 0, "IncidentType$", IncidentType)
        sisLib.sisSetStr(sis, 0, 0, "VehicleClass$", GetVehicleClassNameFromPool(VehicleClassPk))
        sisLib.sisSetFlt(sis, 0, 0, "Assigned#", DateTimeAssigned)
        sisLib.sisSetFlt(sis, 0, 0, "TimeRequired#", TimeRequired)
        sisLib.sisSetProperty(sis, 0, 0, "Assigned@", Date.FromOADate(DateTimeAssigned))
        ' TimeRequired is a fraction of a day, like an OLE Automation date, so 0.0125 is shown as
        ' "00:18:00". ToString formats the text before String.Format sees it, so the outer pattern
        ' has no effect. A value of one day or more shows only the part past midnight.
        sisLib.sisSetStr(sis, 0, 0, "TimeRequired$", String.Format("{0:HH:mm:ss}", Date.FromOADate(TimeRequired).ToString("HH:mm:ss")))

        Dim ShiftName As String = _listOfShifts.TextForNumber(shiftId)
        ' Shift$ and RepN$ are only written when there is a value, so some lines have neither
        ' attribute.
        If ShiftName <> "" Then
            sisLib.sisSetStr(sis, 0, 0, "Shift$", ShiftName)
        End If
        If repN Then
            sisLib.sisSetStr(sis, 0, 0, "RepN$", "Yes")
        End If
        sisLib.sisSetStr(sis, 0, 0, "VehicleId$", CStr(vehicleId))

        ' Update the line so that these new attributes are displayed
        sisLib.sisUpdateItem(sis)

        ' If we're modelling a prediction for a future hour, and a list exists then remember this call
        If _modelType = ModelType.Predict AndAlso _predictHourAssignmentsList <> "" Then
            sis.AddToList(_predictHourAssignmentsList)
        End If

        ' Reset default overlay
        If _bDefaultChanged Then
            sisLib.sisSetInt(sis, 4, 0, "_nDefaultOverlay&", _nDefaultOverlay)
        End If

        Exit Sub

ErrorHandler:
        Exit Sub
    End Sub

#End Region

End Module
