Imports Talbenor.SIS.GisLink.Library
Imports System.Data.OleDb

Partial Module Globals

    '### ACCESS OBJECTS ###

    '### SQLite ###

    'this variable stores whether we are using an Access database of old (=TRUE) or 
    'new (=FALSE) shift systems based on days of the week, and able to support different shift systems
    'in different base units 

#Region "Database specific lookups"

    '------------------------------------------------------------------------
    ' PROCEDURE:    GetVehicleClassDetails			
    ' DESCRIPTION:  Returns string of details for VehicleClassPk from tblVehicleClasses
    '------------------------------------------------------------------------
    Public Function GetVehicleClassDetails(ByVal VehicleClassPk As String, ByRef VehicleClass As String, ByRef InAttendanceTarget As Double, ByRef InAttendanceTarget2nd As Double, ByRef SpecialRequest As Boolean, ByRef Mph As Double) As Boolean
        'Declarations
        Dim sSQL As New System.Text.StringBuilder
        Dim sCon As String
        Dim sReader As System.Data.OleDb.OleDbDataReader
        Dim sCmd As System.Data.OleDb.OleDbCommand

        sSQL.Append("SELECT VehicleClass, InAttendanceTarget, InAttendanceTarget2nd, SpecialRequest, AverageMPH FROM tblVehicleClasses WHERE VehicleClassPk=")
        sSQL.Append(VehicleClassPk)

        ' The connection is opened outside the Try, so a failure to open it is raised to the
        ' caller instead of returning False.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            sCon = AccessConString
            gvAccessCn.ConnectionString = sCon
            gvAccessCn.Open()
        End If


        Try
            sCmd = New OleDb.OleDbCommand(sSQL.ToString, gvAccessCn)
            sReader = sCmd.ExecuteReader
            If sReader.HasRows Then
                ' Only the first matching row is read. With no row the function returns False and
                ' leaves every ByRef argument unchanged.
                sReader.Read()
                If IsDBNull(sReader.Item("VehicleClass")) Then VehicleClass = "" Else VehicleClass = sReader.Item("VehicleClass")
                If IsDBNull(sReader.Item("InAttendanceTarget")) Then InAttendanceTarget = 0 Else InAttendanceTarget = sReader.Item("InAttendanceTarget")
                If IsDBNull(sReader.Item("InAttendanceTarget2nd")) Then InAttendanceTarget2nd = 0 Else InAttendanceTarget2nd = sReader.Item("InAttendanceTarget2nd")
                ' Access Yes/No fields read back as -1 for True, so any other value gives False. A
                ' null is taken as a special request.
                If IsDBNull(sReader.Item("SpecialRequest")) Then SpecialRequest = True Else SpecialRequest = sReader.Item("SpecialRequest") = -1
                ' A class with no average speed is modelled at 30 mph.
                If IsDBNull(sReader.Item("AverageMPH")) Then Mph = 30 Else Mph = sReader.Item("AverageMPH")
                GetVehicleClassDetails = True
                sReader.Close()
                sCmd.Dispose()
            Else
                GetVehicleClassDetails = False
                sReader.Close()
                sCmd.Dispose()
            End If
        Catch ex As Exception
            GetVehicleClassDetails = False
            If sReader IsNot Nothing Then sReader.Close()
            If sCmd IsNot Nothing Then sCmd.Dispose()
        End Try
    End Function

    Public Function SqliteDatabaseExists(ByVal Filename As String) As Boolean
        Dim npCon As New SQLite.SQLiteConnection

        'This Function just tests whether the given filename is an existing SQLite database.
        'In the sense that the system can open a connection with THAT filename.

        npCon.ConnectionString = SqliteConString(Filename)
        Try
            npCon.Open()
            npCon.Close()
            Return True
        Catch ex As Exception
            MsgBox(Filename & " cannot be opened" & ex.Message, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Return False
        End Try
    End Function

    Public Sub OpenGvSqliteDb(ByVal databasename As String)
        'only one Sqlite database can be open at a time

        CloseGvSqliteDb()

        gvSqliteConnection = New SQLite.SQLiteConnection
        gvSqliteConnection.ConnectionString = SqliteConString(databasename)

        Try
            ' A failed open is swallowed. The connection stays closed, gvSqliteDatabaseName keeps
            ' its previous value, and the lookups below fall back to tblRouteCosts and version 1.
            gvSqliteConnection.Open()
            gvSqliteDatabaseName = databasename
            gvSqliteCommand = gvSqliteConnection.CreateCommand()
        Catch ex As Exception
        End Try

        Try
            'set the SqliteRouteCostSource according to tblParameters (CalculationMode)
            If (GetGvSqliteDbParameterValue("CalculationMode").ToUpper() = "NODE") Then
                gvSqliteRouteCostSource = "vwRouteCosts"
            Else
                gvSqliteRouteCostSource = "tblRouteCosts"
            End If
        Catch ex As Exception
            gvSqliteRouteCostSource = "tblRouteCosts"
        End Try

        Try
            'set the DatabaseVersion according to tblParameters (DatabaseVersion)
            ' V3 indicates that an upgrade has taken place
            Dim dbversion As String
            dbversion = GetGvSqliteDbParameterValue("DatabaseVersion")

            If (String.IsNullOrWhiteSpace(dbversion)) Then
                gvSqliteDatabaseVersion = 1
            Else
                ' The text is converted to Integer here. A non-numeric value throws, and the catch
                ' below falls back to version 1.
                gvSqliteDatabaseVersion = dbversion
            End If

        Catch ex As Exception
            gvSqliteDatabaseVersion = 1
        End Try


    End Sub

    Public Sub CloseGvSqliteDb()
        ' gvSqliteDatabaseName and gvSqliteRouteCostSource are not reset here.
        If Not gvSqliteConnection Is Nothing Then
            If Not gvSqliteCommand Is Nothing Then
                gvSqliteCommand.Dispose()
                gvSqliteCommand = Nothing
            End If
            If gvSqliteConnection.State = ConnectionState.Open Then
                gvSqliteConnection.Close()
            End If
            gvSqliteConnection = Nothing
        End If
    End Sub

    Private Function GetGvSqliteDbParameterValue(ByVal ParameterName As String) As String

        Dim ParameterValue As String = ""

        ' This reads gvSqliteConnection.State, so OpenGvSqliteDb must have created the connection
        ' first.
        If gvSqliteConnection.State = ConnectionState.Open Then

            ' This reuses the shared gvSqliteCommand and replaces its text and parameters, so no
            ' caller may be partway through using that command.
            gvSqliteCommand.CommandText = "SELECT ParameterValue FROM tblParameters WHERE ParameterName = @ParameterName"
            gvSqliteCommand.Parameters.Clear()
            gvSqliteCommand.Parameters.AddWithValue("@ParameterName", If(ParameterName, ""))
            Dim nReader As SQLite.SQLiteDataReader = gvSqliteCommand.ExecuteReader
            If nReader.HasRows Then
                nReader.Read()
                ' Only the first row is used. A null ParameterValue makes GetString throw, and the
                ' callers in OpenGvSqliteDb catch that.
                ParameterValue = nReader.GetString(0)
            End If
            nReader.Close()
            gvSqliteCommand.Parameters.Clear()

        End If

        Return ParameterValue

    End Function

    Public Function GetRouteCostFromSqlite(ByVal sqlCommand As SQLite.SQLiteCommand, ByVal BaseId As String, ByVal IncidentNo As Integer, ByVal FormulaId As Integer, ByRef Distance As Double) As Double

        'This function retrieves the route cost and distance from gvSqliteDatabase tblRouteCosts, for the given BaseId, IncidentNo and FormulaId.
        'It also takes in the "overall" SqliteRouteCostSource as specified by the CalculationMode parameter (which is set when opening the database).
        'It returns the route cost value if found, else it returns -1.

        'From DatabaseVersion 3, vwRouteCosts and tblRouteCosts contain a (Double) Distance field in addition to the RouteCost field.

        Dim RouteCost As Double = -1 'set a deliberately silly value as the default value, in case Null/no route cost is found
        Distance = 0 'initialise this to zero in case there is no data found
        Dim dbCommand As String = Nothing

        ' Version 1 tables have no Distance column. It is only selected for later versions, and it
        ' is read under the same version check.
        If gvSqliteDatabaseVersion = 1 Then
            ' The source is formatted into the text because a table or view name cannot be a SQL
            ' parameter. It must stay one of the two names set in OpenGvSqliteDb.
            dbCommand = String.Format("SELECT RouteCost FROM {0} WHERE FromId = @FromId AND ToId = @ToId AND FormulaId = @FormulaId", gvSqliteRouteCostSource)
        Else
            dbCommand = String.Format("SELECT RouteCost, Distance FROM {0} WHERE FromId = @FromId AND ToId = @ToId AND FormulaId = @FormulaId", gvSqliteRouteCostSource)
        End If

        sqlCommand.CommandText = dbCommand
        sqlCommand.Parameters.Clear()
        sqlCommand.Parameters.AddWithValue("@FromId", If(BaseId, ""))
        ' ToId is compared as text, so the incident number is passed in its string form.
        sqlCommand.Parameters.AddWithValue("@ToId", CStr(IncidentNo))
        sqlCommand.Parameters.AddWithValue("@FormulaId", FormulaId)
        Dim sqlReader As SQLite.SQLiteDataReader = sqlCommand.ExecuteReader

        If sqlReader.HasRows Then
            sqlReader.Read()
            ' A missing row or a null RouteCost returns -1 with Distance 0. Distance is only read
            ' when a RouteCost is present.
            If (Not sqlReader.IsDBNull(0)) Then
                RouteCost = sqlReader(0)
                'only try set the distance variable if the version is >1 and the distance field has a value
                If gvSqliteDatabaseVersion > 1 AndAlso Not sqlReader.IsDBNull(1) Then
                    Distance = sqlReader(1)
                End If
            End If
        End If
        sqlReader.Close()
        sqlCommand.Parameters.Clear()

        Return RouteCost
    End Function

#End Region

#Region "Access basic queries"
    '------------------------------------------------------------------------
    ' FUNCTION:   GetBaseDetails
    ' PARAMS:     ByVal BaseId As String -
    '			  ByRef BaseName As String -
    '             ByRef OB As boolean -
    '             ByRef BaseX as double
    '             ByRef BaseY as double
    '			  ByRef ReactionTime as double
    ' RETURNS:    True or false
    ' DESCRIPTION:  Returns details for specified baseid from tblBases
    '------------------------------------------------------------------------
    Public Function GetBaseDetails(ByVal BaseId As String, _
                            ByRef BaseName As String, _
                            ByRef OB As Boolean, _
                            ByRef BaseX As Double, _
                            ByRef BaseY As Double, _
                            ByRef ReactionTime As Double) As Boolean

        Dim sSQL As New System.Text.StringBuilder
        Dim sReader As System.Data.OleDb.OleDbDataReader
        Dim sCmd As System.Data.OleDb.OleDbCommand

        sSQL.Append("SELECT BaseName, ")
        sSQL.Append("OverBorder, ")
        sSQL.Append("Easting, ")
        sSQL.Append("Northing, ")
        sSQL.Append("StaffingReactionTime ")
        sSQL.Append("FROM tblBases ")
        ' LEFT JOIN keeps bases with no matching staffing system. Their StaffingReactionTime is
        ' null and becomes 0.
        sSQL.Append("LEFT JOIN tblStaffingSystems ON tblBases.StaffSystem = tblStaffingSystems.StaffingId ")
        sSQL.Append("WHERE BaseId=?")

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            sCmd = New OleDb.OleDbCommand(sSQL.ToString, gvAccessCn)
            ' OLE DB binds ? placeholders by position, so the parameter name is ignored and the
            ' order of parameters matters.
            sCmd.Parameters.AddWithValue("@BaseId", If(BaseId, ""))
            sReader = sCmd.ExecuteReader
            ' An unknown BaseId gives no row, so the Item reads throw and the catch reports the
            ' error and returns False.
            sReader.Read()

            If IsDBNull(sReader.Item("BaseName")) Then BaseName = "" Else BaseName = sReader.Item("BaseName")
            ' Any non-zero OverBorder, including the -1 Access stores for True, marks the base as
            ' over the border.
            If IsDBNull(sReader.Item("OverBorder")) Then OB = False Else OB = (sReader.Item("OverBorder") <> 0)
            If IsDBNull(sReader.Item("Easting")) Then BaseX = 0 Else BaseX = sReader.Item("Easting")
            If IsDBNull(sReader.Item("Northing")) Then BaseY = 0 Else BaseY = sReader.Item("Northing")
            If IsDBNull(sReader.Item("StaffingReactionTime")) Then ReactionTime = 0 Else ReactionTime = sReader.Item("StaffingReactionTime")

            sReader.Close()
            sCmd.Dispose()
            Return True
        Catch ex As Exception
            If sReader IsNot Nothing Then sReader.Close()
            If sCmd IsNot Nothing Then sCmd.Dispose()
            MsgBox("Error retrieving '" & BaseId & "' from tblBases" & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------
    ' PROCEDURE:    GetShiftDetails			
    ' DESCRIPTION:  Returns string of details for ShiftId from tblShifts
    '------------------------------------------------------------------------
    Public Function GetShiftDetails(ByVal ShiftId As Integer, ByRef ShiftName As String, ByRef ShiftStart As DateTime, ByRef ShiftEnd As DateTime) As Boolean
        'Declarations
        If gvCompatOldShiftSystems = False Then
            ShiftName = "New format"
            ' The per-day format has no single start and end. Both are set to 00:00 on 30 December
            ' 1899, the zero date Access uses for time-only values, and False is returned.
            ShiftStart = "30/12/1899 00:00:00"
            ShiftEnd = "30/12/1899 00:00:00"
            GetShiftDetails = False
        Else
            Dim sSQL As New System.Text.StringBuilder
            Dim sReader As System.Data.OleDb.OleDbDataReader
            Dim sCmd As System.Data.OleDb.OleDbCommand

            sSQL.Append("SELECT ShiftName, ShiftComment, ShiftStart, ShiftEnd ")
            sSQL.Append("FROM tblShiftSystems ")
            sSQL.Append("WHERE ShiftId=")
            sSQL.Append(CStr(ShiftId))

            If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
            If gvAccessCn.State = ConnectionState.Closed Then
                gvAccessCn.ConnectionString = AccessConString
                gvAccessCn.Open()
            End If

            Try
                sCmd = New OleDb.OleDbCommand(sSQL.ToString, gvAccessCn)
                sReader = sCmd.ExecuteReader
                sReader.Read()

                If IsDBNull(sReader.Item("ShiftName")) Then ShiftName = "" Else ShiftName = sReader.Item("ShiftName")
                ' A missing start or end is taken as the whole day, 00:00:00 to 23:59:59.
                If IsDBNull(sReader.Item("ShiftStart")) Then ShiftStart = "00:00:00" Else ShiftStart = sReader.Item("ShiftStart")
                If IsDBNull(sReader.Item("ShiftEnd")) Then ShiftEnd = "23:59:59" Else ShiftEnd = sReader.Item("ShiftEnd")

                sReader.Close()
                sCmd.Dispose()
                GetShiftDetails = True
            Catch ex As Exception
                If sReader IsNot Nothing Then sReader.Close()
                If sCmd IsNot Nothing Then sCmd.Dispose()
                MsgBox("Error retrieving '" & ShiftId & "' from tblShiftSystems" & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
                GetShiftDetails = False
            End Try
        End If
    End Function
#End Region

#Region "Sqlite queries from the module"
    '------------------------------------------------------------------------
    ' PROCEDURE:    GetFormulaId			
    ' DESCRIPTION:  Returns FormulaId for a given VehicleClassId from tblVehicleClassMapping table 
    '------------------------------------------------------------------------
    Public Function GetFormulaId(ByVal sqlCommand As SQLite.SQLiteCommand, ByVal VehicleClass As Integer) As Integer
        Dim sSQL As New System.Text.StringBuilder
        Dim nReader As SQLite.SQLiteDataReader

        'Note we need to order it DESC so the 'NULL' which maps to -1, if exists shows first.
        sSQL.Append("SELECT FormulaId FROM tblVehicleClassMapping WHERE VehicleClassId=")
        sSQL.Append(CStr(VehicleClass))
        ' With DESC, a row for a non-negative VehicleClass sorts ahead of the -1 row. That makes
        ' -1 the fallback, used only when the class has no mapping of its own.
        sSQL.Append(" OR VehicleClassId=-1 ORDER BY VehicleClassId DESC")

        ' 0 is returned when there is neither a class mapping nor a -1 row.
        GetFormulaId = 0
        sqlCommand.CommandText = sSQL.ToString

        nReader = sqlCommand.ExecuteReader

        If nReader.HasRows Then
            nReader.Read()
            GetFormulaId = nReader.GetInt32(0)
        End If

        nReader.Close()

    End Function

#End Region

#Region "Access Sundry queries from the module specific to a given datatable"

    ''' <summary>
    ''' Get the number of days assigned to each weekday (Sunday to Saturday respectively)
    ''' where an 'Assigned' event exists in an incident data table.
    ''' </summary>
    ''' <param name="DaysCount">
    ''' Array of integers whose indices relate to the day of the week assigned. The values in the array are the number of assigned days of each day. 
    ''' Array indices 1 to 7 are for Sunday to Saturday respectively, index 0 is the total number of days.
    ''' Particularly relevant for filling details of staffing systems.
    ''' </param>
    ''' <param name="TableName">Name of incident tablename to query</param>
    ''' <remarks></remarks>
    Public Sub GetDaysCountAssigned(ByRef DaysCount() As Integer, ByVal TableName As String)

        Dim dateStart As DateTime
        Dim dateEnd As DateTime
        Dim dayOfweek As Integer

        'initialise the days count array
        For i = 0 To 7
            ' DaysCount must already have at least eight elements (indices 0 to 7); it is filled
            ' here, not resized.
            DaysCount(i) = 0
        Next

        'first find out the date range that is assigned
        GetDateRangeAssigned(dateStart, dateEnd, TableName)

        'get the total number of days assigned in DaysCount(0)
        '(DateDiff counts the midnights crossed, so one is added to include the final date;
        'a range within the same day is counted as one day)
        DaysCount(0) = DateDiff(DateInterval.Day, dateStart, dateEnd)
        ' Date.MinValue means GetDateRangeAssigned left the dates unset (no Assigned values, or a
        ' failed query), so every count stays 0.
        If dateStart <> Date.MinValue Then DaysCount(0) += 1

        'now loop through every individual date, find the dayOfWeek and increment the respective day of the week count
        For day = 0 To DaysCount(0) - 1
            ' Both the start and end dates are counted. Example: 2 Jan 08:00 to 5 Jan 20:00
            ' gives 4, and the loop counts 2, 3, 4 and 5 Jan. Weekday returns 1 for Sunday through 7 for Saturday,
            ' which matches the array indices.
            dayOfweek = Weekday(DateAdd(DateInterval.Day, day, dateStart))
            DaysCount(dayOfweek) += 1
        Next

    End Sub

    ''' <summary>
    ''' For a given table of incident data, gets the earliest and latest dates for incidents where an 'Assigned' event exists
    ''' </summary>
    ''' <param name="StartDate">Ref DateTime parameter.</param>
    ''' <param name="EndDate">Ref DateTime parameter</param>
    ''' <param name="TableName">Name of table to query</param>
    ''' <remarks></remarks>
    Public Sub GetDateRangeAssigned(ByRef StartDate As DateTime, ByRef EndDate As DateTime, ByVal TableName As String)

        Dim sSql As String = "SELECT Min(Assigned) AS MinOfAssigned, Max(Assigned) AS MaxOfAssigned FROM " & TableName

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbCmd = New OleDb.OleDbCommand(sSql, gvAccessCn)
            dbReader = dbCmd.ExecuteReader()

            dbReader.Read()
            ' If the table has no Assigned values, Min and Max come back null, this assignment
            ' throws, and both ByRef dates are left as they were after the message.
            StartDate = dbReader(0)
            EndDate = dbReader(1)
            dbReader.Close()
            dbCmd.Dispose()
        Catch ex As Exception
            If dbReader IsNot Nothing Then dbReader.Close()
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            MsgBox("Error getting Assigned date range from table: " & TableName & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Try
    End Sub

#End Region

#Region "Sundry module-specific functions"

    '------------------------------------------------------------------------
    ' FUNCTION:    SegmentsIntersect(ByVal X1 as Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double,
    '                                ByVal A1 as Double, ByVal B1 as Double , ByVal A2 as Double, ByVal B2 as Double) as boolean			
    ' DESCRIPTION:  Returns true if the segment joining points (X1, Y1) and (X2, Y2)
    '               intersects with the segment joining points (A1, B1) and (A2, B2)
    '------------------------------------------------------------------------
    Public Function SegmentsIntersect(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, _
                                      ByVal A1 As Double, ByVal B1 As Double, ByVal A2 As Double, ByVal B2 As Double) As Boolean

        Dim M1 As Double = 0
        Dim N1 As Double = 0
        Dim M2 As Double = 0
        Dim N2 As Double = 0
        Dim T As Double = 0
        Dim U As Double = 0

        M1 = X2 - X1
        N1 = Y2 - Y1
        M2 = A2 - A1
        N2 = B2 - B1

        ' The value tested is the cross product of the two direction vectors. Near zero means
        ' parallel, collinear or zero-length segments, and all of these return False, including
        ' collinear segments that overlap. The tolerance is absolute, so its effect depends on the
        ' scale of the coordinates.
        If (Math.Abs(M2 * N1 - N2 * M1) <= 0.00000001) Then
            SegmentsIntersect = False
            Exit Function
        Else
            ' T is the position along (A1,B1)-(A2,B2) and U the position along (X1,Y1)-(X2,Y2),
            ' each 0 at the first point and 1 at the second. Example: (0,0)-(2,2) against
            ' (0,2)-(2,0) gives a denominator of 8, T = 4/8 = 0.5 and U = -4/-8 = 0.5, so they
            ' cross at (1,1).
            T = (M1 * (B1 - Y1) + N1 * (X1 - A1)) / (M2 * N1 - N2 * M1)
            U = (M2 * (Y1 - B1) + N2 * (A1 - X1)) / (N2 * M1 - M2 * N1)
            ' The bounds are inclusive, so segments that only touch at an end point count as
            ' intersecting.
            SegmentsIntersect = (T >= 0 And T <= 1 And U >= 0 And U <= 1)
        End If

    End Function
    Public Function topMostMsgBox(ByVal prompt As String, _
                                  ByVal button As MessageBoxButtons, _
                                  ByVal icon As MessageBoxIcon, _
                                  ByVal title As String) As MsgBoxResult

        ' The local MsgBox hides the MsgBox function inside this method only.
        Dim MsgBox As TopMostMessageBox
        MsgBox = New TopMostMessageBox(prompt, button, icon, title)
        Return MsgBox.show

    End Function

#End Region

    Public Sub WriteChartAxesTitles(ByVal oChart As Microsoft.Office.Interop.Excel.Chart, ByVal axesLabelX As String, ByVal axesLabelY As String)

        ' Passing Missing for the axis type returns the whole primary-group collection. The
        ' category and value axes are then taken from it by type, so the chart must have both.
        Dim axesX As Microsoft.Office.Interop.Excel.Axes = DirectCast(oChart.Axes(System.Reflection.Missing.Value, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axes)

        axesX.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory).HasTitle = True
        axesX.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory).AxisTitle.Text = axesLabelX
        ' Upward labels with a spacing of 1 make every category label show rather than letting
        ' Excel skip some.
        axesX.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory).TickLabels.Orientation = Microsoft.Office.Interop.Excel.XlTickLabelOrientation.xlTickLabelOrientationUpward
        axesX.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory).TickLabelSpacing = 1

        Dim axesY As Microsoft.Office.Interop.Excel.Axes = DirectCast(oChart.Axes(System.Reflection.Missing.Value, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axes)

        axesY.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary).HasTitle = True
        axesY.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary).AxisTitle.Text = axesLabelY

    End Sub

    Public Function UpgradeShifts() As Boolean

        Dim ShiftId As Integer
        Dim ShiftName As String
        Dim ShiftStart As DateTime
        Dim ShiftEnd As DateTime


        If gvCompatOldShiftSystems = False Then
            UpgradeShifts = True ' we don't need to do anything as it is already an upgraded database.
            Exit Function
        End If

        ' Removes any copy left by an earlier run. The result is not checked because the table may
        ' not exist.
        ExecuteSql("DROP TABLE tblShiftSystemsOld", False, 0)

        ' The copy must be taken before ShiftStart and ShiftEnd are dropped below, because it is
        ' then the only remaining record of those times.
        If ExecuteSql("SELECT * INTO  tblShiftSystemsOld FROM tblShiftSystems", True, 0) = False Then 'make a copy of the existing shift system table
            UpgradeShifts = False
            Exit Function
        End If

        'delete the shift elements table if it exists
        ExecuteSql("DROP TABLE tblShiftSystemElements", False, 0)

        'create the shift elements table
        If ExecuteSql("CREATE TABLE tblShiftSystemElements (" & _
                          "pk AUTOINCREMENT NOT NULL, " & _
                          "ShiftId LONG NOT NULL, " & _
                          "ShiftElementDayOfWeek TEXT(10) NOT NULL, " & _
                          "ShiftElementStart DATE, " & _
                          "ShiftElementEnd DATE NOT NULL, " & _
                          "ShiftElementReactionTime DOUBLE NOT NULL)", True, 0) = False Then
            UpgradeShifts = False
            Exit Function
        End If

        'loop through the shifts table and fill in the elements table

        Dim nCmd As OleDb.OleDbCommand
        Dim nReader As OleDb.OleDbDataReader

        Dim nSql As String = "SELECT ShiftId, ShiftName, ShiftComment, ShiftStart, ShiftEnd FROM tblShiftSystems"

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            nCmd = New OleDb.OleDbCommand(nSql, gvAccessCn)
            ' If this read fails, tblShiftSystemElements exists but is empty, and tblShiftSystems
            ' still has its time columns.
            nReader = nCmd.ExecuteReader
        Catch ex As Exception
            MsgBox("Error upgrading shifts " & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            UpgradeShifts = False
            Exit Function
        End Try

        While nReader.Read

            ' Rows missing ShiftId, ShiftStart or ShiftEnd get no elements.
            ShiftId = 0

            ' need to set to zero to see if we have a shiftId on the first go around.

            If Not IsDBNull(nReader.Item("ShiftId")) And Not IsDBNull(nReader.Item("ShiftStart")) And Not IsDBNull((nReader.Item("ShiftEnd"))) Then

                ShiftId = nReader.Item("ShiftId")
                ShiftStart = nReader.Item("ShiftStart")
                ShiftEnd = nReader.Item("ShiftEnd")

                ' Equal start and end times also take the split branch, which then covers the
                ' whole day. Example: 22:00 to 06:00 becomes 22:00 to 23:59:59 and 00:00 to 06:00,
                ' each written for all seven days, giving 14 rows.
                If ShiftEnd > ShiftStart Then
                    'This is a shift that doesn't cross the end of day so is a simple insert for every day 
                    insertShiftElement(ShiftId, ShiftStart, ShiftEnd, 0)
                Else
                    'This is a shift that crosses midnight and must be split and inserted twice:

                    insertShiftElement(ShiftId, ShiftStart, "30/12/1899 23:59:59", 0)
                    ' 30 December 1899 is the date part Access gives to time-only values, so the
                    ' split halves line up with the stored times.
                    insertShiftElement(ShiftId, "30/12/1899 00:00:00", ShiftEnd, 0)

                End If
            End If
        End While

        nReader.Close()
        nCmd.Dispose()

        ' The columns are dropped only after the reader is closed and every element has been
        ' written from them.
        ExecuteSql("ALTER TABLE tblShiftSystems DROP COLUMN Shiftstart", True, 0)
        ExecuteSql("ALTER TABLE tblShiftSystems DROP COLUMN ShiftEnd", True, 0)

        ' From here on, GetShiftDetails and any repeat call of UpgradeShifts take the new-format
        ' path.
        gvCompatOldShiftSystems = False
        AddDualStaffRecord()

        UpgradeShifts = True

    End Function

    Private Sub insertShiftElement(ByVal shiftId As Integer, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal reactionTime As Double)

        Dim SqlStringInsertBase As New System.Text.StringBuilder

        ' Values follow the column order listed: reaction time, shift id, start, end, and then the
        ' day name appended for each insert. Start and end are written as quoted text in the
        ' default string form of DateTime.
        SqlStringInsertBase.Append("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( ")
        SqlStringInsertBase.Append(CStr(reactionTime))
        SqlStringInsertBase.Append(", ")
        SqlStringInsertBase.Append(CStr(shiftId))
        SqlStringInsertBase.Append(", '")
        SqlStringInsertBase.Append(startTime)
        SqlStringInsertBase.Append("', '")
        SqlStringInsertBase.Append(endTime)
        SqlStringInsertBase.Append("', '")

        'insert as many times as there are days of the week

        ExecuteSql(SqlStringInsertBase.ToString & "Sunday')", True, 0)
        ExecuteSql(SqlStringInsertBase.ToString & "Monday')", True, 0)
        ExecuteSql(SqlStringInsertBase.ToString & "Tuesday')", True, 0)
        ExecuteSql(SqlStringInsertBase.ToString & "Wednesday')", True, 0)
        ExecuteSql(SqlStringInsertBase.ToString & "Thursday')", True, 0)
        ExecuteSql(SqlStringInsertBase.ToString & "Friday')", True, 0)
        ExecuteSql(SqlStringInsertBase.ToString & "Saturday')", True, 0)

    End Sub

    Public Sub GetArrayListOfRSTTables(ByVal al As ArrayList)

        Dim dt As DataTable

        ' The caller's list is emptied first and returned sorted.
        al.Clear()

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Get all the existing 'RST' tables and list them.
        Dim schemaRestrictions(3) As String
        ' Restriction index 3 is TABLE_TYPE, so views and system tables are left out. Column 2 of
        ' the result is TABLE_NAME.
        schemaRestrictions(3) = "Table" ' show only table data.
        dt = gvAccessCn.GetSchema("Tables", schemaRestrictions)

        For i = 0 To dt.Rows.Count - 1

            Dim nStr As String = dt.Rows(i).Item(2).ToString()

            If Left(nStr, 7) = "tblRST_" Then

                Dim item As New System.Windows.Forms.ListViewItem

                ' The 7-character prefix is removed, so "tblRST_Run1" is listed as "Run1".
                Dim nStrTrim As String = Right(nStr, Len(nStr) - 7)
                al.Add(nStrTrim)

                item.Text = nStrTrim

            End If

        Next

        al.Sort()

    End Sub
    ''' <summary>
    ''' Same listing as GetArrayListOfRSTTables, for names starting "tblSST_".
    ''' </summary>
    Public Sub GetArrayListOfSSTTables(ByVal al As ArrayList)

        Dim dt As DataTable

        al.Clear()

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Get all the existing 'SST' tables and list them.
        Dim schemaRestrictions(3) As String
        schemaRestrictions(3) = "Table" ' show only table data.
        dt = gvAccessCn.GetSchema("Tables", schemaRestrictions)

        For i = 0 To dt.Rows.Count - 1

            Dim nStr As String = dt.Rows(i).Item(2).ToString()

            If Left(nStr, 7) = "tblSST_" Then

                Dim item As New System.Windows.Forms.ListViewItem

                Dim nStrTrim As String = Right(nStr, Len(nStr) - 7)
                al.Add(nStrTrim)

                item.Text = nStrTrim

            End If

        Next

        al.Sort()

    End Sub

    Public Function insertShiftName(ByVal shiftName As String, ByVal shiftComment As String) As Integer

        Dim shiftId As Integer = -1 ' set to a non existent shift in case we can't find the one we want.

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim nSql As New System.Text.StringBuilder

        nSql.Append("INSERT INTO tblShiftSystems (ShiftName")

        ' In VB, Nothing compares equal to "", so a Nothing comment also leaves ShiftComment out
        ' of the insert.
        If (shiftComment <> "") Then
            nSql.Append(", ShiftComment")
        End If

        nSql.Append(") VALUES (?")

        If (shiftComment <> "") Then

            nSql.Append(",?")

        End If

        nSql.Append(")")

        Dim nCmd As OleDb.OleDbCommand

        Try
            nCmd = New OleDb.OleDbCommand(nSql.ToString, gvAccessCn)
            ' The parameters must be added in the same order as the ? placeholders.
            nCmd.Parameters.AddWithValue("@ShiftName", If(shiftName, ""))
            If (shiftComment <> "") Then
                nCmd.Parameters.AddWithValue("@ShiftComment", shiftComment)
            End If
            nCmd.ExecuteNonQuery()
        Catch ex As Exception
            topMostMsgBox("Error inserting shift name" & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            ' -1 means no shift was inserted.
            Return shiftId ' no point passing go if you can't insert new shift name.
        End Try

        nCmd.Dispose()

        shiftId = getShiftId(shiftName)

        Return shiftId

    End Function

End Module
