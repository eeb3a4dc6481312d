Imports Talbenor.SIS.GisLink.Library
Imports System.Text
Imports Microsoft.Office.Interop

Partial Module modellingCommonCode

    ''' <summary>
    ''' Check that there are sufficient spaces at the stations for all the vehicles
    ''' </summary>
    ''' <returns>
    ''' If OK:            Return TRUE
    ''' If insufficient:  Warn the user and ask if he wants to continue.
    '''                   If YES, Return TRUE.
    '''                   I NO,  Return FALSE.
    ''' </returns>
    ''' <remarks></remarks>
    Private Function CheckSpaces() As Boolean
        ' When nothing is unallocated, the capacity check is skipped entirely.
        If noUnallocatedVehicles() Then
            Return True
        End If

        Dim blnFault As Boolean = False
        ' These arrays run in parallel. Each index holds one distinct class value (baseClass), the
        ' spaces summed over all bases for it (baseQty), and the vehicles of that class (vehQty).
        ' idx is the last index in use.
        Dim baseClass(BaseCapacityClasses) As Integer
        Dim baseQty(BaseCapacityClasses) As Integer
        Dim vehQty(BaseCapacityClasses) As Integer
        Dim idx, classno, ivc As Integer

        'clear the arrays
        For classno = 0 To BaseCapacityClasses
            baseClass(classno) = 0
            baseQty(classno) = 0
            vehQty(classno) = 0
        Next

        'populate the base capacity arrays
        idx = -1
        'idx is the next index in the array which is currently unused
        For Each datBase As BaseLocation In Bases
            For classno = 0 To BaseCapacityClasses
                If datBase.BaseCapacityClass(classno) > 0 Then
                    Dim blnExists As Boolean = False
                    For ivc = 0 To idx
                        If datBase.BaseCapacityClass(classno) = baseClass(ivc) Then
                            ' Capacities from every base offering the same class value add
                            ' together. For example, bases with 3 and 1 class-2 spaces give
                            ' baseQty = 4.
                            baseQty(ivc) += datBase.BaseCapacity(classno)
                            blnExists = True
                        End If
                    Next ivc
                    If Not blnExists Then
                        'add a new entry
                        idx += 1
                        baseClass(idx) = datBase.BaseCapacityClass(classno)
                        baseQty(idx) = datBase.BaseCapacity(classno)
                    End If
                End If
            Next
        Next
        'populate the vehicle capacity arrays
        For Each datApp As Appliance In Appliances
            If datApp.AppClass > 0 Then
                Dim blnExists As Boolean = False
                For ivc = 0 To idx
                    If baseClass(ivc) = datApp.AppClass Then
                        vehQty(ivc) += 1
                        blnExists = True
                    End If
                Next ivc
                ' A vehicle class that no base offers gets a new entry with baseQty 0, so even one
                ' such vehicle is reported as insufficient.
                If Not blnExists Then
                    'add a new entry
                    idx += 1
                    baseClass(idx) = datApp.AppClass
                    vehQty(idx) = 1
                End If
            End If
        Next
        'check we have sufficient base spaces
        For classno = 0 To idx
            ' The check is strict. Five vehicles against four spaces fails, while four against
            ' four passes.
            If vehQty(classno) > baseQty(classno) Then
                blnFault = True
            End If
        Next classno

        If blnFault Then
            Dim sb As New StringBuilder
            sb.Append("There is insufficient capacity at the stations to accommodate all the resources")
            sb.Append(vbNewLine)
            sb.Append(vbNewLine)
            For classno = 0 To idx
                If vehQty(classno) > baseQty(classno) Then
                    Dim dblTargetTime As Double = 0
                    Dim blnUseTargetTime As Boolean = False
                    Dim strVehClass As String = ""
                    If vehQty(classno) = 1 Then
                        sb.Append("There is ")
                    Else
                        sb.Append("There are ")
                    End If
                    sb.Append(CStr(vehQty(classno)))
                    sb.Append(" ")
                    ' Only strVehClass is used from this call; the time values are scratch.
                    blnUseTargetTime = GetVehicleClassDetails(CStr(baseClass(classno)), strVehClass, dblTargetTime, dblTargetTime, blnUseTargetTime, dblTargetTime)
                    sb.Append(strVehClass)
                    If vehQty(classno) = 1 Then
                        sb.Append(" vehicle ")
                    Else
                        sb.Append(" vehicles ")
                    End If
                    sb.Append("defined and ")
                    sb.Append(CStr(baseQty(classno)))
                    If baseQty(classno) = 1 Then
                        sb.Append(" space available")
                    Else
                        sb.Append(" spaces available")
                    End If
                    sb.Append(vbNewLine)
                End If
            Next classno

            sb.Append(vbNewLine)
            sb.Append("Do you want to continue?")
            ' Only interactive runs ask the user. Every other run mode logs the shortfall to the
            ' audit file and continues as if the answer were Yes.
            If gvRunMode = RunMode.User Then
                'ask the user if (s)he wants to continue
                If topMostMsgBox(sb.ToString, MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = vbYes Then
                    Return True
                Else
                    Return False
                End If
            Else
                'write a warning in the audit log then return true
                AuditFileWriteNoTab(sb.ToString)
                AuditFileWriteNoTab("Model is continuing...")
                Return True
            End If
        Else
            Return True
        End If
    End Function

    Private Sub ZeroBaseWorkingValue()
        'reset working value to zero for all bases
        For n As Integer = 0 To Bases.Count - 1
            Dim datBase As BaseLocation = Bases(n)
            datBase.iwv = 0
            ' The element is written back after the change. If BaseLocation is a structure,
            ' editing only the local copy would leave the list unchanged.
            Bases(n) = datBase
        Next n
    End Sub

    Private Sub IncrementWorkingValue(ByVal BaseId As String)
        For n As Integer = 0 To Bases.Count - 1
            Dim datBase As BaseLocation = Bases(n)
            If datBase.BaseId = BaseId Then
                Dim wv As Integer = datBase.iwv
                wv += 1
                datBase.iwv = wv
                Bases(n) = datBase
                ' Only the first base with a matching id is incremented.
                Return
            End If
        Next
    End Sub

    Private Function CountCalloutsByBase(ByVal PointOverlayNo As Integer) As Integer
        'returns the number of bases to which callouts are assigned
        'if no callouts then return zero
        Dim lngListSize As Integer = 0
        Dim datBase As BaseLocation

        ' Working values accumulate, so they must be cleared before counting. They are cleared
        ' even when the overlay turns out to have no callouts.
        ZeroBaseWorkingValue()

        'make a list of the callouts
        sisLib.sisEmptyList(sis, "ItemList")
        sisLib.sisCreateListFromOverlay(sis, PointOverlayNo, "ItemList")
        lngListSize = sisLib.sisGetListSize(sis, "ItemList")
        If lngListSize <= 0 Then
            'there are no callouts
            Return 0
        End If

        'get the overlay schemaDef
        sisLib.sisGetOverlaySchema(sis, CShort(PointOverlayNo), "IAS_schema")
        sisLib.sisLoadSchema(sis, "IAS_schema")

        'define the attribute fields to return
        Dim ListFields As String = sisLib.sisGetStr(sis, 12, _containerSchemaColumn, "_formula$") & vbTab & "_ox#" & vbTab & "_oy#"
        sisLib.sisOpenListCursor(sis, "ListCursor", "ItemList", ListFields)
        For n As Integer = 0 To lngListSize - 1
            ' "NULL" is the text substituted for an empty field, which is why the next test
            ' compares against that literal.
            Dim errString As String = sisLib.sisGetCursorFieldValues(sis, "ListCursor", vbTab, "NULL")
            Dim recs() As String = errString.Split(CChar(vbTab))
            Dim BaseId As String = recs(0)
            If BaseId = "NULL" Then
                'The callout is not contained in any station ground
                'Find the closest station ground
                Dim X, Y As Double
                X = CDbl(recs(1))
                Y = CDbl(recs(2))
                If sisLib.sisSnap2D(sis, X, Y, 1000000, False, "L", "", "") = "" Then
                    GetClosest(SgOverlayNo, X, Y)
                End If
                ' The base id is read after the snap or GetClosest step, so it comes from the item
                ' that step selected.
                BaseId = sisLib.sisGetStr(sis, 0, 0, SgProperty)
            End If
            ' An id that matches no entry in Bases is ignored, so such callouts add nothing to the
            ' count. For example, callouts in A, A and B give iwv 2 for A and 1 for B, and the
            ' function returns 2.
            IncrementWorkingValue(BaseId)
            sisLib.sisMoveCursor(sis, "ListCursor", 1)
        Next
        sisLib.sisCloseCursor(sis, "ListCursor")
        sisLib.sisEmptyList(sis, "ItemList")

        'get the number of different bases
        Dim i As Integer = 0
        For Each datBase In Bases
            Dim x As Integer = datBase.iwv
            If x > 0 Then
                i += 1
            End If
        Next
        Return i
    End Function

    Private Function CollateCalloutsByBase(ByVal PointOverlayNo As Integer) As DataTable
        'returns a dataset comprising all the callouts with base ID inserted
        'at the moment we are only going to return base ID

        Dim dtCallouts As New DataTable("Callouts")
        Dim dcBase As New DataColumn("Base", GetType(System.String))
        dtCallouts.Columns.Add(dcBase)

        'make a list of the callouts
        sisLib.sisEmptyList(sis, "ItemList")
        sisLib.sisCreateListFromOverlay(sis, PointOverlayNo, "ItemList")
        Dim lngListSize As Integer = sisLib.sisGetListSize(sis, "ItemList")
        If lngListSize > 0 Then
            'get the overlay schemaDef
            sisLib.sisGetOverlaySchema(sis, CShort(PointOverlayNo), "IAS_schema")
            sisLib.sisLoadSchema(sis, "IAS_schema")
            'define the attribute fields to return
            Dim ListFields As String = sisLib.sisGetStr(sis, 12, _containerSchemaColumn, "_formula$") & vbTab & "_ox#" & vbTab & "_oy#"
            sisLib.sisOpenListCursor(sis, "ListCursor", "ItemList", ListFields)
            For n As Integer = 0 To lngListSize - 1
                Dim errString As String = sisLib.sisGetCursorFieldValues(sis, "ListCursor", vbTab, "NULL")
                Dim recs() As String = errString.Split(CChar(vbTab))
                Dim BaseId As String = recs(0)
                If BaseId = "NULL" Then
                    'The callout is not contained in any station ground
                    'Find the closest station ground
                    Dim X, Y As Double
                    X = CDbl(recs(1))
                    Y = CDbl(recs(2))
                    If sisLib.sisSnap2D(sis, X, Y, 1000000, False, "L", "", "") = "" Then
                        GetClosest(SgOverlayNo, X, Y)
                    End If
                    BaseId = sisLib.sisGetStr(sis, 0, 0, SgProperty)
                End If
                ' A callout that still has no base after the fallback gets no row, so the table
                ' can have fewer rows than the overlay has callouts.
                If BaseId <> "NULL" Then
                    Dim drNewRow As DataRow = dtCallouts.NewRow()
                    drNewRow("Base") = BaseId
                    dtCallouts.Rows.Add(drNewRow)
                Else
                    topMostMsgBox("NULL in CollateCalloutsByBase", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                End If
                sisLib.sisMoveCursor(sis, "ListCursor", 1)
            Next
            sisLib.sisCloseCursor(sis, "ListCursor")
        End If
        sisLib.sisEmptyList(sis, "ItemList")
        Return dtCallouts
    End Function

    Private Function CollateCalloutsByBase(ByVal dst As DataTable) As DataTable
        'returns a datatable comprising all the callouts with base ID inserted
        'at the moment we are only going to return base ID

        Dim dtCallouts As New DataTable("Callouts")
        Dim dcBase As New DataColumn("Base", GetType(System.String))
        dtCallouts.Columns.Add(dcBase)

        For n As Integer = 0 To dst.Rows.Count - 1
            Dim BaseId As String = CStr(dst.Rows(n).Item("OwningStation"))
            Dim drNewRow As DataRow = dtCallouts.NewRow()
            drNewRow("Base") = BaseId
            dtCallouts.Rows.Add(drNewRow)
        Next

        Return dtCallouts
    End Function

    Private Function GroupBases(ByVal dtBases As DataTable) As DataTable
        'counts the number of instances of each base in dtBases
        'NOTE: data must be sorted in order that bases appear together
        'returns a datatable with the base name in the first column and no.of times it appears in the second

        Dim dtGroupedCallouts As New DataTable("GroupedCallouts")
        Dim dcBase As New DataColumn("Base", GetType(System.String))
        dtGroupedCallouts.Columns.Add(dcBase)
        Dim dcCount As New DataColumn("Count", GetType(System.Int32))
        dtGroupedCallouts.Columns.Add(dcCount)

        'populate the arraylist
        Dim arBases As New ArrayList
        ' Each distinct base is counted over the whole table, so the counts are exact whether or
        ' not dtBases is sorted. Output rows follow the order in which bases first appear: A, B, A
        ' gives (A,2), (B,1).
        For Each drBases As DataRow In dtBases.Rows
            Dim str1 As String = CStr(drBases("Base"))
            If Not IsInArrayList(arBases, str1) Then
                arBases.Add(str1)
            End If
        Next

        For Each str1 As String In arBases
            Dim intCount As Integer = 0
            For Each drBases As DataRow In dtBases.Rows
                Dim str2 As String = CStr(drBases("Base"))
                If str2 = str1 Then
                    intCount += 1
                End If
            Next
            Dim drNewRow As DataRow = dtGroupedCallouts.NewRow()
            drNewRow("Base") = str1
            drNewRow("Count") = intCount
            dtGroupedCallouts.Rows.Add(drNewRow)
        Next

        Return dtGroupedCallouts
    End Function

    Private Sub RemoveBaseFromFilter(ByRef filter As String, ByVal base As String, ByVal propertyName As String)
        'replaces         OR propertyName="the base name"
        ' with empty string

        Dim stsearch As String = propertyName & "=" & Chr(34) & base & Chr(34)
        Dim stReplace As String = " OR "
        Dim stOld As String = filter
        ' A trailing or middle entry is removed together with its leading " OR ". For example,
        ' removing B from S="A" OR S="B" leaves S="A".
        filter = filter.Replace(stReplace & stsearch, "")
        If filter = stOld Then
            'try again to extract the leading entry
            filter = filter.Replace(stsearch & stReplace, "")
        End If
        If filter = stOld Then
            filter = filter.Replace(stsearch, "")
        End If
    End Sub

    Public Function BaseCanBeRemoved(ByVal BaseId As String, ByVal ivc As Integer) As Boolean
        'If any un-assigned appliances are present, we must not remove this base
        BaseCanBeRemoved = True
        For Each datApp As Appliance In Appliances
            ' The base must stay while any of its appliances of class ivc are not yet assigned in
            ' this run. With no such appliances, including an empty list, the result is True.
            If datApp.AppBase = BaseId And datApp.AppClass = ivc AndAlso Not datApp.AppAssignedToBaseInThisRun Then
                Return False
            End If
        Next datApp
    End Function

    Private Function FindNeighbours(ByVal overlayno As Integer, ByVal X As Double, ByVal Y As Double,
        ByVal ExcludeThisBase As String, ByVal iVehicleClass As Integer) As DataTable
        'create an IAS_Search_Locus
        'create a filter to exclude ExcludeThisBase
        'scan the Pts overlay for all Points within the locus
        'exclude the relevant Point
        'build a datatable with base_code and distance to the given point

        'create an empty dataset in which to return the results
        Dim dtNeighbours As DataTable = New DataTable("Neighbours")
        dtNeighbours.MinimumCapacity = 200
        Dim dcNeighbourBaseID As New DataColumn("Station", GetType(System.String))
        dtNeighbours.Columns.Add(dcNeighbourBaseID)
        Dim dcDistanceFromBaseId As New DataColumn("Distance", GetType(System.Double))
        dtNeighbours.Columns.Add(dcDistanceFromBaseId)

        ' This radius is kept when the time limit is off or the class has no positive target time.
        Dim SearchRadius As Double = 1000000

        If gvUseTimeLimitFactor Then
            'convert vehicle's target time into miles
            Dim dblMph As Double = GetVehicleClassMph(Appliances, Math.Abs(iVehicleClass))
            Dim dblTargetTime1 As Double = GetVehicleClassTarget1TimeFromPool(Appliances, Math.Abs(iVehicleClass))
            If dblTargetTime1 > 0 Then
                If dblTargetTime1 < 0 Then dblTargetTime1 = 1.0            'In case less than minimum target time
                ' Target time is in minutes, so /60 gives hours, times mph gives miles, times
                ' 1609.344 gives metres. For example, 8 minutes at 30 mph is 4 miles, a radius of
                ' 6437.376.
                SearchRadius = ((dblTargetTime1 / 60.0) * dblMph) * 1609.344    'convert miles/hour into search radius
            End If
        End If

        sisLib.sisCreateCircleLocus(sis, "IAS_Search_Locus", X, Y, SearchRadius)
        sisLib.sisChangeLocusTestMode(sis, "IAS_Search_Locus", 2, 1)

        'create a filter to exclude the base which will form the dataset's callout
        Dim sb As New StringBuilder
        sb.Append(SgProperty)
        sb.Append("<>")
        sb.Append(Chr(34))
        sb.Append(ExcludeThisBase)
        sb.Append(Chr(34))

        sisLib.sisCreatePropertyFilter(sis, "IAS_Exclude_Station", sb.ToString)
        ' The filter and the locus together limit the scan to other stations inside the search
        ' circle.
        Dim lngSize As Integer = sisLib.sisScanOverlay(sis, "ItemList", CShort(overlayno), "IAS_Exclude_Station", "IAS_Search_Locus")
        Dim CalloutX, CalloutY, vz As Double
        If lngSize > 0 Then
            For n As Integer = 0 To lngSize - 1
                sisLib.sisOpenList(sis, "ItemList", n)
                Dim BaseId As String = sisLib.sisGetStr(sis, 0, 0, SgProperty)
                ' Only items with a vertex within SearchRadius of X,Y get a row. There is one row
                ' per scanned item, so a station with several items can appear more than once.
                If Not BaseId = ExcludeThisBase Then
                    'get the closest vertex
                    Dim VertexPosId As String = sisLib.sisGetClosestVertex(sis, X, Y, SearchRadius)
                    If Not VertexPosId = "" Then
                        'get coords of vertex
                        sisLib.sisSplitPos(sis, CalloutX, CalloutY, vz, VertexPosId)
                        'calculate distance from vertex to entity @ X,Y
                        Dim calloutDistanceFromGivenCentre As Double = GetDistanceBetween2Points(X, Y, CalloutX, CalloutY)

                        'put the result into the dataset
                        Dim drNewRow As DataRow = dtNeighbours.NewRow()
                        drNewRow("Station") = BaseId
                        drNewRow("Distance") = calloutDistanceFromGivenCentre
                        dtNeighbours.Rows.Add(drNewRow)
                    End If
                End If
            Next
        End If
        sisLib.sisEmptyList(sis, "ItemList")
        Return dtNeighbours
    End Function

    Private Function FindContainer(ByVal X As Double, ByVal Y As Double, ByVal SgOverlayName As String, ByVal SgPropertyName As String) As String
        'get the StationGround that contains the call out
        Dim StationGroundId As String = ""
        Dim searchradius As Double = 1
        sisLib.sisCreateCircleLocus(sis, "IAS_Search_Locus", X, Y, searchradius)
        sisLib.sisChangeLocusTestMode(sis, "IAS_Search_Locus", 7, 2)
        ' The locus has a radius of 1, so only a polygon at the point itself is found. Otherwise
        ' the result is "".
        Dim PolyPos As String = sisLib.sisSnap2D(sis, X, Y, searchradius, False, "P", "", "IAS_Search_Locus")
        If Not PolyPos = "" Then
            'found the station ground
            Dim sb As New StringBuilder
            sb.Append("FindContainer(" & Chr(34))
            sb.Append(SgOverlayName)
            sb.Append(Chr(34) & ").")
            sb.Append(SgPropertyName)
            ' The expression takes the form FindContainer("overlay").property. For example,
            ' overlay Grounds and property Name give FindContainer("Grounds").Name.
            StationGroundId = sisLib.sisEvaluateStr(sis, 0, 0, sb.ToString)
        End If
        Return StationGroundId

    End Function

    Private Function FindNeighboursByDist(ByVal AllocationMethod As String, ByVal strVC As String, ByVal AverageMph As Double,
                ByVal dblAssigned As Double, ByVal X As Double, ByVal Y As Double, ByVal ExcludeThisBase As String) As DataTable
        'return the closest stations given a callout
        '1. create an empty datatable
        '2. add columns for BaseID and Distance to callout

        'RouteCost is in miles

        Dim intAppClass As Integer

        'create an empty dataset
        Dim dtNeighbours As DataTable = New DataTable("Neighbours")
        dtNeighbours.MinimumCapacity = 200
        Dim dcNeighbourBaseID As New DataColumn("Station", GetType(System.String))
        dtNeighbours.Columns.Add(dcNeighbourBaseID)
        Dim dcDistanceFromBaseId As New DataColumn("Distance", GetType(System.Double))
        dtNeighbours.Columns.Add(dcDistanceFromBaseId)
        ' strVC must be integer text; CInt throws otherwise.
        intAppClass = CInt(strVC)

        Dim Stations As New List(Of CandidateStation)
        ' Asks for NearestN + 1 stations so that, once ExcludeThisBase is dropped below, up to
        ' NearestN candidates can remain.
        GetGeographicallyNearestNStations(Bases, Appliances, X, Y, NearestN + 1, 0, 0, Stations)

        'convert rc in miles to rc in hours
        For n As Integer = 0 To Stations.Count - 1
            Dim stn As CandidateStation = Stations(n)
            If Not stn.BaseId = ExcludeThisBase Then
                ' The divisor is AverageMph over a fixed constant, so AverageMph must be non-zero.
                ' A zero speed gives an infinite cost, or NaN for a zero cost; NaN then fails the
                ' >= 0 test below and is dropped.
                stn.RouteCost = stn.RouteCost / (AverageMph / 0.0372833)
                Stations(n) = stn
            End If
        Next

        'transfer data to dt
        For Each stn As CandidateStation In Stations
            If Not stn.BaseId = ExcludeThisBase Then
                ' Stations with a negative route cost are left out of the result.
                If stn.RouteCost >= 0 Then
                    Dim drNewRow As DataRow = dtNeighbours.NewRow()
                    drNewRow("Station") = stn.BaseId
                    drNewRow("Distance") = stn.RouteCost
                    dtNeighbours.Rows.Add(drNewRow)
                End If
            End If
        Next

        Return dtNeighbours
    End Function

    Private Function VehicleClass(ByVal vcpk As String) As String
        Dim dblTargetTime1 As Double = 0
        Dim blnUseTargetTime As Boolean = False
        Dim strVehicleClass As String = ""
        GetVehicleClassDetails(vcpk, strVehicleClass, dblTargetTime1, dblTargetTime1, blnUseTargetTime, dblTargetTime1)
        Return strVehicleClass
    End Function

    Private Sub WriteStationAllocationTitlePage(ByVal ExWs As Excel.Worksheet, ByVal Title As String,
                                                ByVal ARTableName As String, ByVal RSTableName As String,
                                                ByVal StTableName As String)
        Dim fullRCdb As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", "")
        Dim recno As Integer = 1
        ExWs.Cells(recno, 1) = Title
        recno += 1
        ExWs.Cells(recno, 1) = "Date:"
        ExWs.Cells(recno, 2) = FormatDateTime(Now, DateFormat.LongDate)
        ExWs.Cells(recno, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        recno += 1
        ExWs.Cells(recno, 1) = "Time:"
        ExWs.Cells(recno, 2) = FormatDateTime(Now, DateFormat.LongTime)
        ExWs.Cells(recno, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        ' Advancing by two leaves a blank row between sections.
        recno += 2
        ExWs.Cells(recno, 1) = "Allocation method:"
        If fullRCdb = "PreCalc" Then
            ExWs.Cells(recno, 2) = "Route Cost database"
        Else
            ExWs.Cells(recno, 2) = fullRCdb
        End If
        Select Case fullRCdb
            Case "StationGround"
                recno += 1
                ExWs.Cells(recno, 2) = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundOverlay$", "")
                recno += 1
                ExWs.Cells(recno, 2) = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundProperty$", "")
            Case "PreCalc"
                recno += 1
                ExWs.Cells(recno, 2) = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", "")
            Case Else
        End Select
        recno += 2
        ExWs.Cells(recno, 1) = "Database"
        ExWs.Cells(recno, 2) = DatabaseName
        recno += 2
        ExWs.Cells(recno, 1) = "Callouts"
        ExWs.Cells(recno, 2) = ARTableName
        recno += 1
        ExWs.Cells(recno, 1) = "Appliances"
        ExWs.Cells(recno, 2) = RSTableName
        recno += 1
        ExWs.Cells(recno, 1) = "Stations"
        ExWs.Cells(recno, 2) = StTableName

        recno += 2
        ExWs.Cells(recno, 1) = "Limit Nearest N"
        If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseNearestN$", "No") = "Yes" Then
            ExWs.Cells(recno, 2) = "On"
            ' This row shows the stored profile setting and its default, not the NearestN value
            ' the run holds. The time factor and incident limits below come from the run's own
            ' flags.
            ExWs.Cells(recno, 3) = "NearestN = " & sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::Nearest$", "3")
        Else
            ExWs.Cells(recno, 2) = "OFF"
        End If
        recno += 1
        ExWs.Cells(recno, 1) = "Limit Time Factor"
        If gvUseTimeLimitFactor Then
            ExWs.Cells(recno, 2) = "On"
            ExWs.Cells(recno, 3) = "TargetTimeFactor = " & sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", "2")
        Else
            ExWs.Cells(recno, 2) = "OFF"
        End If
        recno += 1
        ExWs.Cells(recno, 1) = "Limit by Incident Class"
        If gvLimitByIncidentClassResponse Then
            ExWs.Cells(recno, 2) = "On"
        Else
            ExWs.Cells(recno, 2) = "OFF"
        End If
        recno += 1
        ExWs.Cells(recno, 1) = "Limit by Life Risk"
        If gvLimitByIncidentLifeRisk Then
            ExWs.Cells(recno, 2) = "On"
        Else
            ExWs.Cells(recno, 2) = "OFF"
        End If
        recno += 1
        ExWs.Cells(recno, 1) = "Seed Stations"
        If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseSeeding$", "No") = "Yes" Then
            ExWs.Cells(recno, 2) = "On"
            ExWs.Cells(recno, 3) = "PercentThreshold = " & sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::SeedingPercentThreshold$", "5")
        Else
            ExWs.Cells(recno, 2) = "OFF"
        End If
        ' Starting at A2 leaves the title in row 1 out of the width calculation.
        ExWs.Range("A2", "A" & recno).EntireColumn.AutoFit()    ' Excel cannot autofit the entire worksheet successfully.

    End Sub

    Private Function SpreadSheetIndex(ByVal VcClasses As ArrayList, ByVal strVc As String) As Integer
        Dim i As Integer = 0
        For Each itm As String In VcClasses
            If itm = strVc Then
                Exit For
            Else
                i += 1
            End If
        Next
        ' Returns the position of the first match, or VcClasses.Count when strVc is absent. For
        ' example, {"1","3"} gives 1 for "3" and 2 for "7".
        Return i
    End Function

    Private Sub SeedAppliances(ByVal overlayno As Integer, ByVal strVc As String,
                               ByVal TimeNeeded As Double, ByVal Threshold As Integer)
        'seeds all vehicles having a given capacity to a given number of stations
        'Threshold = Number of vehicles needed at a station to find the number of incidents the vehicle covers
        'then get a list of suitable vehicles for those incidents

        'get the filter for this overlay group
        Dim vcpk As Integer = CInt(strVc)
        sisLib.sisGetOverlaySchema(sis, CShort(overlayno), "IAS_schema")
        sisLib.sisLoadSchema(sis, "IAS_schema")
        Dim ContainerFilter As String = sisLib.sisGetStr(sis, 12, _containerSchemaColumn, "_formula$")

        For Each datBase As BaseLocation In Bases
            Dim BaseId As String = datBase.BaseId
            Dim stFilter As String = ContainerFilter & "=" & Chr(34) & BaseId & Chr(34)
            sisLib.sisCreatePropertyFilter(sis, "IAS_Station_Filter", stFilter)
            ' Only the count is kept; the list is emptied straight after.
            Dim calloutsInStation As Integer = sisLib.sisScanOverlay(sis, "MyList", CShort(overlayno), "IAS_Station_Filter", "")
            sisLib.sisEmptyList(sis, "MyList")
            ' A base qualifies only with strictly more callouts than Threshold. Each qualifying
            ' base gets at most one vehicle per call.
            If calloutsInStation > Threshold Then
                If BaseHasCapacityForVC(datBase, vcpk) Then
                    Dim BestTime As Double = 0
                    Dim indexBestApp As Long = CheckVehiclePoolForTypeUnallocated(Appliances, vcpk, TimeNeeded, BestTime)
                    ' -1 means no unallocated vehicle of this class fits. Bases are visited in
                    ' list order, so once the pool runs out, later bases get nothing.
                    If indexBestApp <> -1 Then
                        AssignVehicleInPoolToBase(Appliances, indexBestApp, BaseId, False)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub SeedAppliances(ByVal dvg As DataView, ByVal strVc As String,
                               ByVal TimeNeeded As Double, ByVal Threshold As Integer)
        'seeds all vehicles having a given capacity to a given number of stations
        'Threshold = Number of vehicles needed at a station to find the number of incidents the vehicle covers
        'then get a list of suitable vehicles for those incidents

        Dim vcpk As Integer = CInt(strVc)

        For n As Integer = 0 To dvg.Count - 1
            ' Column 0 holds the base id and column 1 its callout count, the layout GroupBases
            ' produces. Rows are served in view order, so sorting the view by count, highest
            ' first, serves the busiest stations first.
            Dim BaseId As String = CStr(dvg(n).Row.Item(0))
            Dim stnSize As Integer = CInt(dvg(n).Row.Item(1))
            If stnSize > Threshold Then
                If BaseHasCapacityForVC(GetBaseFromPool(BaseId), vcpk) Then
                    Dim BestTime As Double = 0
                    Dim indexBestApp As Long = CheckVehiclePoolForTypeUnallocated(Appliances, vcpk, TimeNeeded, BestTime)
                    If indexBestApp <> -1 Then
                        AssignVehicleInPoolToBase(Appliances, indexBestApp, BaseId, False)
                    End If
                End If
            End If
        Next
    End Sub

    Public Function GetActualTableName(ByVal cbentry As String, ByVal ResourceType As String) As String
        'cbentry can have an appended integer in parentheses which must be stripped
        'works for both vb and vb.net

        Dim pfx As String = ""
        Dim actualtabletouse As String = ""

        ' The resource type is matched case-insensitively. An unknown type shows a message and
        ' returns "".
        Select Case UCase(ResourceType)
            Case "CALLOUTS"
                pfx = "tblART_"
            Case "STATIONS"
                pfx = "tblSST_"
            Case "APPLIANCES"
                pfx = "tblRST_"
            Case Else
                topMostMsgBox("Resource type not recognised in PopulateCnWithResouceTables: " & ResourceType, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End Select
        If pfx = "" Then
            Return ""
        End If

        'get the start position of the open parens in table name
        Dim openParensPos As Integer = InStr(cbentry, " (")
        'get the actual table name (cb entry less appended parens if any)
        Dim tnametouse As String = ""
        If openParensPos = 0 Then
            tnametouse = pfx & cbentry
        Else
            ' Everything from the first " (" onward is dropped. For example, "Incidents (1234)"
            ' with Callouts gives tblART_Incidents, and an entry without " (" just gets the
            ' prefix.
            tnametouse = pfx & Left(cbentry, openParensPos - 1)
        End If
        'rebuild the whole table name less the integer
        actualtabletouse = tnametouse
        Return actualtabletouse
    End Function

End Module
