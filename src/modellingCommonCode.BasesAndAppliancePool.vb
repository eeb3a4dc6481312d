Option Explicit On

Imports System.Text
Imports System.IO
Imports Talbenor.SIS.GisLink.Library
Imports System.Windows.Forms

Partial Module modellingCommonCode

    ''' <summary>
    ''' Compares the special-request classes requested in ARTableName with the classes present
    ''' in RSTableName. It reports each requested special-request class that is absent, and a
    ''' query error also returns False.
    ''' </summary>
    Private Function CheckResourceSetForSpecialRequestVehicles(ARTableName As String, RSTableName As String) As Boolean

        'returns true if ok
        'returns false if there is a problem

        'note the Vehicle Request table (ARTableName) contains Special Request vehicles which are not Special Request
        CheckResourceSetForSpecialRequestVehicles = True

        Dim str As New StringBuilder
        Dim tStr As New StringBuilder
        Dim RsVcCmd As OleDb.OleDbCommand
        Dim RsVcReader As OleDb.OleDbDataReader

        'because these vehicles are Special Request, in the Resource Set they will be recorded as: VehicleClass = 0
        str.Append("SELECT tblVehicleClasses.VehicleClass FROM ")
        str.Append(ARTableName)
        str.Append(" INNER JOIN tblVehicleClasses ON ")
        str.Append(ARTableName)
        ' Grouping returns each missing class once, so the message has no repeats.
        str.Append(".VehicleClassPk = tblVehicleClasses.VehicleClassPk GROUP BY tblVehicleClasses.VehicleClass, tblVehicleClasses.SpecialRequest, ")
        str.Append(ARTableName)
        ' -1 is the value Access stores for True.
        str.Append(".VehicleClassPk HAVING (tblVehicleClasses.SpecialRequest=-1) AND (")
        str.Append(ARTableName)
        ' The Resource Set stores the class key in its VehicleClass column, which is why it is
        ' compared with VehicleClassPk.
        str.Append(".VehicleClassPk Not In (SELECT VehicleClass FROM ")
        str.Append(RSTableName)
        str.Append(" GROUP BY VehicleClass))")

        ' The shared connection is created on first use and opened only when Closed. It is
        ' left open for later calls.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            RsVcCmd = New OleDb.OleDbCommand(str.ToString, gvAccessCn)
            RsVcReader = RsVcCmd.ExecuteReader
        Catch ex As Exception
            Call writeExclamation("Error checking 'special request' vehicles" & vbNewLine & ex.Message, MessageBoxIcon.Error)
            CheckResourceSetForSpecialRequestVehicles = False
            Exit Function
        End Try

        ' With no rows the result stays True.
        While RsVcReader.Read
            'additional Special Request vehicle found in Resource Set
            CheckResourceSetForSpecialRequestVehicles = False
            If tStr.ToString <> "" Then tStr.Append(", ")
            tStr.Append(RsVcReader(0))
        End While

        RsVcReader.Close()
        RsVcCmd.Dispose()

        'show any errors
        If CheckResourceSetForSpecialRequestVehicles = False Then
            Call writeExclamation("Resource Set does not contain any vehicles of type: " & tStr.ToString, MessageBoxIcon.Exclamation)
        End If

    End Function

    ''' <summary>
    ''' Fills al with non-overborder bases, optionally limited to a spatial selection table.
    ''' Each base also gets its per-class capacities from tblBaseVehicleCapacity.
    ''' </summary>
    Public Sub LoadBases(ByVal al As List(Of BaseLocation), SstTable As String)

        ' The class count sets the upper bound of each base's capacity arrays and of the loop
        ' in SetBaseCapacity.
        BaseCapacityClasses = CountRecords("tblVehicleClasses")

        Dim str As New StringBuilder
        Dim rs As OleDb.OleDbDataReader
        Dim BaseRow As BaseLocation

        'The SQLite table tblBases only holds bases which do not oversail borders
        'this routine can be called by both the native GIS and the VSA GIS

        If gvCompatHasMaxAppliances Then
            str.Append("SELECT tblBases.BaseId, tblBases.BaseName, tblBases.Easting, tblBases.Northing, tblBases.StaffSystem, tblBases.MaxAppliances, tblStaffingSystems.StaffingReactionTime, tblBases.CoverSuppliedAfterMins FROM (tblBases LEFT JOIN tblStaffingSystems ON tblBases.StaffSystem = tblStaffingSystems.StaffingId)")
        Else
            str.Append("SELECT tblBases.BaseId, tblBases.BaseName, tblBases.Easting, tblBases.Northing, tblBases.StaffSystem, tblStaffingSystems.StaffingReactionTime, tblBases.CoverSuppliedAfterMins FROM (tblBases LEFT JOIN tblStaffingSystems ON tblBases.StaffSystem = tblStaffingSystems.StaffingId)")
        End If

        ' An empty name or tblBases itself means no spatial selection, so all bases with
        ' OverBorder=0 are loaded.
        If SstTable <> "tblBases" And SstTable <> "" Then
            'tblBases is the default Base Spatial Selection Set table name
            str.Append(" INNER JOIN ")
            str.Append(SstTable)
            str.Append(" ON tblBases.BaseId = ")
            str.Append(SstTable)
            str.Append(".BaseId")
        End If

        'only want bases which do not overborder
        str.Append(" WHERE tblBases.OverBorder=0")

        ' Without SelectionOrder, bases come in whatever order the database returns.
        If gvCompatHasBasesSelOrder Then
            str.Append(" ORDER BY tblBases.SelectionOrder")
        End If

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim myCommand As OleDb.OleDbCommand
        Try
            myCommand = New OleDb.OleDbCommand(str.ToString, gvAccessCn)
            rs = myCommand.ExecuteReader
        Catch ex As Exception
            Call writeExclamation("Error getting list of bases from " & vbNewLine & ex.Message, MessageBoxIcon.Error)
            Return
        End Try

        ' The list is cleared only after the query has succeeded, so on a query error the
        ' caller's list is left as it was.
        al.Clear()
        Do While rs.Read
            BaseRow = Nothing
            With BaseRow
                .BaseId = rs("BaseId")
                If Not IsDBNull(rs("BaseName")) Then .BaseName = rs("BaseName") Else .BaseName = ""
                If IsDBNull(rs("Easting")) Then .BaseX = 0 Else .BaseX = rs("Easting")
                If IsDBNull(rs("Northing")) Then .BaseY = 0 Else .BaseY = rs("Northing")
                If IsDBNull(rs("StaffSystem")) Then .BaseStaff = 0 Else .BaseStaff = rs("StaffSystem")
                If IsDBNull(rs("StaffingReactionTime")) Then .BaseReactionTime = 0 Else .BaseReactionTime = rs("StaffingReactionTime")
                If gvCompatHasMaxAppliances Then
                    ' -1 marks no MaxAppliances value, either because it is null or because
                    ' the column is not present.
                    If IsDBNull(rs("MaxAppliances")) Then .BaseMaxAppliances = -1 Else .BaseMaxAppliances = rs("MaxAppliances")
                Else
                    .BaseMaxAppliances = -1
                End If
                ' -1 marks a null CoverSuppliedAfterMins.
                If IsDBNull(rs("CoverSuppliedAfterMins")) Then .supplyCoverAfter = -1 Else .supplyCoverAfter = rs("CoverSuppliedAfterMins")
                ' New Integer(n) gives n + 1 slots (0 to n), so with 5 rows in
                ' tblVehicleClasses each array has 6 entries. Slots not filled below keep
                ' class 0 and capacity 0.
                .BaseCapacityClass = New Integer(BaseCapacityClasses) {}
                .BaseCapacity = New Integer(BaseCapacityClasses) {}
                For i As Integer = 0 To BaseCapacityClasses
                    .BaseCapacity(i) = 0
                Next
                Dim SelectCmd1 As String
                Dim RbvcCmd As OleDb.OleDbCommand
                Dim RbvcReader As OleDb.OleDbDataReader
                Dim j As Integer
                SelectCmd1 = "SELECT BaseId, VehicleClassPk, BaseVcCapacity FROM tblBaseVehicleCapacity WHERE BaseId = ?"
                RbvcCmd = New OleDb.OleDbCommand(SelectCmd1, gvAccessCn)
                ' OleDb binds ? parameters by position, not by name, so the name given here
                ' does not affect matching.
                RbvcCmd.Parameters.AddWithValue("@BaseId", rs("BaseId"))
                RbvcReader = RbvcCmd.ExecuteReader
                j = 0
                While RbvcReader.Read
                    ' A null capacity row is skipped without using a slot. Filled entries are
                    ' packed from index 0, and j ends at the number of classes that have a
                    ' capacity.
                    If Not IsDBNull(RbvcReader("BaseVcCapacity")) Then
                        .BaseCapacityClass(j) = RbvcReader("VehicleClassPk")
                        .BaseCapacity(j) = RbvcReader("BaseVcCapacity")
                        j = j + 1
                    End If
                End While
                RbvcReader.Close()
                RbvcCmd.Dispose()

                Call al.Add(BaseRow)
            End With
        Loop
        rs.Close()
        myCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Reads every vehicle in the Resource Set into al and fills in base, shift, class and
    ''' staffing details. It then applies the dual-staffing checks. It returns False on a query
    ''' error, on an unresourced dual-staffing shift, or when the run is cancelled.
    ''' </summary>
    Private Function LoadAppliances(RsTableName As String, al As List(Of Appliance), ByRef checkDualResAvailable As LoadApplianceDualStaffingOptions, ByRef keepOrRemoveDualStaffing As LoadApplianceDualStaffingOptions) As Boolean

        'the Appliances list may be recalled performing another model run so don't assume can add/amend/delete an Appliance in the list as this would invalidate the 2nd and subsequent runs

        Dim str As New StringBuilder
        Dim myCommand As OleDb.OleDbCommand
        Dim rs As OleDb.OleDbDataReader

        'Note: VehicleClassCollection holds the info re Dual Staffing
        'Appliances holds details of appliances in the Appliance Request Set

        'has this Resource Set been created using current mnemonic/name/short code attributes in tblVehicleClasses?
        'this only checks that the VehicleClass names exactly match those in tblVehicleClasses and DOES NOT check the vehicle classes are mapped onto the dual stations analyst wants in THIS model run
        'the latter is checked in the main code path
        Dim vbr As New listOfVehicleClasses
        Dim dualStaffNo As Integer = dualStaffedShiftNo()
        Dim dualStaffedPresent As Boolean = False
        Dim dualStaffVehicleNotInSet As Boolean = False
        Dim baseFlag As Boolean
        Dim ApplianceVEHICLEList As List(Of Integer) = getListGeneralPurposeVc(Nothing)

        ' A SelectionOrder column marks a generic appliance set and fixes the read order.
        ' Without it, rows come in database order.
        Dim _genericApplianceSet As Boolean = AccessColumnExists(RsTableName, "SelectionOrder")
        Dim HasPrioritisation As Boolean = AccessColumnExists(RsTableName, "Prioritisation")

        str.Append("SELECT ")
        str.Append(RsTableName)
        str.Append(".VehicleId, ")
        str.Append(RsTableName)
        str.Append(".VehicleClass, ")
        str.Append(RsTableName)
        str.Append(".ShiftSystem, ")
        str.Append(RsTableName)
        str.Append(".StaffSystem, ")
        str.Append(RsTableName)
        str.Append(".BaseId, tblStaffingSystems.StaffingReactionTime")
        If _genericApplianceSet Then
            str.Append(", ")
            str.Append(RsTableName)
            str.Append(".SelectionOrder")
        End If
        If HasPrioritisation Then
            str.AppendFormat(", {0}.Prioritisation", RsTableName)
        End If
        str.Append(" FROM ")
        str.Append(RsTableName)
        str.Append(" LEFT JOIN tblStaffingSystems ON ")
        str.Append(RsTableName)
        str.Append(".StaffSystem = tblStaffingSystems.StaffingId")
        If _genericApplianceSet Then
            str.Append(" ORDER BY ")
            str.Append(RsTableName)
            str.Append(".SelectionOrder")
        End If

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            myCommand = New OleDb.OleDbCommand(str.ToString, gvAccessCn)
            rs = myCommand.ExecuteReader
        Catch ex As Exception
            Call writeExclamation("Error getting list of appliances from " & RsTableName & vbNewLine & ex.Message, MessageBoxIcon.Error)
            Return False
        End Try

        ' The list is cleared only after the query has succeeded, so on a query error the
        ' caller's list is left as it was.
        al.Clear()
        Dim id As Integer = 0
        Do While rs.Read

            Dim gvBase As String = ""
            Dim thisApp As Appliance = Nothing
            id = id + 1

            'will treat all vehicles in RS in exactly the same wayl Non-SR vehicles have run times added in call to https Routing
            thisApp.AppId = rs("VehicleId")
            thisApp.AppClass = rs("VehicleClass")
            thisApp.AppGeneralPurpose = ApplianceVEHICLEList.Contains(thisApp.AppClass)
            ' A null BaseId marks a pooled vehicle. CheckVehiclePoolForTypeUnallocated looks
            ' for AppBase = "", and AssignVehicleInPoolToBase fills the base in later.
            If IsDBNull(rs("BaseId")) Then
                thisApp.AppBase = ""
                thisApp.AppBaseX = 0
                thisApp.AppBaseY = 0
                thisApp.AppReactionTime = -1
            Else
                thisApp.AppBase = rs("BaseId")
                ' gvBase filled here is passed to GetShiftDetails below, so this call must
                ' come first. Pooled vehicles pass an empty gvBase.
                Call GetBaseDetails(thisApp.AppBase, gvBase, baseFlag, thisApp.AppBaseX, thisApp.AppBaseY, thisApp.AppReactionTime)
            End If
            ' Every vehicle loaded here gets the same fixed, wide service window.
            thisApp.AppEnterService = DateSerial(1900, 1, 1)
            thisApp.AppEndService = DateSerial(9999, 12, 31)
            Dim sst As Date
            Dim sed As Date
            Call GetShiftDetails(rs("ShiftSystem"), gvBase, sst, sed)
            thisApp.AppShiftStart = sst.ToOADate
            thisApp.AppShiftEnd = sed.ToOADate
            Dim gvRespond As Double
            Call GetVehicleClassDetails(rs("VehicleClass"), thisApp.AppClassName, thisApp.AppAttendanceTarget, gvRespond, thisApp.AppSpecialRequest, thisApp.AppAverageMPH)
            ' ToOADate of DateSerial(1900, 1, 1) is 2.0, since OA dates count whole days from
            ' day 0.
            thisApp.AppReleased = DateSerial(1900, 1, 1).ToOADate
            thisApp.AppAssignedToBaseInThisRun = False
            thisApp.AppShiftId = rs("ShiftSystem")
            thisApp.AppHasBeenCalledOut = False
            If IsDBNull(rs("StaffingReactionTime")) Then
                thisApp.AppStaffingSystemReactionTime = -1
            Else
                thisApp.AppStaffingSystemReactionTime = rs("StaffingReactionTime")
            End If

            thisApp.AppRouteCostDbFormulaId = 0
            ' The formula id is looked up only for PreCalc allocation, otherwise it stays 0.
            If gvIncidentAllocationMethod = "PreCalc" Then
                thisApp.AppRouteCostDbFormulaId = GetFormulaId(gvSqliteCommand, thisApp.AppClass)
            End If

            'is the vehicle dual staffed?
            thisApp.AppDualStaffed = vbr.isDualStaffed(thisApp.AppClassName)
            thisApp.AppResourcedBy = vbr.resourceList(thisApp.AppClassName)

            If thisApp.AppDualStaffed And thisApp.AppShiftId <> dualStaffNo Then
                'the Resource Set vehicle is dual staffed but the shift assigned for the RS in this scenario is NOT the dual-staffed shift
                'option of whether to allow this or not must presented to the Analyst
                dualStaffedPresent = True
            End If

            If Not thisApp.AppDualStaffed And thisApp.AppShiftId = dualStaffNo Then
                'the Resource Set vehicle is NOT dual staffed but the shift assigned for the RS in this scenario IS the dual-staffed shift
                'only option is for this to be treated as disallowed
                dualStaffVehicleNotInSet = True
            End If

            thisApp.AppMobilisedToIncidentNo = 0
            thisApp.HomeBase = ""
            thisApp.HomeBaseX = 0
            thisApp.HomeBaseY = 0
            thisApp.HomeBaseTimeToGoHome = -1
            thisApp.AppHasProvidedCover = False
            thisApp.AppAvailabilityWatermark = 0
            Dim prioritisation As Long = 0
            ' A null or absent Prioritisation gives 0. Any non-null value sets the module
            ' flag, and this routine never clears it.
            If HasPrioritisation AndAlso Not IsDBNull(rs("Prioritisation")) Then
                prioritisation = rs("Prioritisation")
                _havePrioritisedAppliances = True
            End If
            thisApp.AppPrioritisationPk = prioritisation

            Call al.Add(thisApp)

        Loop
        rs.Close()
        myCommand.Dispose()

        ' Setting the ByRef option to AskedOnce makes later calls with the same option holder
        ' skip this check.
        If checkDualResAvailable <> LoadApplianceDualStaffingOptions.AskedOnce Then
            'this may get called twice, only need to do this check once, making sure the appliance release will definitely work
            'Arrange_Appliance_Release() will use actual Dual Staffing in force at the start of the model run and IF that vehicle class IS part of the set own shift
            checkDualResAvailable = LoadApplianceDualStaffingOptions.AskedOnce

            Dim resClasses As New List(Of String)
            For Each threa In al
                If threa.AppDualStaffed Then
                    'if this vehicle class is part of the Set get list of the candidate Dual Staffing options and check at least 1 of them is present in the Set
                    Dim ok As Boolean = True
                    ' ok stays True only if none of the classes that can resource this one
                    ' appear anywhere in the set. Exit For leaves only the inner loop, but
                    ' once ok is False it never returns to True.
                    For Each dual In threa.AppResourcedBy
                        For Each tdual In al
                            If tdual.AppClass = dual Then
                                ok = False
                                Exit For
                            End If
                        Next
                    Next
                    If ok AndAlso Not resClasses.Contains(threa.AppClassName) Then resClasses.Add(threa.AppClassName)
                End If
            Next
            If resClasses.Count > 0 Then
                str.Clear()
                str.Append("This Appliance Request Set contains appliances which are Dual Staffed but does not contain any appliances able to perform the Dual Staffing.")
                str.Append(ControlChars.CrLf)
                str.Append("The affected Appliance Classes are:")
                For Each susp In resClasses
                    str.Append(ControlChars.CrLf)
                    str.Append(susp)
                Next
                str.Append(ControlChars.CrLf)
                str.Append(ControlChars.CrLf)
                str.Append("Do you want to continue?")
                ' Unattended runs log the warning and carry on. Only an interactive No stops
                ' the load.
                If gvRunMode = RunMode.User Then
                    If topMostMsgBox(str.ToString, MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then
                        Return False
                    End If
                Else
                    Call AuditFileWriteNoTab(str.ToString)
                    Call AuditFileWriteNoTab("Model is continuing...")
                End If
            End If
        End If

        ' This is checked before the dual-staffing prompt. This case always ends the load
        ' after the message, in both run modes.
        If dualStaffVehicleNotInSet Then
            'there are appliances set for dual staffing in the set but the subject vehc class is not dual staffed
            'this is an OK situation but the Analyst must be made aware that these appliances with dual staffed allocated shift will NOT be avalable for the subject incident type
            str.Clear()
            str.Append("The Vehicle-Shift mappings in this Appliance Request Set do not match the current Dual Staffing rules.")
            str.Append(ControlChars.CrLf)
            str.Append(ControlChars.CrLf)
            str.Append("This set contains appliances set for Dual Staffing but there are no vehicle classes defined to fulfil the Dual Staffing role.")
            str.Append(ControlChars.CrLf)
            str.Append("You will need to do either/both of:")
            str.Append(ControlChars.CrLf)
            str.Append(" - define which vehicle classes can perform the Dual Staffing")
            str.Append(ControlChars.CrLf)
            str.Append(" - define a different shift for the relevant appliances.")
            Call writeExclamation(str.ToString, MessageBoxIcon.Exclamation)
            Return False
        End If

        If dualStaffedPresent Then
            'there ARE vehicles in the set whose vehicle class IS now dual staffed but which are NOT on the dual-staffed shift
            'this is a case where the Analyst HAS to have 2 hoops to jump through
            'there is already detailed info in the Appliance set possibly but nothing in the database
            'this is to handle what should be a VERY rare event
            If keepOrRemoveDualStaffing = LoadApplianceDualStaffingOptions.NotSet Then
                str.Clear()
                str.Append("The Vehicle-Shift mappings in this Appliance Request Set do not match the current Dual Staffing rules.")
                str.Append(ControlChars.CrLf)
                str.Append(ControlChars.CrLf)
                str.Append("This set contains appliances with allocated shifts but their vehicle class is now set to be Dual Staffed.")
                str.Append(ControlChars.CrLf)
                str.Append("Do you want to run this model with current Dual Staffing?")
                str.Append(ControlChars.CrLf)
                str.Append(" - Yes to use current Dual Staffing and ignore allocated shifts")
                str.Append(ControlChars.CrLf)
                str.Append(" - No to ignore Dual Staffing and use the allocated shifts")
                str.Append(ControlChars.CrLf)
                str.Append(" - Cancel to cancel this model")
                str.Append(ControlChars.CrLf)
                If gvRunMode = RunMode.User Then
                    Dim dr As MsgBoxResult = topMostMsgBox(str.ToString, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, gvMsgBoxTitle)
                    If dr = MsgBoxResult.Cancel Then
                        Return False
                    ElseIf dr = MsgBoxResult.No Then
                        keepOrRemoveDualStaffing = LoadApplianceDualStaffingOptions.RemoveDualStaffing
                    Else
                        keepOrRemoveDualStaffing = LoadApplianceDualStaffingOptions.KeepDualStaffing
                    End If
                Else
                    Call AuditFileWriteNoTab(str.ToString)
                    Call AuditFileWriteNoTab("Model cancelled")
                    Return False
                End If
            End If
            ' Set either by the No answer above or by the caller from an earlier call.
            ' KeepDualStaffing leaves every appliance as loaded.
            If keepOrRemoveDualStaffing = LoadApplianceDualStaffingOptions.RemoveDualStaffing Then
                'remove dual staffing from the 1st appliance only even if there may be multiple mappings with same shift but in different bases
                For i As Integer = 0 To (al.Count - 1)
                    Dim thisApp As Appliance = al(i)
                    If thisApp.AppDualStaffed Then
                        thisApp.AppDualStaffed = False
                        al(i) = thisApp
                        Exit For
                    End If
                Next
            End If
        End If

        LoadAppliances = True

    End Function

    ''' <summary>
    ''' Builds the ordered, duplicate-free list of vehicle classes in the Resource Set that suit
    ''' the incident type. Type-specific matches come first, then plain wildcard matches.
    ''' </summary>
    Private Sub GetListOfSuitableVehicleTypes(IncidentType As String, RSTableName As String, VehicleClasses As List(Of Integer))

        VehicleClasses.Clear()

        Dim IcmStr As New StringBuilder
        Dim ReSqlstr As New StringBuilder

        'get the list of suitable vehicle classes for the subject incident type which also exist in the Resource Set table
        'the order they are read will determine the order of preference
        '(no tblIncidentType table to link with as the incident types have been read-in/defined using a GazeteerGroup dbase or added directly to tblVehicleIncidentAssociation - but we only want an incident type - not a 500m radius)

        'this select statement looks for incident type in tblVehicleIncidentAssociation which contain allocation at a vehc class level
        'does NOT want incident which have an allocation at junior member level
        IcmStr.Append("SELECT tblVehicleIncidentAssociation.VehicleClassPk FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk WHERE (OriginalIncidentType=?")
        IcmStr.Append(" OR ( OriginalIncidentType='*' AND (  (NamedPeriod IS NOT NULL)  OR (MustAccompany IS NOT NULL AND Qualifier IS NOT NULL AND Para1 IS NOT NULL )  )  )  ) AND  tblVehicleIncidentAssociation.VehicleClassPk IN (SELECT VehicleClass FROM ")
        IcmStr.Append(RSTableName)
        IcmStr.Append(" GROUP BY VehicleClass)")
        IcmStr.Append(" ORDER BY tblVehicleClasses.SelectionOrder")

        ReSqlstr.Append("SELECT tblVehicleIncidentAssociation.VehicleClassPk FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk WHERE (OriginalIncidentType='")
        ReSqlstr.Append("*")
        ReSqlstr.Append("' AND MustAccompany IS NULL AND Qualifier IS NULL AND Para1 IS NULL AND NamedPeriod IS NULL) AND  tblVehicleIncidentAssociation.VehicleClassPk IN (SELECT VehicleClass FROM ")
        ReSqlstr.Append(RSTableName)
        ReSqlstr.Append(" GROUP BY VehicleClass) ORDER BY tblVehicleClasses.SelectionOrder")

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try

            Dim RbvcCmd As OleDb.OleDbCommand
            Dim RbvcReader As OleDb.OleDbDataReader

            ' With a "*" incident type the first query is skipped, so wildcard rows carrying a
            ' NamedPeriod or a MustAccompany rule are not included.
            If IncidentType <> "*" Then
                RbvcCmd = New OleDb.OleDbCommand(IcmStr.ToString, gvAccessCn)
                RbvcCmd.Parameters.AddWithValue("@IncidentType", IncidentType)
                RbvcReader = RbvcCmd.ExecuteReader
                While RbvcReader.Read
                    If Not VehicleClasses.Contains(CInt(RbvcReader(0))) Then VehicleClasses.Add(CInt(RbvcReader(0)))
                End While
                RbvcReader.Close()
                RbvcCmd.Dispose()
            End If

            ' Wildcard classes are appended after the type-specific ones, and Contains skips
            ' repeats so a class keeps its earlier rank. For example, [4, 2] from the first
            ' query and [2, 7] from this one give [4, 2, 7].
            RbvcCmd = New OleDb.OleDbCommand(ReSqlstr.ToString, gvAccessCn)
            RbvcReader = RbvcCmd.ExecuteReader
            While RbvcReader.Read
                If Not VehicleClasses.Contains(CInt(RbvcReader(0))) Then VehicleClasses.Add(CInt(RbvcReader(0)))
            End While
            RbvcReader.Close()
            RbvcCmd.Dispose()

        Catch ex As Exception
            ' On error the message is shown and the list keeps whatever was added before the
            ' failure.
            Call writeExclamation("Error finding vehicle class / incident type match" & vbNewLine & ex.Message, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Function CheckVehiclePoolForType(Appliances As List(Of Appliance), VehicleClass As Integer) As Integer

        '1= special request
        '0= non special request
        '2= vehicle class not present in Appliance Request Set

        CheckVehiclePoolForType = 2

        For Each thisapp In Appliances
            ' The first appliance of the class decides the result. An empty list or an absent
            ' class returns 2.
            If thisapp.AppClass = VehicleClass Then
                If thisapp.AppSpecialRequest Then
                    CheckVehiclePoolForType = 1
                Else
                    CheckVehiclePoolForType = 0
                End If
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Finds a pooled vehicle (AppBase "") of the class that is on shift at TimeRequired. It
    ''' returns its VehicleId, or -1 when none qualifies.
    ''' </summary>
    Private Function CheckVehiclePoolForTypeUnallocated(Appliances As List(Of Appliance), VehicleClass As Integer, TimeRequired As Double, ByRef shiftReaction As Double) As Long

        'check whether there are any appliances of the correct class in base = ""
        '~~~should not need to calc the time it will take for appliance to get there - that's an operations thing~~~
        'returned value = -1 if no appliance of this class available for assignment to bases based on time available
        'returned value > 0 is the vehicleId of this appliance which can be available for assignment of class to base

        CheckVehiclePoolForTypeUnallocated = -1
        shiftReaction = 0

        Dim gvEarliestHandover As Double = 999999999999
        Dim gvAppliance As Integer = -1

        For Each thisApp In Appliances
            If thisApp.AppClass = VehicleClass And thisApp.AppBase = "" Then
                'correct class of vehicle...
                If gvCompatOldShiftSystems Then
                    'new shift calcs are the only way for solution to be sensible
                    If CheckDayTimeInShift(thisApp.AppShiftStart, thisApp.AppShiftEnd, TimeRequired) Then
                        CheckVehiclePoolForTypeUnallocated = thisApp.AppId
                        Exit For
                    End If
                Else
                    Dim gv As Double = -1
                    ' Keeps the pooled vehicle with the smallest value from timeInShift. The
                    ' strict < keeps the earlier vehicle in list order on a tie. The
                    ' 999999999999 start value lets the first in-shift vehicle win.
                    If gvShifts.timeInShift(CInt(thisApp.AppShiftId), TimeRequired, gv) AndAlso gv < gvEarliestHandover Then
                        gvEarliestHandover = gv
                        gvAppliance = thisApp.AppId
                    End If
                End If
            End If
        Next

        ' Only the new shift branch sets gvAppliance. For old shift systems the result set
        ' inside the loop stands, and shiftReaction stays 0.
        If gvAppliance > 0 Then
            CheckVehiclePoolForTypeUnallocated = gvAppliance
            If gvCompatOldShiftSystems = False Then
                shiftReaction = gvEarliestHandover
            End If
        End If

    End Function

    ''' <summary>
    ''' Gives the pooled vehicle with VehicleId the base's location and reaction time. The
    ''' values come from the database or from the pool, and the vehicle is flagged as assigned
    ''' in this run.
    ''' </summary>
    Private Sub AssignVehicleInPoolToBase(ByRef Appliances As List(Of Appliance), VehicleId As Long, BaseId As String, ReadBaseDetailsFromDatabase As Boolean)

        Dim OK As Boolean = False

        For j As Integer = 0 To (Appliances.Count - 1)
            Dim AssignApp As Appliance = Appliances(j)
            ' Only the first appliance with this VehicleId is assigned.
            If AssignApp.AppId = VehicleId Then

                AssignApp.AppBase = BaseId
                Dim gvBase As String = ""
                Dim tF As Boolean

                If ReadBaseDetailsFromDatabase Then
                    Call GetBaseDetails(BaseId, gvBase, tF, AssignApp.AppBaseX, AssignApp.AppBaseY, AssignApp.AppReactionTime)
                Else
                    Call GetBaseDetailsFromPool(BaseId, AssignApp.AppBaseX, AssignApp.AppBaseY, AssignApp.AppReactionTime)
                End If

                AssignApp.AppAssignedToBaseInThisRun = True
                ' The edited element is stored back at the same index so the list holds the
                ' change.
                Appliances(j) = AssignApp
                OK = True

                Exit For

            End If
        Next

        ' A VehicleId not found in the list only produces a message; no appliance changes.
        If OK = False Then
            Call writeExclamation("Vehicle allocation failure", MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Sets one class capacity of one base in the module Bases list. Only the first matching
    ''' base and class slot are changed.
    ''' </summary>
    Private Sub SetBaseCapacity(BaseId As String, VC As Integer, NewCapacity As Integer)

        For i As Integer = 0 To (Bases.Count - 1)
            Dim rBases As BaseLocation = Bases(i)
            If rBases.BaseId = BaseId Then
                For j As Integer = 0 To BaseCapacityClasses
                    ' Uses the slot layout built in LoadBases. An unknown BaseId or a class
                    ' with no slot changes nothing. Unused slots hold class 0, so a VC of 0
                    ' matches the first unused slot.
                    If rBases.BaseCapacityClass(j) = VC Then
                        rBases.BaseCapacity(j) = NewCapacity
                        Exit For
                    End If
                Next
                Bases(i) = rBases
                Exit For
            End If
        Next

    End Sub

End Module
