' Builds and fills the output tables for one model run in the database. CreateOutputTable derives
' four table names from the model's nice name, drops any earlier copies, removes the model's row
' from tblTurnoutModels, then creates the results, resources, cover-events and random-availability
' tables in that order. Each CREATE runs only if the one before it succeeded. SaveResources then
' writes one row per appliance into the resources table. Both methods get names from OutputName
' and reject names containing square brackets, because every identifier is wrapped in [ ].
Imports System.Text

Partial Module modellingCommonCode

#Region "Shared Variables and Data Arrays"

    'Form level variables

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns True only when all four CREATE TABLE statements succeed; failed DROPs and failed
    ''' index creation are ignored. For example, NiceName "Run1" gives tblMO_Run1, tblMR_Run1,
    ''' tblMC_Run1 and tblMA_Run1.
    ''' </summary>
    Private Function CreateOutputTable(ByVal NiceName As String, _
                                      ByVal addDistanceColumn As Boolean) As Boolean


        Dim intCount As Integer
        Dim result As Boolean
        Dim ModelResultsTable, ModelResourcesTable As String

        ModelResultsTable = OutputName(NiceName)
        ModelResourcesTable = OutputName(NiceName, False)

        ' These module fields are set before the name is checked, so they hold the new names even
        ' when the function returns False.
        _modelCoverEventsTable = "tblMC_" & NiceName
        _randomAvailabilityTable = "tblMA_" & NiceName

        ' A bracket in the name would end the [..] quoting early and break every statement below.
        If Not IsBracketableName(NiceName) Then
            Return False
        End If

        ' Temporary code until Create an output table form is written
        Dim fSql As String = "DROP TABLE [" & ModelResultsTable & "]"
        ' Each DROP's result is discarded, so a table that does not exist yet, as on a first run,
        ' does not stop the setup.
        ExecuteSql(fSql, False, intCount)
        fSql = "DROP TABLE [" & ModelResourcesTable & "]"
        ExecuteSql(fSql, False, intCount)
        fSql = "DROP TABLE [" & _modelCoverEventsTable & "]"
        ExecuteSql(fSql, False, intCount)
        fSql = "DROP TABLE [" & _randomAvailabilityTable & "]"
        ExecuteSql(fSql, False, intCount)

        'Add the table name to the list in the turnout models table 
        '(if it's already there, presumably the connection closed unexpectedly)
        fSql = String.Format("DELETE FROM tblTurnoutModels WHERE tblMO_table = '{0}'", ModelResultsTable.Replace("'", "''"))
        ' Single quotes are doubled so the name stays one SQL string literal, e.g. tblMO_O'Neil
        ' becomes 'tblMO_O''Neil'.
        ExecuteSql(fSql, False, intCount)


        'Create the table
        Dim sqlBuilder As StringBuilder = New StringBuilder
        ' The column list is left open so the optional Distance column can be added before the
        ' closing parenthesis at the Append(")") call.
        sqlBuilder.AppendFormat("CREATE TABLE [{0}] (IncidentNo LONG, VehicleId TEXT(255), Assigned DATE, Mobilised DATE, InAttendance DATE, Released DATE, AssignedDayOfWeek TEXT(10), AssignedDate DATE, AssignedTime DATE, ReleasedDayOfWeek TEXT(10), ReleasedDate DATE, ReleasedTime DATE, WaitInMinutes DOUBLE, LifeRiskCategory TEXT(255), IncidentTypeOriginal TEXT(255), DualStaffedBy TEXT(255), RepN SHORT", ModelResultsTable)
        If addDistanceColumn Then
            sqlBuilder.Append(", Distance DOUBLE")
        End If
        sqlBuilder.Append(")")
        fSql = sqlBuilder.ToString

        ' This result gates all later steps; if it fails, no other table is created and False is
        ' returned.
        result = ExecuteSql(fSql, True, intCount)
        If result Then


            'Add Indexes
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "IncidentNo] ON [" & ModelResultsTable & "](IncidentNo)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "VehicleiD] ON [" & ModelResultsTable & "](VehicleiD)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "Assigned] ON [" & ModelResultsTable & "](Assigned)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "Mobilised] ON [" & ModelResultsTable & "](Mobilised)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "InAttendance] ON [" & ModelResultsTable & "](InAttendance)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "Released] ON [" & ModelResultsTable & "](Released)"
            ExecuteSql(fSql, False, intCount)

            fSql = "CREATE INDEX [idx" & ModelResultsTable & "AssignedDayOfWeek] ON [" & ModelResultsTable & "](AssignedDayOfWeek)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "AssignedDate] ON [" & ModelResultsTable & "](AssignedDate)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "AssignedTime] ON [" & ModelResultsTable & "](AssignedTime)"
            ExecuteSql(fSql, False, intCount)

            fSql = "CREATE INDEX [idx" & ModelResultsTable & "ReleasedDayOfWeek] ON [" & ModelResultsTable & "](ReleasedDayOfWeek)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "ReleasedDate] ON [" & ModelResultsTable & "](ReleasedDate)"
            ExecuteSql(fSql, False, intCount)
            fSql = "CREATE INDEX [idx" & ModelResultsTable & "ReleasedTime] ON [" & ModelResultsTable & "](ReleasedTime)"
            ExecuteSql(fSql, False, intCount)

            fSql = "CREATE INDEX [idx" & ModelResultsTable & "WaitInMinutes] ON [" & ModelResultsTable & "](WaitInMinutes)"
            ExecuteSql(fSql, False, intCount)


            'Create the model resources table
            fSql = "CREATE TABLE [" & ModelResourcesTable & "] ( VehicleId TEXT(255), VehicleClass INTEGER,  BaseId TEXT(255), ShiftId LONG, StaffingId LONG)"
            ' The resources table is created only after the results table exists; SaveResources
            ' fills it later.
            result = ExecuteSql(fSql, True, intCount)

            If result Then
                fSql = "CREATE INDEX [idx" & ModelResourcesTable & "VehicleiD] ON [" & ModelResourcesTable & "](VehicleiD)"
                ExecuteSql(fSql, False, intCount)
                fSql = "CREATE INDEX [idx" & ModelResourcesTable & "VehicleClass] ON [" & ModelResourcesTable & "](VehicleClass)"
                ExecuteSql(fSql, False, intCount)
                fSql = "CREATE INDEX [idx" & ModelResourcesTable & "BaseId] ON [" & ModelResourcesTable & "](BaseId)"
                ExecuteSql(fSql, False, intCount)
                fSql = "CREATE INDEX [idx" & ModelResourcesTable & "ShiftId] ON [" & ModelResourcesTable & "](ShiftId)"
                ExecuteSql(fSql, False, intCount)
                fSql = "CREATE INDEX [idx" & ModelResourcesTable & "StaffingId] ON [" & ModelResourcesTable & "](StaffingId)"
                ExecuteSql(fSql, False, intCount)

                ' PK is an autonumber primary key, and the constraint name is built from the table
                ' name so it is different for each model.
                fSql = String.Format("CREATE TABLE [{0}] (PK COUNTER, EventTime DATE, CoverAction TEXT(20), VehicleId TEXT(255), HomeBase TEXT(255), CoveredBase TEXT(255), SuppliedAfter INTEGER, CONSTRAINT [{0}_PKEY] PRIMARY KEY(PK))", _modelCoverEventsTable)
                result = ExecuteSql(fSql, True, intCount)

                If result Then
                    ' VehicleId and CheckTime are NOT NULL, so any insert into this table must
                    ' supply both.
                    fSql = String.Format("CREATE TABLE [{0}] (PK COUNTER, VehicleId TEXT(255) NOT NULL, CheckTime DATE NOT NULL, UnavailableUntil DATE, Availability SHORT, CalcAvailability SHORT, CONSTRAINT [{0}_PKEY] PRIMARY KEY(PK))", _randomAvailabilityTable)
                    result = ExecuteSql(fSql, True, intCount)
                End If
            End If
        End If

        ' Holds the outcome of the last CREATE TABLE attempted, so an earlier failure is never
        ' masked by a later step.
        Return result

    End Function

    'Saves the model's vehicles, including the staffing identifier of each vehicle's base
    Private Sub SaveResources(ByVal NiceName As String)

        Dim Builder As StringBuilder
        Dim fldValues As StringBuilder
        Dim intRows As Integer
        Dim fSQL As String
        Dim ModelResourcesTable As String

        Dim staffing As Integer
        Dim base As String

        ModelResourcesTable = OutputName(NiceName, False)

        ' The name is checked after OutputName, so an invalid name exits before anything is
        ' written to the audit file or the table.
        If Not IsBracketableName(NiceName) Then Exit Sub

        AuditFileWriteNoTab("Saving Model's resources:" & vbTab & ModelResourcesTable)

        'Save the model's resources
        For Each a As Appliance In Appliances

            ' Reset for each appliance so the base and staffing of the previous appliance do not
            ' carry over.
            base = ""
            staffing = 0

            If a.AppBase <> "" Then
                base = a.AppBase
                ' The first base with a matching BaseId wins. If no base matches, staffing stays 0
                ' and StaffingId is left out.
                For Each b As BaseLocation In Bases
                    If a.AppBase = b.BaseId Then
                        staffing = b.BaseStaff
                        Exit For
                    End If
                Next
            End If

            Builder = New StringBuilder
            Builder.Append("INSERT INTO [")
            Builder.Append(ModelResourcesTable)
            ' VehicleId, VehicleClass and ShiftId are always written. The column list and the
            ' value list are built side by side and joined at fSQL. The ") VALUES (" at the start
            ' of the value list closes the column list.
            Builder.Append("] (VehicleId, VehicleClass, ShiftId ")

            fldValues = New StringBuilder
            fldValues.Append(") VALUES ('")
            fldValues.Append(CStr(a.AppId).Replace("'", "''"))
            fldValues.Append("',")
            fldValues.Append(CStr(a.AppClass))
            fldValues.Append(",")
            fldValues.Append(CStr(a.AppShiftId))

            ' BaseId is added to both lists only when the appliance has a base; otherwise the
            ' column is left NULL.
            If base <> "" Then
                Builder.Append(", BaseId")
                fldValues.Append(",'")
                fldValues.Append(base.Replace("'", "''"))
                fldValues.Append("'")
            End If

            ' A BaseStaff of 0 counts as absent, so StaffingId stays NULL for that vehicle.
            If staffing <> 0 Then
                Builder.Append(", StaffingId")
                fldValues.Append(",")
                fldValues.Append(CStr(staffing))

            End If

            fldValues.Append(")")

            fSQL = Builder.ToString & fldValues.ToString
            ' The first failed insert stops the loop. Rows already inserted stay in the table, and
            ' the caller gets no signal of the failure.
            If Not ExecuteSql(fSQL, True, intRows) Then Exit Sub
        Next a

    End Sub

    'Returns whether the name can be used inside a bracketed table identifier
    Private Function IsBracketableName(ByVal name As String) As Boolean
        ' Nothing returns False, and so does any name containing '[' or ']'.
        Return name IsNot Nothing AndAlso name.IndexOfAny(New Char() {"["c, "]"c}) < 0
    End Function

    'Returns the name of the tblMO (results) or tblMR (resources) table for the given nice name
    Private Function OutputName(ByVal NiceName As String, _
                                Optional ByVal ResultsTable As Boolean = True) As String

        ' ResultsTable defaults to True, so OutputName(x) gives tblMO_x and OutputName(x, False)
        ' gives tblMR_x.
        If ResultsTable Then
            OutputName = "tblMO_" & NiceName
        Else
            OutputName = "tblMR_" & NiceName
        End If

    End Function

#End Region

End Module
