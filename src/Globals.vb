Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.IO
Imports System.Data.SQLite

Partial Module Globals
    Public gvRunMode As RunMode = RunMode.User
    Public ExcelFormatting As ExcelFormatOptions = New ExcelFormatOptions()
    '
    ' Define the type of incident class being modelled
    '
    Public Const IncidentClassIsActualType As Integer = 1
    Public Const IncidentClassIsOriginalType As Integer = 2
    Public Const IncidentClassIsStation As Integer = 3
    Public Const IncidentClassIsVehicle As Integer = 4
    '
    Public gvNoGoLocusName As String = ""
    Public gvMsgBoxTitle As String = ""
    Public gvBranding As String = ""
    Public gvMsgDatabaseNotOpen As String = ""
    '
    Public gvDataModel As String = "Generic"
    '
    Public gvAppFolder As String = "TalbenorWorkloadModeller"
    '
    Public DatabaseName As String = ""
    '
    ' File based ADO connection to Access database
    '
    Public gvAccessCn As OleDbConnection = Nothing
    Public AccessConString As String = ""
    ''' <summary>
    ''' With this default the first and second attempts in MakeAccessConnectionString use the same
    ''' provider. They differ only when gvAccessProvider is changed.
    ''' </summary>
    Public gvAccessProvider As String = "Microsoft.Jet.OLEDB.4.0"
    '
    ' Audit File
    '
    Public AuditFile As StreamWriter = Nothing
    Public AuditFileName As String = ""
    '
    '
    ' Define the connection to the Sqlite ancilliary database
    '
    Public gvSqliteDatabaseName As String = ""
    Public gvSqliteConnection As SQLiteConnection = Nothing
    Public gvSqliteCommand As SQLiteCommand = Nothing
    Public gvSqliteRouteCostSource As String = "tblRouteCosts"
    Public gvSqliteDatabaseVersion As Integer = 1
    '
    ' Define tables used in population of list of locations to be 
    '
    Public ResultsTableSource As String = ""
    '
    ' Defines the type of results, which governs how the list of locations are coalesced
    '
    ' 1 for number of incidents for which a station owns the incident.
    ' 2 for number of incidents to which a station responds.
    ' 3 for distribution of attendance times.
    ' 4 for distribution of attendance times to life risk incidents.
    ' 5 for distribution of attendance times by type of incident.
    '
    Public Const ResultsTypeIsStationsOwningIncidents = 1
    Public Const ResultsTypeIsStationsRespondingToIncidents = 2
    Public Const ResultsTypeIsAttendanceTimes = 3
    Public Const ResultsTypeIsLifeRiskAttendanceTimes = 4
    Public Const ResultsTypeIsIncidentTypeAttendanceTimes = 5
    Public Const ResultsTypeIsDeploymentRulesTest = 6
    ''' <summary>
    ''' Starts at 0, which matches none of the ResultsTypeIs constants.
    ''' </summary>
    Public ResultsType As Integer = 0
    Public ResultsTypeTargetsAreCoalesced As Boolean = False

    Public DropList As ArrayList = New ArrayList()
    Public WriteSqlToAuditFile As Boolean = False
    '
    ' To control timer feature where system reports time taken to run each section
    '
    Public gvTimerOn As Boolean = False
    '
    ' Whether to delete the temp view after script is generated (temp view being when we type in a load of numbers)
    ' Option provided so that we can test the scripts in Arc
    '
    Private RandomClass As Random = New Random()
    Public DeleteTempView As Boolean = True
    '
    ' Conditional setting of compatibility flags
    '
    Public gvCompatHasIncidentCategories As Boolean = False
    Public gvCompatHasMaxAppliances As Boolean = False
    Public gvCompatHasIncidentTypeActual As Boolean = False
    Public gvCompatHasLifeRisk As Boolean = False
    Public gvCompatHasVehClassSelOrder As Boolean = False
    Public gvCompatHasBasesSelOrder As Boolean = False
    ''' <summary>
    ''' Stays True until SetBackwardCompatibilityFlags finds tblShiftSystemElements.
    ''' </summary>
    Public gvCompatOldShiftSystems As Boolean = True
    '
    ' Date formatting data (which is held in the XML settings file)
    '
    Public gvDateYearStartPos As Integer = 7
    Public gvDateMonthStartPos As Integer = 4
    Public gvDateDayStartPos As Integer = 1
    Public gvDateHourStartPos As Integer = 12
    Public gvDateMinuteStartPos As Integer = 15
    Public gvDateSecondStartPos As Integer = 18
    Public gvDateYearLen As Integer = 4
    Public gvDateMonthLen As Integer = 2
    Public gvDateDayLen As Integer = 2
    Public gvDateHourLen As Integer = 2
    Public gvDateMinuteLen As Integer = 2
    Public gvDateSecondLen As Integer = 2
    Public gvDateFormatVariable As Boolean = False

    ''' <summary>
    ''' Only the value "RETAIN" is tested in this module. It makes SetBackwardCompatibilityFlags add
    ''' the original incident number table and columns.
    ''' </summary>
    Public gvIncidentNumberScheme As String = "YY"
    Public gvNotALifeRiskText As String = "Not a life risk"
    Public gvSettingsFile As String = ""

    Public gvViewSymbol As String = ""
    Public gvViewGPointScale As Double = 1.0

    Public tmpOverlayNo As Integer = -1

    ''' <summary>
    ''' Matched exactly against tblShiftSystems.ShiftName by AddDualStaffRecord. Changing it on an
    ''' existing database leads to a second shift record being inserted under the new name.
    ''' </summary>
    Public gvDualStaffingText As String = "# Dual Staffing #"         ' crewed by a different pump in a different location
    Public gvIncudeRandomAvailability As Boolean = False

    Public gvCrs As String = "OSGB 1936.British National Grid"

    Public Sub MakeAccessConnectionString(ByVal AccessDbName As String)
        '
        ' General function to create an ADO style connection string to any version of an Access database file.
        '
        If AccessDbName = "" Then
            MsgBox("No argument supplied to MakeAccessConnectionString", vbCritical, gvMsgBoxTitle)
            Exit Sub
        End If
        '
        ' Alert the user if the Access file is becoming large
        '
        Try
            Dim fi = New System.IO.FileInfo(AccessDbName)
            ' Access database files are capped at 2 GB, so warning at 1,600,000,000 bytes leaves
            ' room to compact before that limit.
            If fi.Length > 1600000000 Then
                MsgBox("Your Access database is getting very large" & vbCrLf & vbCrLf & _
                       "You should consider compacting it", vbInformation, gvMsgBoxTitle)
            End If
        Catch ex As Exception
            '
            ' Ignore catastrophic failures, just carry on
            '
        End Try
        '
        ' First try the configured provider as this might allow access to version 
        ' 4.0 (or earlier) Access database files.
        ' 
        AccessConString = "Provider=" & gvAccessProvider & ";Data Source=" & AccessDbName
        ' One connection object serves all three attempts. It is disposed only after an open
        ' succeeds.
        Dim Cn As New OleDbConnection
        Cn.ConnectionString = AccessConString
        Try
            Cn.Open()
            Cn.Close()
            Cn.Dispose()
        Catch ex_JET As Exception
            '
            ' Then try Microsoft.Jet.OLEDB.4.0 explicitly ... again this may allow access to 4.0 (or earlier)
            ' database files where the default above fails. On some installs this version has to be
            ' specified explicitly even though the default above succeeds elsewhere.
            ' 
            AccessConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AccessDbName
            Cn.ConnectionString = AccessConString
            Try
                Cn.Open()
                Cn.Close()
                Cn.Dispose()
            Catch ex_MICROSOFT_4 As Exception
                '
                ' Now try the ACE provider, as this should allow access to 4.0 upward database files,
                ' including 12.0 (2007) ... which is the version whe have settled on.
                ' 
                AccessConString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & AccessDbName
                Cn.ConnectionString = AccessConString
                Try
                    Cn.Open()
                    Cn.Close()
                    Cn.Dispose()
                Catch ex_ACE_12 As Exception
                    Dim OpenError As New System.Text.StringBuilder("Workload Modeller is unable to connect to Access databases")
                    OpenError.Append(vbCrLf)
                    ' The exception from the first attempt is not reported. With the default
                    ' provider it comes from the same Jet provider as the one shown.
                    OpenError.AppendFormat("JET: {0}", ex_MICROSOFT_4.Message)
                    OpenError.Append(vbCrLf)
                    OpenError.AppendFormat("ACE: {0}", ex_ACE_12.Message)
                    MsgBox(OpenError.ToString, vbCritical, gvMsgBoxTitle)
                End Try
            End Try
        End Try
    End Sub

    Public Function AccessTableExists(ByVal TableName As String) As Boolean

        Dim FoundTable As Boolean = False

        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDbConnection
        End If

        ' Only a Closed connection is given AccessConString and opened, so an already open one
        ' keeps the string it was opened with. The connection is left open for later callers.
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim Tables As DataTable
        Dim Restrictions(3) As String
        ' The four restrictions are catalog, schema, table name and table type. Setting only the
        ' type limits the result to plain tables, leaving out views and system tables. Column 2 of
        ' each row is TABLE_NAME, and names compare without regard to case.
        Restrictions(3) = "Table"
        Tables = gvAccessCn.GetSchema("Tables", Restrictions)

        For I As Integer = 0 To Tables.Rows.Count - 1
            If UCase(Tables.Rows(I)(2).ToString()) = UCase(TableName) Then
                FoundTable = True
                Exit For
            End If
        Next

        Return FoundTable

    End Function

    Public Function AccessColumnExists(ByVal TableName As String, ByVal ColumnName As String) As Boolean

        Dim FoundColumn As Boolean = False

        ' Uses its own connection rather than gvAccessCn and reads the column list of every table
        ' on each call, so each check costs a full schema read. Names compare without regard to
        ' case.
        Dim cn As System.Data.OleDb.OleDbConnection = New OleDbConnection
        cn.ConnectionString = AccessConString
        cn.Open()

        Dim Columns As DataTable = cn.GetSchema("Columns")
        For I As Integer = 0 To Columns.Rows.Count - 1
            If UCase(Columns.Rows(I).Item("TABLE_NAME").ToString()) = TableName.ToUpper() AndAlso _
                UCase(Columns.Rows(I).Item("COLUMN_NAME").ToString()) = ColumnName.ToUpper() Then
                FoundColumn = True
                Exit For
            End If
        Next

        cn.Close()
        cn = Nothing

        Return FoundColumn

    End Function

    ''' <summary>
    ''' TableName is pasted into the SQL unchanged, so callers can append a WHERE clause to it, as
    ''' AddDualStaffRecord does. Any failure, including a missing table, returns 0, so 0 does not
    ''' tell an empty table from an absent one.
    ''' </summary>
    Public Function CountRecords(ByVal TableName As String) As Long
        ' This function lets you count the records that underlie a query.
        Dim CountQuery As String = "SELECT COUNT (*) FROM " & TableName
        '
        ' Relies on a test working connection to gvAccesCn
        '
        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDbConnection
        End If

        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            Dim CountCmd As OleDbCommand = New OleDbCommand(CountQuery, gvAccessCn)
            Dim aDR As OleDbDataReader = CountCmd.ExecuteReader
            aDR.Read()
            ' CLng widens whatever integer type the provider returns for COUNT to the Long result.
            CountRecords = CLng(aDR(0))
            aDR.Close()
            CountCmd.Dispose()
        Catch ex As Exception
            CountRecords = 0
        End Try
    End Function

    ''' <summary>
    ''' COUNT(column) counts only non-NULL values, unlike COUNT(*). Access STDEV is the sample
    ''' deviation and is NULL for fewer than two values, so a single matching row gives StDev 0.
    ''' Example: values 2, 4, 6 give count 3, mean 4, StDev 2, min 2, max 6. On failure the result
    ''' is 0 and the ByRef outputs keep their earlier values or are only partly set.
    ''' </summary>
    Public Function CountRecordsEx(ByVal TableName As String, ByVal ColumnName As String, ByVal WhereClause As String, ByRef Mean As Double, ByRef StDev As Double, ByRef MinValue As Double, ByRef MaxValue As Double) As Long
        ' This function counts records and returns some stats for a column in a named table with an optional WhereClause

        Dim sqlCmd As New System.Text.StringBuilder
        ' {0} is the table and {1} the column. Both go into the SQL verbatim, as does WhereClause,
        ' which is appended only when not blank.
        sqlCmd.AppendFormat("SELECT COUNT({1}), AVG({1}), STDEV({1}), MIN({1}), MAX({1}) FROM {0}", TableName, ColumnName)

        If Not String.IsNullOrWhiteSpace(WhereClause) Then
            sqlCmd.AppendFormat(" WHERE {0}", WhereClause)
        End If

        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDbConnection
        End If

        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            Dim CountCmd As OleDbCommand = New OleDbCommand(sqlCmd.ToString(), gvAccessCn)
            Dim aDR As OleDbDataReader = CountCmd.ExecuteReader
            aDR.Read()
            CountRecordsEx = CLng(aDR(0))
            If IsDBNull(aDR(1)) Then
                Mean = 0.0
            Else
                Mean = CDbl(aDR(1))
            End If

            If IsDBNull(aDR(2)) Then
                StDev = 0.0
            Else
                StDev = CDbl(aDR(2))
            End If

            If IsDBNull(aDR(3)) Then
                MinValue = 0.0
            Else
                MinValue = CDbl(aDR(3))
            End If

            If IsDBNull(aDR(4)) Then
                MaxValue = 0.0
            Else
                MaxValue = CDbl(aDR(4))
            End If
            aDR.Close()
            CountCmd.Dispose()
        Catch ex As Exception
            CountRecordsEx = 0
        End Try


    End Function

    ''' <summary>
    ''' Flags are read before any patching, so they describe the database as it was found.
    ''' gvCompatOldShiftSystems must be set before AddDualStaffRecord and the
    ''' ShiftElementAvailability patch, because both branch on it. Returns False at the first failed
    ''' statement, and changes already made stay in place.
    ''' </summary>
    Public Function SetBackwardCompatibilityFlags() As Boolean
        '
        ' Sets flags to Globals variables to allow this version of the software to run against a range of
        ' databases without risking an error. Do things here that this version of the software assumes
        ' a database should have if it's even slightly up to date. That way you won't have to keep repeating
        ' the same patch in this function which is expensive to run.
        '
        gvCompatHasIncidentCategories = AccessTableExists("tblIncidentCategories")

        gvCompatHasMaxAppliances = AccessColumnExists("tblBases", "MaxAppliances")

        ' CountRecords gives 0 for a missing table as well as an empty one, so this flag is True
        ' only when tblIncidentTypeActual exists and holds rows.
        gvCompatHasIncidentTypeActual = CountRecords("tblIncidentTypeActual") > 0
        gvCompatHasLifeRisk = AccessColumnExists("tblIncidents", "LifeRiskCategory")
        gvCompatHasVehClassSelOrder = AccessColumnExists("tblVehicleClasses", "SelectionOrder")
        gvCompatHasBasesSelOrder = AccessColumnExists("tblBases", "SelectionOrder")
        '
        ' The following version test should be an explicit list of tables that have to appear in the later versions.
        ' I would have thought that tblIncidentApliances might just be dropped in the later version, which would
        ' then fail a check of lowest version table, where tblVehicleRespondingTo occurs in ALL versions.
        ' The advantage is that if tblIncidentAppliancess needs to be retained it can be done so as part of a simple
        ' upgrade to a later version, perhaps by a migration script or a function that can be run against an earlier 
        ' version to enable it to run with the latest build, or more likely a specific full update build of the latest
        ' version. You don't want to have to fire up the release candidate if it can be avoided.
        ' It looks like you'll often have to deal with version equivalences by adding a test for each and every table,
        ' view, index and procedure you alter to see the realtive version of the database.
        ' This version check must also be ANDed with the customisation/enrichment checks for tables that exist
        ' in the latest incarnation of the customisations for clients. These can be enabled selectively by setting
        ' versiion flags.
        '
        '
        ' Is the inverse of AccessTableExists("tblShiftSystemElements"). I.e. true if tblShiftSystemElements
        ' does NOT exist. Otherwise false ...
        '
        gvCompatOldShiftSystems = Not AccessTableExists("tblShiftSystemElements")
        '
        ' Now patch the database as otherwise we'll always have to test whether new fields exist before running
        ' any new queries that run against them. This approach has to solve an issue thatt occured with new installs
        ' not having all they needed when
        '
        If Not AccessColumnExists("tblIncidents", "PropertyType") Then
            ' The result of the index creation is not checked, so a failed index does not stop the
            ' upgrade.
            If ExecuteSql("ALTER TABLE tblIncidents ADD COLUMN PropertyType TEXT (255)", True) Then
                ExecuteSql("CREATE INDEX idxtblIncidentsPropertyType ON tblIncidents(PropertyType)", False)
            Else
                Return False
            End If
        End If

        ' Each group is guarded only by the existence of its first table, so once that table
        ' exists a later run skips the whole group, including its indexes and element table.
        If Not AccessTableExists("tblNamedPeriods") Then
            If ExecuteSql("CREATE TABLE tblNamedPeriods (entPK COUNTER, entName TEXT(255), entComment TEXT(255)," & _
                                     " CONSTRAINT tblNamedPeriods_pkey PRIMARY KEY(entPK))") Then
                ' The unique index rejects a second named period with the same entName. Elements
                ' refer to a period by entPK only, and no foreign key is declared.
                If Not ExecuteSql("CREATE UNIQUE INDEX tblNamedPeriods_entName_idx ON tblNamedPeriods(entName)") Then
                    Return False
                End If
                If Not ExecuteSql("CREATE TABLE tblNamedPeriodElements (pk COUNTER, entPK INTEGER, " & _
                                  "FromDay INTEGER, FromMonth INTEGER, FromYear INTEGER, " & _
                                  "ToDay INTEGER, ToMonth INTEGER, ToYear INTEGER, " & _
                                  "Days TEXT(7) NOT NULL, StartTime DATE NOT NULL, EndTime DATE NOT NULL," & _
                                  " CONSTRAINT tblNamedPeriodElements_pkey PRIMARY KEY(pk))") Then
                    Return False
                End If
            Else
                Return False
            End If
        End If

        If Not AccessTableExists("tblDeploymentRules") Then
            If ExecuteSql("CREATE TABLE tblDeploymentRules (entPK COUNTER, entName TEXT(255) NOT NULL, entComment TEXT(255)," & _
                                     " entParam1 TEXT(255) NOT NULL," & _
                                     " CONSTRAINT tblNamedPeriods_pkey PRIMARY KEY(entPK))") Then
                ' As with named periods, entName is unique and elements link by entPK through an
                ' index, with no foreign key.
                If Not ExecuteSql("CREATE UNIQUE INDEX tblDeploymentRules_entName_idx ON tblDeploymentRules(entName)") Then
                    Return False
                End If
                '
                ' OK now define the elements table
                '
                If Not ExecuteSql("CREATE TABLE tblDeploymentRuleElements (pk COUNTER, entPK INTEGER, " & _
                                          "incidentType TEXT(255), propertyType TEXT(255), namedPeriod TEXT(255), " & _
                                          "applianceClass INTEGER, numAppliances INTEGER," & _
                                          " CONSTRAINT tblNamedPeriodElements_pkey PRIMARY KEY(pk))") Then

                    Return False
                End If
                '
                ' Now define the indices
                '
                If Not ExecuteSql("CREATE INDEX tblDeploymentRuleElements_entPK_idx ON tblDeploymentRuleElements(entPK)") Then
                    Return False
                End If
                If Not ExecuteSql("CREATE INDEX tblDeploymentRuleElements_incidentType_idx ON tblDeploymentRuleElements(incidentType)") Then
                    Return False
                End If
                If Not ExecuteSql("CREATE INDEX tblDeploymentRuleElements_propertyType_idx ON tblDeploymentRuleElements(propertyType)") Then
                    Return False
                End If
                If Not ExecuteSql("CREATE INDEX tblDeploymentRuleElements_namedPeriode_idx ON tblDeploymentRuleElements(namedPeriod)") Then
                    Return False
                End If
            Else
                Return False
            End If

        End If

        If Not AccessTableExists("tblVehicleClassResourcedBy") Then
            If Not ExecuteSql("CREATE TABLE tblVehicleClassResourcedBy ( " & _
                              "VehicleClassPk SHORT REFERENCES tblVehicleClasses (VehicleClassPk), " & _
                              "ResourcedBy SHORT  REFERENCES tblVehicleClasses (VehicleClassPk), " & _
                               "CONSTRAINT tblVehicleClassResourcedBy_pkey PRIMARY KEY (VehicleClassPk, ResourcedBy) )") Then
                Return False
            End If
        End If

        If Not AddDualStaffRecord() Then
            Return False
        End If

        updatetblVehicleIncidentAssociation()

        If Not AccessColumnExists("tblBases", "CoverSuppliedAfterMins") Then
            If Not ExecuteSql("ALTER TABLE tblBases ADD COLUMN CoverSuppliedAfterMins SHORT") Then
                Return False
            End If
        End If

        ' Only the "RETAIN" scheme needs the original-number table and columns, and other schemes
        ' leave them absent. The primary key allows one IncidentNo per original incident number.
        If gvIncidentNumberScheme = "RETAIN" Then
            '
            ' Additional database consistency checks
            '
            If Not AccessTableExists("tblOriginalIncidentNumbers") Then
                If Not ExecuteSql("CREATE TABLE tblOriginalIncidentNumbers (OriginalIncidentNumber TEXT(255) NOT NULL," & _
                                  " IncidentNo LONG NOT NULL, CONSTRAINT tblOriginalIncidentNumbers_pkey PRIMARY KEY(OriginalIncidentNumber))") Then
                    Return False
                End If
            End If

            If Not AccessColumnExists("tblIncidents", "OriginalIncidentNumber") Then
                If Not ExecuteSql("ALTER TABLE tblIncidents ADD COLUMN OriginalIncidentNumber TEXT (255)") Then
                    Return False
                End If
            End If

            If Not AccessColumnExists("tblIncidentApplianceAssociation", "OriginalIncidentNumber") Then
                If Not ExecuteSql("ALTER TABLE tblIncidentApplianceAssociation ADD COLUMN OriginalIncidentNumber TEXT (255)") Then
                    Return False
                End If
            End If
            
        End If

        ' tblShiftSystemElements exists only when gvCompatOldShiftSystems is False, as set above.
        If Not gvCompatOldShiftSystems Then
            If Not AccessColumnExists("tblShiftSystemElements", "ShiftElementAvailability") Then
                If Not ExecuteSql("ALTER TABLE tblShiftSystemElements ADD COLUMN ShiftElementAvailability SHORT") Then
                    Return False
                End If
            End If
        End If

        If Not AccessColumnExists("tblVehicleClasses", "Description") Then
            If Not ExecuteSql("ALTER TABLE tblVehicleClasses ADD COLUMN Description TEXT (255)") Then
                Return False
            End If
        End If

        If gvCompatHasIncidentCategories AndAlso Not AccessColumnExists("tblIncidentCategories", "UuDayRGB") Then
            If Not ExecuteSql("ALTER TABLE tblIncidentCategories ADD COLUMN UuDayRGB TEXT (11)") Then
                Return False
            End If
        End If
        '
        ' Add prioritisation rules
        '
        If Not AccessTableExists("tblPrioritisationRules") Then
            If ExecuteSql("CREATE TABLE tblPrioritisationRules (entPK COUNTER, entName TEXT(255) NOT NULL, entComment TEXT(255)," & _
                                     " entParam1 DOUBLE NOT NULL," & _
                                     " CONSTRAINT tblNamedPeriods_pkey PRIMARY KEY(entPK))") Then
                If Not ExecuteSql("CREATE UNIQUE INDEX tblPrioritisationRules_entName_idx ON tblPrioritisationRules(entName)") Then
                    Return False
                End If
                '
                ' OK now define the elements table
                '
                If Not ExecuteSql("CREATE TABLE tblPrioritisationRuleElements (pk COUNTER, entPK INTEGER NOT NULL, " & _
                                          "appliesType TEXT(255) NOT NULL, appliesTo TEXT(255) NOT NULL, " & _
                                          " CONSTRAINT tblNamedPeriodElements_pkey PRIMARY KEY(pk))") Then

                    Return False
                End If
                '
                ' Now define the indices
                '
                If Not ExecuteSql("CREATE INDEX tblPrioritisationRuleElements_entPK_idx ON tblPrioritisationRuleElements(entPK)") Then
                    Return False
                End If
                If Not ExecuteSql("CREATE INDEX tblPrioritisationRuleElements_appliesType_idx ON tblPrioritisationRuleElements(appliesType)") Then
                    Return False
                End If
                If Not ExecuteSql("CREATE INDEX tblPrioritisationRuleElements_appliesTo_idx ON tblPrioritisationRuleElements(appliesTo)") Then
                    Return False
                End If
            Else
                Return False
            End If
        End If

        ' Keyed on tblMO_table, so a table name can appear in only one row.
        If Not AccessTableExists("tblTurnoutModels") Then
            If Not ExecuteSql("CREATE TABLE tblTurnoutModels (tblMO_table TEXT(255), Caclulated DATE, tblRST_table TEXT(255), tblSST_table TEXT(255), tblART_table TEXT(255), RouteCostDatabase TEXT(255), CONSTRAINT tblTurnoutModels_pkey PRIMARY KEY(tblMO_table))") Then
                Return False
            End If
        End If
        '
        ' Patches to support either absolute or relative time targets for response 
        ' times.
        '
        If Not AccessTableExists("tblTargetTypes") Then
            If Not ExecuteSql("CREATE TABLE tblTargetTypes (TargetType TEXT(20), CONSTRAINT tblTargetTypes_pkey PRIMARY KEY(TargetType))") Then
                Return False
            End If
            If Not ExecuteSql("INSERT INTO tblTargetTypes (TargetType) VALUES ('Absolute')") Then
                Return False
            End If
            If Not ExecuteSql("INSERT INTO tblTargetTypes (TargetType) VALUES ('Relative')") Then
                Return False
            End If
        End If

        If Not AccessColumnExists("tblIncidentResponseTimes", "TargetType") Then
            If Not ExecuteSql("ALTER TABLE tblIncidentResponseTimes ADD COLUMN TargetType TEXT(20)") Then
                Return False
            End If
            If Not ExecuteSql("ALTER TABLE tblIncidentResponseTimes ADD CONSTRAINT tblIncidentResponseTimes_TargetType_check FOREIGN KEY (TargetType) REFERENCES tblTargetTypes (TargetType)") Then
                Return False
            End If
        End If

        If Not AccessColumnExists("tblLifeRiskResponseTimes", "TargetType") Then
            If Not ExecuteSql("ALTER TABLE tblLifeRiskResponseTimes ADD COLUMN TargetType TEXT(20)") Then
                Return False
            End If
            If Not ExecuteSql("ALTER TABLE tblLifeRiskResponseTimes ADD CONSTRAINT tblLifeRiskResponseTimes_TargetType_check FOREIGN KEY (TargetType) REFERENCES tblTargetTypes (TargetType)") Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Repeated runs add nothing once the records exist. The shift is inserted only when no row has
    ''' ShiftName equal to gvDualStaffingText, and its elements only when that shift has none.
    ''' Returns False as soon as one insert fails.
    ''' </summary>
    Public Function AddDualStaffRecord() As Boolean

        Dim ShiftComment As String = "Vehicle available 24/7 but staffed by crew from another vehicle"
        ' Doubling single quotes keeps the text valid inside a SQL string literal. ShiftComment is
        ' inserted without that step, so it has to stay free of single quotes.
        Dim SafeDualStaffingText As String = gvDualStaffingText.Replace("'", "''")
        ' A failed count also returns 0, which leads to an insert attempt.
        If CountRecords("tblShiftSystems WHERE ShiftName='" & SafeDualStaffingText & "'") = 0 Then
            If Not ExecuteSql("INSERT INTO tblShiftSystems (ShiftName,ShiftComment) VALUES ('" & _
                                  SafeDualStaffingText & "','" & ShiftComment & "')") Then
                Return False
            End If
        End If

        If Not gvCompatOldShiftSystems Then
            Dim theNewDualStaffId As Integer = dualStaffedShiftNo()

            ' Checked as a whole: if any element exists for this shift, none of the seven is
            ' added.
            If CountRecords("tblShiftSystemElements WHERE ShiftId=" & theNewDualStaffId) = 0 Then

                ' Seven elements, Sunday to Saturday, each covering 00:00:00 to 23:59:59 with zero
                ' reaction time, make the shift available all day, every day.
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Sunday")) Then
                    Return False
                End If
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Monday")) Then
                    Return False
                End If
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Tuesday")) Then
                    Return False
                End If
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Wednesday")) Then
                    Return False
                End If
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Thursday")) Then
                    Return False
                End If
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Friday")) Then
                    Return False
                End If
                If Not ExecuteSql(String.Format("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek) VALUES ( 0.0, {0}, '00:00:00', '23:59:59', '{1}')", theNewDualStaffId, "Saturday")) Then
                    Return False
                End If

            End If
        End If

        Return True
    End Function


End Module
