Imports System.Text
Imports Talbenor.SIS.GisLink.Library
Imports System.Data.OleDb

Partial Module modellingCommonCode

    ' following are the 'classes' in the modelling database

    ' last used variables

#Region "functions and procedures"
    Private Function SetUpViewPointsOverlay(ByVal WorkingView As String) As Integer
        Dim OverlayNo As Integer = -1

        ' the new overlay goes after the existing ones
        Dim NewOverlayNo As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")

        ' now set the sql for the overlay
        Dim SisSqlTable, SisSqlFields, SisSqlNames As String
        ' The table name is repeated once per field because table, field and name lists run in
        ' parallel, six entries each.
        SisSqlTable = WorkingView + "," + WorkingView + "," + WorkingView + "," + WorkingView + "," + WorkingView + "," + WorkingView
        SisSqlFields = "RecordId,IncidentNo,Easting,Northing,IncidentTypeOriginal,VehicleClassPk"
        SisSqlNames = "Record&,IncidentNo$,X#,Y#,IncType$,VehicleClass&"
        ' point overlay set-up
        If Not (sisDefineRecordset(sis, "SisRs", "ADO;" & AccessConString, SisSqlTable, SisSqlFields, SisSqlNames, "")) Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' -1 tells the caller no overlay was made.
            Return OverlayNo
        End If

        If Not (sisCreateDbPointOverlay(sis, NewOverlayNo, gvCrs, "SisRs", "Point", 2, 3, -1, -1, -1, -1, 2000000)) Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Return OverlayNo
        End If

        sisSetStr(sis, 5, NewOverlayNo, "_name$", WorkingView)
        sisRefreshDataset(sis, sisGetInt(sis, 5, NewOverlayNo, "_nDataset&"))
        OverlayNo = NewOverlayNo
        Return OverlayNo
    End Function

    ''' <summary>
    ''' al is cleared and refilled across all three categories, so this counts distinct classes.
    ''' </summary>
    Private Function TotalNumVehicleClasses(ByVal ARTable As String, ByRef al As ArrayList) As Integer
        GetAListOfVehicleClasses(ARTable, al)
        Return al.Count
    End Function

    ''' <summary>
    ''' Matches are collected first and removed in a second loop because removing from an ArrayList
    ''' during its For Each throws. Every entry must be a numeric string for CInt.
    ''' </summary>
    Private Sub WeedOutUnusedVcClasses(ByVal al As ArrayList)
        ' remove any vcs with no members from a list of vcs in an incident type classes table
        Dim al2 As New ArrayList
        For Each vc As String In al
            If CheckVehiclePoolForType(Appliances, CInt(vc)) = 2 Then
                ' class in database, but no instances in pool
                al2.Add(vc)
            End If
        Next
        For Each vc As String In al2
            al.Remove(vc)
        Next
    End Sub

    Private Sub GetAListOfVehicleClasses(ByVal ARTTable As String, ByRef al As ArrayList, _
                               Optional ByVal iClass As Integer = -1)
        ' get a list of vehicle classes represented in the incident type performance table or 
        ' the vehicleincidentassociation table
        If iClass = -1 Then
            ' get all classes

            al.Clear()

            Dim cnt As Integer

            ' Categories 0, 1 and 2 are appended in that order into one list cleared once, so
            ' special-request classes come first. A class found in an earlier category is not
            ' added again.
            For cnt = 0 To 2
                GetAListOfVehicleClassesInternal(ARTTable, al, cnt)
            Next
        Else
            ' get classes - if ARTTable = tblIncidentTypeArms its IA classes
            ' if its the view on performance targets, it will give the IT classes
            ' call on its own
            al.Clear()
            GetAListOfVehicleClassesInternal(ARTTable, al, iClass)
        End If
    End Sub

    Private Sub GetAListOfVehicleClassesInternal(ByVal ARTTable As String, ByRef al As ArrayList, ByVal iClass As Integer)
        ' get a list of vehicle classes represented in the incident type performance table or 
        ' the vehicleincidentassociation table 
        Dim sb As New StringBuilder

        Select Case iClass
            Case 0
                ' special requests
                sb.Append("SELECT ")
                sb.Append(ARTTable)
                sb.Append(".VehicleClassPk FROM ")
                sb.Append(ARTTable)
                sb.Append(" INNER JOIN tblVehicleClasses ON ")
                sb.Append(ARTTable)
                ' SpecialRequest is grouped so HAVING can test it; -1 is the Access value for
                ' True.
                sb.Append(".VehicleClassPk = tblVehicleClasses.VehicleClassPk GROUP BY ")
                sb.Append(ARTTable)
                sb.Append(".VehicleClassPk,SpecialRequest")

                If gvCompatHasVehClassSelOrder Then
                    sb.Append(", tblVehicleClasses.SelectionOrder")
                End If

                sb.Append(" HAVING SpecialRequest=-1")
            Case 1
                ' app classes present in the vehcile incident type association table
                ' from non '*' incident types
                sb.Append("SELECT tblVehicleIncidentAssociation.VehicleClassPk FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk GROUP BY tblVehicleIncidentAssociation.VehicleClassPk, tblVehicleIncidentAssociation.OriginalIncidentType, tblVehicleClasses.SelectionOrder, tblVehicleIncidentAssociation.NamedPeriod, tblVehicleIncidentAssociation.MustAccompany, tblVehicleIncidentAssociation.Qualifier, tblVehicleIncidentAssociation.Para1")

                If gvCompatHasVehClassSelOrder Then
                    sb.Append(", tblVehicleClasses.SelectionOrder")
                End If

                sb.Append(" HAVING ((tblVehicleIncidentAssociation.OriginalIncidentType<>'*')) OR ((tblVehicleIncidentAssociation.OriginalIncidentType='*') AND (tblVehicleIncidentAssociation.NamedPeriod IS NOT NULL)) OR ((tblVehicleIncidentAssociation.OriginalIncidentType='*') AND (tblVehicleIncidentAssociation.MustAccompany IS NOT NULL) AND (tblVehicleIncidentAssociation.Qualifier IS NOT NULL) AND (tblVehicleIncidentAssociation.Para1 IS NOT NULL))")
            Case 2
                ' just app classes present in allways/based on records only
                sb.Append("SELECT tblVehicleIncidentAssociation.VehicleClassPk FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk GROUP BY tblVehicleIncidentAssociation.VehicleClassPk, tblVehicleIncidentAssociation.OriginalIncidentType,  tblVehicleIncidentAssociation.MustAccompany, tblVehicleIncidentAssociation.Qualifier, tblVehicleIncidentAssociation.Para1, tblVehicleIncidentAssociation.NamedPeriod")

                If gvCompatHasVehClassSelOrder Then
                    sb.Append(", tblVehicleClasses.SelectionOrder")
                End If

                sb.Append(" HAVING ( tblVehicleIncidentAssociation.OriginalIncidentType = ""*"" AND tblVehicleIncidentAssociation.MustAccompany IS NULL AND tblVehicleIncidentAssociation.Qualifier IS NULL AND tblVehicleIncidentAssociation.Para1 IS NULL AND tblVehicleIncidentAssociation.NamedPeriod IS NULL )")
            ' Any other iClass shows an error and leaves al empty, since the caller has just
            ' cleared it.
            Case Else
                writeExclamation("Unrecognised class in GetAListOfVehicleClassesInternal", MessageBoxIcon.Error)
                Exit Sub
        End Select

        ' An Access grouped query can only order by a grouped column, which is why SelectionOrder
        ' joins the GROUP BY whenever this ORDER BY is added.
        If gvCompatHasVehClassSelOrder Then
            sb.Append(" ORDER BY SelectionOrder")
        End If

        ' open the connection string - will only happen is the model doesn't have a report
        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDbConnection
        End If
        ' A connection string can only be assigned while the connection is closed, so an open
        ' shared connection is reused as it is and left open afterwards.
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' create the vehicle type list
        Dim accessCmd As OleDbCommand
        Dim accessRs As OleDbDataReader

        Try
            accessCmd = New OleDbCommand(sb.ToString, gvAccessCn)
            accessRs = accessCmd.ExecuteReader
        Catch ex As Exception
            writeExclamation("Error building list of vehicle classes" + vbNewLine + ex.Message, _
                             MessageBoxIcon.Error)

            ' Classes collected by earlier categories stay in al after a failure here.
            Exit Sub
        End Try

        While accessRs.Read()
            ' The inner join on VehicleClassPk drops null keys, so this value is never DBNull. The
            ' list holds strings, which callers pass through CInt.
            Dim vcl As String = accessRs.Item(0)
            ' The GROUP BY lists split a class over many rows, by incident type, period and so on,
            ' so the same VehicleClassPk arrives repeatedly and only its first occurrence is kept.
            If Not IsInArrayList(al, vcl) Then
                al.Add(vcl)
            End If
        End While

        ' The reader is closed before the next category runs on the same shared connection, since
        ' an OleDb connection holds only one open reader.
        accessRs.Close()
        accessCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the new view name, msb followed by the next view number, or an empty string if
    ''' CREATE VIEW fails. ForThisVC is written unquoted and must be numeric.
    ''' </summary>
    Public Function CreateSubViewOnVc(ByVal ViewName As String, ByVal ForThisVC As String) As String
        ' create a sub view on the vc in the view
        Dim NewView As String = ""

        Dim ViewNo As String = "msb" + GetViewNumber()
        Dim sb As New StringBuilder()
        sb.Append("CREATE VIEW ")
        sb.Append(ViewNo)
        sb.Append(" AS SELECT * FROM ")
        sb.Append(ViewName)
        sb.Append(" WHERE VehicleClassPk = ")
        sb.Append(ForThisVC)
        Dim sSql As String = sb.ToString()

        If ExecuteSql(sSql, True, 0) = True Then
            NewView = ViewNo
        End If

        Return NewView
    End Function

    Public Function CreateSubViewOnVcAndIncidentType(ByVal ViewName As String, ByVal vc As String, _
                                                     ByVal ExcludeVCs As ArrayList) As String
        ' create a sub view of records in the view which match the incident type as well
        Dim NewView As String = ""
        Dim SearchStarted As Boolean = False

        ' first need the incident types to restrict on
        Dim incidentTypes As New ArrayList()
        GetListOfIncidentsForVc(CInt(vc), incidentTypes)

        Dim ViewNo As String = "msc" + GetViewNumber()
        Dim sb As New StringBuilder()
        sb.Append("CREATE VIEW ")
        sb.Append(ViewNo)
        sb.Append(" AS SELECT * FROM ")
        sb.Append(ViewName)
        ' A lone "*" type adds no incident restriction, so every incident type in the view is
        ' kept.
        If incidentTypes.Count > 0 Then
            If incidentTypes.Count = 1 Then
                If incidentTypes(0) <> "*" Then
                    sb.Append(" WHERE ")
                    sb.Append(ViewName)
                    sb.Append(".IncidentTypeOriginal='")
                    sb.Append(Replace(CStr(incidentTypes(0)), "'", "''"))
                    sb.Append("' ")
                    SearchStarted = True
                End If
            ElseIf Not incidentTypes.Contains("*") Then
                sb.Append(" WHERE ")
                sb.Append(ViewName)
                sb.Append(".IncidentTypeOriginal IN (")
                Dim count As Integer = 0
                For Each inct As String In incidentTypes
                    count += 1
                    If count > 1 Then
                        sb.Append(", ")
                    End If
                    sb.Append("'")
                    sb.Append(Replace(inct, "'", "''"))
                    sb.Append("'")
                Next
                ' The trailing space lets the exclusion clause begin with "AND ". Example: CREATE
                ' VIEW msc12 AS SELECT * FROM v WHERE v.IncidentTypeOriginal IN ('A', 'B') AND
                ' v.VehicleClassPk NOT IN (3, 5)
                sb.Append(") ")
                SearchStarted = True
            End If
        End If

        ' now check if any vcs to exclude
        If ExcludeVCs.Count > 0 Then
            If SearchStarted = True Then
                sb.Append("AND ")
            Else
                sb.Append(" WHERE ")
            End If
            sb.Append(ViewName)
            sb.Append(".VehicleClassPk ")
            If ExcludeVCs.Count = 1 Then
                sb.Append("<>")
                ' Class keys are written unquoted, so ExcludeVCs must hold numeric strings.
                sb.Append(CStr(ExcludeVCs(0)))
            Else
                sb.Append("NOT IN (")
                Dim count As Integer = 0
                For Each ex As String In ExcludeVCs
                    count += 1
                    If count > 1 Then
                        sb.Append(", ")
                    End If
                    sb.Append(ex)
                Next
                sb.Append(")")
            End If
        End If
        Dim sSql As String = sb.ToString()

        If ExecuteSql(sSql, True, 0) = True Then
            NewView = ViewNo
        End If

        Return NewView
    End Function

    Private Sub GetListOfIncidentsForVc(ByVal Vc As Integer, ByVal al As ArrayList)
        ' want incident types in a given vehicleclasspk
        al.Clear()

        Dim ssql As String = "SELECT OriginalIncidentType FROM tblVehicleIncidentAssociation WHERE VehicleClassPk = " _
                             + CStr(Vc)

        PopulateArrayListFromDatabase(al, ssql)
    End Sub

    ''' <summary>
    ''' Only the first capacity slot matching iVC decides the result. A class with no slot, or a
    ''' slot of zero, gives False. A BaseMaxAppliances of -1 means no per-station limit.
    ''' </summary>
    Private Function BaseHasCapacityForVC(ByVal base As BaseLocation, ByVal iVC As Integer) As Boolean
        ' does this base have capacity for the requested vehicle class?
        For cnt2 As Integer = 0 To BaseCapacityClasses
            ' The slot loop runs 0 To BaseCapacityClasses inclusive, so the capacity arrays need
            ' BaseCapacityClasses + 1 entries. One more vehicle must still fit: with capacity 2
            ' and one present, 2 <= 2 passes; with two present, 3 <= 2 fails.
            If base.BaseCapacityClass(cnt2) = iVC Then
                ' it has an element for this vc
                If base.BaseCapacity(cnt2) = 0 Then
                    ' can't get one
                    Return False
                Else
                    ' can have some, but have we filled capacity?
                    If CountVehiclesAtBase(Appliances, base.BaseId, iVC, False) + 1 <= base.BaseCapacity(cnt2) Then
                        ' no, but are we at the per-station max
                        If base.BaseMaxAppliances = -1 Then
                            ' no max per station so not full
                            Return True
                        Else
                            ' a max per base is set
                            If CountVehiclesAtBase(Appliances, base.BaseId, 0, False) < base.BaseMaxAppliances Then
                                ' we've not yet got the max number of appliances
                                Return True
                            Else
                                ' already at max number of appliances for base
                                Return False
                            End If
                        End If
                    Else
                        ' at max capacity for vehicles of 'iVC' class at this station
                        Return False
                    End If
                End If
            End If
        Next
        ' its not a valid capacity class for the requested vehicle class at all
        Return False
    End Function

    ''' <summary>
    ''' Unlike BaseHasCapacityForVC, this does not count vehicles of the class already at the base.
    ''' It only looks at nonzero capacity and the per-station maximum.
    ''' </summary>
    Private Function NumBasesWithCapacityForVc(ByVal VC As Integer) As Integer
        ' want the number of bases which have capacity for whatever there is capacity for
        ' used when deciding whether to extend search criteria
        Dim Count As Integer = 0

        For Each base As BaseLocation In Bases
            For cnt2 As Integer = 0 To BaseCapacityClasses
                If base.BaseCapacityClass(cnt2) = VC Then
                    ' it has an element for this vc
                    If base.BaseCapacity(cnt2) > 0 Then
                        ' good its got some capacity

                        ' but do we care if theres been an individual per-station max set?
                        If base.BaseMaxAppliances = -1 Then
                            ' no we don't, we want all bases with capacity
                            Count += 1
                        Else
                            ' there is a max set, we only want those bases not at max capacity
                            If CountVehiclesAtBase(Appliances, base.BaseId, 0, False) < base.BaseMaxAppliances Then
                                ' we've not yet got the max number of appliances
                                Count += 1
                            End If
                        End If
                    End If
                End If
            Next
        Next

        Return Count
    End Function

    ''' <summary>
    ''' Writes one status row per record id with Status 1. ExecuteSql results are ignored, and strVc
    ''' is written unquoted so it must be numeric.
    ''' </summary>
    Private Sub MarkRecordsProcessedInStatusTable(ByVal StatusTable As String, ByVal rIds As List(Of String), _
                                      ByVal strVc As String)
        ' want to mark the record as dealt with so that it is not dealt with as 1st/2nd/3rd etc.
        For Each rid As String In rIds
            Dim sb As New StringBuilder()
            sb.Append("INSERT INTO ")
            sb.Append(StatusTable)
            sb.Append(" ( RecordId, Status, VC ) VALUES ( '")
            sb.Append(Replace(rid, "'", "''"))
            sb.Append("', 1, ")
            sb.Append(strVc)
            sb.Append(" )")
            Dim sSql As String = sb.ToString()

            ExecuteSql(sSql, True, 0)
        Next
    End Sub

    ''' <summary>
    ''' When the base is not found the ByRef outputs are left untouched and False is returned.
    ''' </summary>
    Private Function GetBaseDetailsFromPool(ByVal BaseId As String, ByRef BaseX As Double, ByRef BaseY As Double, _
                                 ByRef ReactionTime As Double) As Boolean
        ' look up the base in the pool of bases and return its location and reaction time
        For Each base As BaseLocation In Bases

            If base.BaseId = BaseId Then
                ' collect the information we need
                BaseX = base.BaseX
                BaseY = base.BaseY
                ReactionTime = base.BaseReactionTime

                Return True
            End If
        Next

        ' didn't find the base_
        Return False
    End Function

    ''' <summary>
    ''' A missing base gives 0, not the -1 that means no per-station limit.
    ''' </summary>
    Private Function GetBaseMaxAppliancesFromPool(ByVal BaseId As String) As Integer
        ' look up the base in the pool of bases and return its maximum number of appliances
        For Each base As BaseLocation In Bases
            If base.BaseId = BaseId Then
                ' collect the information we need
                Return base.BaseMaxAppliances
            End If
        Next

        ' didn't find the base_
        Return 0
    End Function

    ''' <summary>
    ''' An empty string is also the AppBase of an unplaced appliance, so callers cannot tell a
    ''' missing appliance from an unbased one.
    ''' </summary>
    Private Function getBaseIdFromAppId(ByVal applist As List(Of Appliance), ByVal applianceId As Integer) As String
        ' find the appliance in the list and return where its based
        For Each appliance As Appliance In applist
            If appliance.AppId = applianceId Then
                Return appliance.AppBase
            End If
        Next

        ' didn't find the appliance in the list (should never happen)
        Return ""
    End Function

    Private Sub CountVehiclesInPoolByType(ByVal VC As Integer, ByRef Total As Integer, ByRef Free As Integer)
        ' initialise
        Total = 0
        Free = 0

        For Each appliance As Appliance In Appliances
            If appliance.AppClass = VC Then
                ' its the right class of appliance
                Total += 1

                ' An empty AppBase marks an appliance not yet placed at a base.
                If appliance.AppBase = "" Then
                    ' appliance is available
                    Free += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' OverlayStatii must hold at least NumOverlays entries, and NumOverlays should not change
    ''' before RestoreOverlaysStatus runs.
    ''' </summary>
    Private Sub SaveOverlaysStatus()
        For cnt As Integer = 0 To NumOverlays - 1
            OverlayStatii(cnt) = sisGetInt(sis, 5, cnt, "_status&")
        Next
    End Sub

    Private Sub RestoreOverlaysStatus()
        For cnt As Integer = 0 To NumOverlays - 1
            ' Errors are swallowed per overlay so one failure does not stop the rest being
            ' restored before the single redraw.
            Try
                sisSetInt(sis, 5, cnt, "_status&", OverlayStatii(cnt))
            Catch ex As Exception
            End Try
        Next
        sisRedraw(sis, 1)
    End Sub

    Private Sub SetOverlaysInvisible()
        For cnt As Integer = 0 To NumOverlays - 1
            sisSetInt(sis, 5, cnt, "_status&", 0)
        Next
        sisRedraw(sis, 1)
    End Sub

    Private Sub SetOverlayStatus(ByVal OverlayNo As Integer, ByVal OverlayStatus As Integer)
        sisSetInt(sis, 5, OverlayNo, "_status&", OverlayStatus)
        sisRedraw(sis, 1)
    End Sub

    Private Function GetItnOverlay() As Integer
        ' this procedure finds the topology overlay in the view
        Dim intOlCnt As Integer
        Dim Num As Long
        For intOlCnt = 0 To NumOverlays - 1
            ' only want to do the scan is the topo ol is visible
            If sisGetInt(sis, 5, intOlCnt, "_nIcon&") = 1 Then
                Num = sisScanOverlay(sis, "TempList", intOlCnt, "CwmTopologyFilter", "")
                ' TempList is emptied before the count is tested, so it is cleared on every path.
                sisEmptyList(sis, "TempList")
                If Num > 0 Then
                    Return intOlCnt
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Builds a filter such as SG="A" OR SG="B". It lists first every base with nonzero capacity
    ''' for the class, then any base already holding an appliance of that class. It is an empty
    ''' string when neither applies.
    ''' </summary>
    Private Function MakeStationGroundFilter(ByVal sgProp As String, ByVal VC As String) As String
        ' routine builds a filter from the list of base id's to be used with sisscanoverlay
        Dim vc_ As Integer = CInt(VC)

        Dim NumBases As Integer = 0

        Dim FilterString As New StringBuilder

        For Each base As BaseLocation In Bases
            For cnt2 As Integer = 0 To BaseCapacityClasses
                If base.BaseCapacityClass(cnt2) = vc_ Then
                    ' this base has a capacity for this VC
                    If base.BaseCapacity(cnt2) > 0 Then
                        NumBases += 1
                        If NumBases > 1 Then
                            FilterString.Append(" OR ")
                        End If
                        FilterString.Append(sgProp)
                        FilterString.Append("=")
                        FilterString.Append(Chr(34))
                        FilterString.Append(base.BaseId)
                        FilterString.Append(Chr(34))
                    End If
                End If
            Next
        Next

        Dim Results As String = FilterString.ToString()

        ' now add any appliance id's for appliances of the class in question
        For Each appliance As Appliance In Appliances
            If appliance.AppClass = vc_ And appliance.AppBase <> "" Then
                Dim appName As String = sgProp + "=" + Chr(34) + appliance.AppBase + Chr(34)
                ' Only the base-capacity terms in Results are searched. Keeping both quote marks
                ' in appName stops base "B1" from matching inside the term for "B12".
                If InStr(Results, appName, vbTextCompare) = 0 Then
                    If NumBases > 0 Then
                        FilterString.Append(" OR ")
                    End If
                    FilterString.Append(appName)

                    NumBases += 1
                End If
            End If
        Next

        MakeStationGroundFilter = FilterString.ToString()
    End Function

    Private Function CreateDataSetSg(ByVal overlayno As Integer, ByRef NumCallouts As Integer, _
                                     ByRef NumOutSg As Integer) As DataSet
        Dim sis_ds As New DataSet()
        Dim dttbl As New DataTable("CalloutRequests")
        ' This pre-sizes the table for 200 rows; it still grows past that.
        dttbl.MinimumCapacity = 200

        ' Create the typed columns in the DataTable.
        Dim dtcol As DataColumn
        dtcol = New DataColumn("RecordId", GetType(Long))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("Assigned", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("Mobilised", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("InAttendance", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("Released", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("OwningStation", GetType(String))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("X", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("Y", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("TimeToNearest", GetType(Double))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("IncidentNo", GetType(Long))
        dttbl.Columns.Add(dtcol)

        dtcol = New DataColumn("IncidentTypeOriginal", GetType(String))
        dttbl.Columns.Add(dtcol)
        dtcol = New DataColumn("VehicleClassPk", GetType(Integer))
        dttbl.Columns.Add(dtcol)
        If gvCompatHasLifeRisk Then
            dtcol = New DataColumn("LifeRiskCategory", GetType(String))
            dttbl.Columns.Add(dtcol)
        End If

        sisCreateListFromOverlay(sis, overlayno, "ItemList")

        NumCallouts = sisGetListSize(sis, "ItemList")
        NumOutSg = 0
        If NumCallouts > 0 Then
            ' now stuff in mobilised and in attendance times - must get location from station ground
            sisGetOverlaySchema(sis, overlayno, "IAS_schema")
            ' The schema is loaded before sisOpenListCursor so the cursor is built against it.
            sisLoadSchema(sis, "IAS_schema")            ' cursor construction is more efficient with schema loaded

            ' want the station ground x,y schema formula
            Dim StnGroundXySchemaFormula As String = _
                sisGetStr(sis, 12, _containerSchemaColumn, "_formula$")

            ' create a new cursor to avoid compromising SelectionFromOverlay
            Dim cursorFields As String = "Record&" + vbTab + "Assigned@" + vbTab + "Mobilised@" + _
                vbTab + "InAttendance@" + vbTab + "Released@" + vbTab + StnGroundXySchemaFormula + vbTab + _
                "_ox#" + vbTab + "_oy#" + vbTab + "IncidentNo$" + vbTab + "IncType$" + vbTab _
                 + "VehicleClass&" + vbTab + "LifeRiskCategory$"

            ' the cursor field names have been optimised for speed of construction 
            ' and must therefore be specified in this order
            ' RecordId, Assigned, Mobilised, InAttendance, Released, StationGroundXYFormula,
            ' _ox, _oy, IncidentNo, IncType, VehicleClass, LifeRiskCategory
            ' This allows rapid construction of the cursor in the DLL (in about 0.4s)
            sisOpenListCursor(sis, "ListCursor", "ItemList", cursorFields)
            For cnt As Integer = 0 To NumCallouts - 1
                ' get the record info from the cursor
                Dim fldList As String = sisGetCursorFieldValues(sis, "ListCursor", vbTab, "NULL")
                ' Each value lands at the index of its field in cursorFields: 0 is Record&, 5 the
                ' station ground formula, 6 and 7 the callout's _ox# and _oy#, and 11
                ' LifeRiskCategory$. Reordering cursorFields means reindexing every read below.
                Dim FldValues() As String = fldList.Split(vbTab)

                ' set the mobilised and in attendance info
                Dim BaseX As Double = CDbl(FldValues(6))
                Dim BaseY As Double = CDbl(FldValues(7))

                Dim dRow As DataRow
                dRow = dttbl.NewRow()

                dRow.Item("RecordId") = CLng(FldValues(0))
                dRow.Item("Assigned") = GetDateSerialStandardFormat(FldValues(1))
                dRow.Item("Mobilised") = GetDateSerialStandardFormat(FldValues(2))
                dRow.Item("InAttendance") = GetDateSerialStandardFormat(FldValues(3))
                dRow.Item("Released") = GetDateSerialStandardFormat(FldValues(4))
                dRow.Item("X") = BaseX
                dRow.Item("Y") = BaseY
                ' TimeToNearest starts at -1 and is not worked out in this function.
                dRow.Item("TimeToNearest") = -1
                dRow.Item("IncidentNo") = CLng(FldValues(8))
                dRow.Item("IncidentTypeOriginal") = FldValues(9)
                dRow.Item("VehicleClassPk") = CInt(FldValues(10))
                If FldValues(11) <> "NULL" Then
                    dRow.Item("LifeRiskCategory") = FldValues(11)
                End If

                ' if no station specified, get from StnGroundXY overlay1
                If FldValues(5) = "NULL" Then
                    NumOutSg += 1
                    ' this attribute will be set up in the container overlay
                    ' event will not happen for any selection from this overlay
                    ' all container overlay features to have been assigned to a unit

                    ' get the closest sg feature to the callout
                    GetClosest(SgOverlayNo, BaseX, BaseY)
                    Dim OwningStation As String = sisEvaluateStr(sis, 0, 0, SgProperty)

                    dRow.Item("OwningStation") = OwningStation
                Else
                    dRow.Item("OwningStation") = FldValues(5)
                End If

                dttbl.Rows.Add(dRow)

                ' move the cursor to the next record
                sisMoveCursor(sis, "ListCursor", 1)
            Next
        End If

        ' close and destroy the cursor
        sisCloseCursor(sis, "ListCursor")
        ' The cursor is closed and the list emptied even when there were no callouts.
        sisEmptyList(sis, "ItemList")

        sis_ds.Tables.Add(dttbl)

        Return sis_ds
    End Function

    Private Sub GetClosest(ByVal overlayNo As Integer, ByVal x As Double, ByVal y As Double)
        ' The strict comparison means ties keep the earlier feature, and a feature 999999999 or
        ' more away is never chosen. Distance is measured to each feature's _ox#, _oy# origin.
        Dim Lowest As Double = 999999999
        Dim ObjNo As Integer = -1
        sisEmptyList(sis, "MyList")

        Dim NumObjects As Integer = sisScanOverlay(sis, "MyList", CShort(overlayNo), "CwmLinesAndAreas", "")
        ' no objects in the ground overlay means there is nothing to search
        If NumObjects <> 0 Then
            For cnt As Integer = 0 To NumObjects - 1
                sisOpenList(sis, "MyList", cnt)
                Dim x2 As Double = sisGetFlt(sis, 0, 0, "_ox#")
                Dim y2 As Double = sisGetFlt(sis, 0, 0, "_oy#")

                Dim distance As Double = GetDistanceBetween2Points(x, y, x2, y2)

                If distance < Lowest Then
                    Lowest = distance
                    ObjNo = cnt
                End If
            Next
        End If

        ' If nothing was found no object is opened here, and the current object stays as it was.
        If ObjNo <> -1 Then
            ' leave the closest station ground feature as the current object
            sisOpenList(sis, "MyList", ObjNo)
        End If

        ' tidy up
        sisEmptyList(sis, "MyList")
    End Sub

    ''' <summary>
    ''' Type 1 gives, for example, "Monday, hour 9, 3 of 10 [class] callouts are outside ...", with
    ''' intpar1 the class, intpar2 the total and intpar3 the count outside. Type 2 uses intpar1 and
    ''' intpar2 only. Any other type shows a box and logs nothing.
    ''' </summary>
    Private Sub AddToMessageLog(ByVal MessageLog As ArrayList, ByVal DayName As String, _
                                ByVal Hour As Integer, ByVal MsgType As Integer, _
                                ByVal intpar1 As Integer, ByVal intpar2 As Integer, _
                                ByVal intpar3 As Integer)
        Dim sb As New StringBuilder()
        sb.Append(DayName)
        sb.Append(", hour ")
        sb.Append(CStr(Hour))
        sb.Append(", ")
        ' work out what text to apply
        Select Case MsgType
            Case 1
                sb.Append(CStr(intpar3))
                sb.Append(" of ")
                sb.Append(CStr(intpar2))
                sb.Append(" ")
                sb.Append(GetApplianceClassNameFromPool(intpar1))
                sb.Append(" callouts are outside station areas with applicances of that class")
            Case 2
                sb.Append("Reducing distribution of ")
                sb.Append(GetApplianceClassNameFromPool(intpar1))
                sb.Append(" appliances from ")
                sb.Append(CStr(intpar2))
                sb.Append(" stations")
            Case Else
                topMostMsgBox("Unrecognised message type", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                Exit Sub
        End Select

        MessageLog.Add(sb.ToString())
    End Sub

    ''' <summary>
    ''' The name comes from the first appliance of the class, so a class with no appliance in the
    ''' pool gets the placeholder text.
    ''' </summary>
    Private Function GetApplianceClassNameFromPool(ByVal vclass As Integer) As String
        For Each appliance As Appliance In Appliances
            If appliance.AppClass = vclass Then
                Return appliance.AppClassName
            End If
        Next

        ' shouldn't get here
        Return "[vehicle class not found]"
    End Function
#End Region
End Module
