Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Runtime.InteropServices

Imports System.Data.SQLite
Imports System.Text

Partial Public Class wmWorkbook
    '--------------------------------------------------------------------------------
    ' Compare this workbook with a list of others
    '--------------------------------------------------------------------------------
    Public Function Compare(ByVal scenarios As List(Of wmWorkbook), ByVal outputFile As String) As Boolean
        Dim res As Boolean = True
        '
        ' Make sure there are scenarios to compare with
        '
        If scenarios.Count = 0 Then
            _errorMessage = "No scenarios to compare with"
            Return False
        End If
        '
        ' Make sure all scenarios to be compared are the same type
        '
        For Each sc As wmWorkbook In scenarios
            If sc.workbookType <> Me._workbookType Then
                _errorMessage = "Trying to compare different types of workbook"
                Return False
            End If
        Next
        '
        ' Make sure output file doesn't exist
        '
        If File.Exists(outputFile) Then
            Try
                File.Delete(outputFile)
            Catch ex As Exception
                _errorMessage = ex.Message
                Return False
            End Try
        End If
        '
        ' Set status message
        '
        If Not IsNothing(Me._formCallingMe) Then
            _formCallingMe.setStatus("Comparing workbooks...")
        End If
        '
        ' Build the schema for the temporary SQLite database
        '
        Dim SQL As New List(Of String)
        ' An unknown type returns before any database file is created.
        Select Case workbookType
            Case = wmWorkbookType.AnalysisAttendanceByTargets
                SQL.Add("CREATE TABLE tblCompAtt (rowNo INTEGER, " & _
                            "workBookId INTEGER, " & _
                            "Scope TEXT, " & _
                            "ScopeType TEXT, " & _
                            "ApplianceNumber INTEGER, " & _
                            "ApplianceStation TEXT, " & _
                            "ApplianceClass TEXT, " & _
                            "ApplianceShift TEXT, " & _
                            "ApplianceHistoric TEXT, " & _
                            "TargetName TEXT, " & _
                            "TargetPosition INTEGER, " & _
                            "TargetValue DOUBLE, " & _
                            "NumCallouts INTEGER, " & _
                            "InTarget INTEGER, " & _
                            "TargetType TEXT, " & _
                            "Mean DOUBLE, " & _
                                    "PRIMARY KEY (RowNo, workBookId));"
                            )
                ' Index names follow table_column_idx, e.g. tblCompAtt_Scope_idx.
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "workBookId"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "Scope"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "ScopeType"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "ApplianceNumber"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "ApplianceStation"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "ApplianceClass"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "ApplianceShift"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAtt", "TargetName"))
                '
                ' Populate various database Lists to speed up analysis
                '
                _getDatabaseLists()

            Case = wmWorkbookType.UtilisationByStation
                SQL.Add("CREATE TABLE tblCompUus (workBookId INTEGER, " &
                                                    "dayName TEXT, " &
                                                    "stationName TEXT, " &
                                                    "hourNumber INTEGER, " &
                                                    "hourValue INTEGER, " &
                                                    "PRIMARY KEY (workBookId, dayName, stationName, hourNumber));"
                                                )
                SQL.Add("CREATE TABLE tblStations (Id INTEGER PRIMARY KEY, stationName TEXT, inBaseCase TEXT);")
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompUus", "workBookId"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompUus", "dayName"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompUus", "stationName"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompUus", "hourNumber"))
                ' The unique index rejects a second tblStations row with the same station name.
                SQL.Add(String.Format("CREATE UNIQUE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblStations", "stationName"))


            Case = wmWorkbookType.AnalysisAttendanceByCoalescedTargets
                SQL.Add("CREATE TABLE tblCompAttCoalesced (rowNo INTEGER, " &
                            "workBookId INTEGER, " &
                            "TargetName TEXT, " &
                            "NumIncidents INTEGER, " &
                            "InTarget INTEGER, " &
                                "PRIMARY KEY (RowNo, workBookId));"
                            )
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAttCoalesced", "workBookId"))
                SQL.Add(String.Format("CREATE INDEX {0}_{1}_idx ON {0} ({1} ASC)", "tblCompAttCoalesced", "TargetName"))


            Case Else
                _errorMessage = "No database schema defined for this type of comparison"
                Return False
        End Select
        '
        ' Create timestamped filename in the application data directory, with a random suffix so
        ' that comparisons started in the same second each get their own file
        '
        _databaseName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), gvAppFolder)
        Directory.CreateDirectory(_databaseName)
        _databaseName = Path.Combine(_databaseName, "compWorkFile" & GetViewNumber() & ".sqlite")
        '
        ' Connect to database
        '
        Dim sqlConString As String = SqliteConString(_databaseName)
        Dim Connection As New System.Data.SQLite.SQLiteConnection()
        Connection.ConnectionString = sqlConString
        Dim Command As System.Data.SQLite.SQLiteCommand = Nothing
        Try
            Connection.Open()
            Command = Connection.CreateCommand

            '
            ' Run initialisation SQL against database
            '
            For Each s As String In SQL
                ' Blank statements are skipped rather than sent to SQLite.
                If Not String.IsNullOrWhiteSpace(s) Then
                    Command.CommandText = s
                    Command.ExecuteNonQuery()
                End If
            Next

        Catch ex As Exception
            ' This failure is reported by message box, and _errorMessage is not set.
            If Not IsNothing(Command) Then Command.Dispose()
            Connection.Dispose()
            Try
                File.Delete(_databaseName)
            Catch
            End Try
            topMostMsgBox("SQLite error encountered: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            Return False
        End Try

        '
        ' Load base case
        '
        Try
        Dim scenarioNo As Integer = 0
        ' The base case is always workbook 0, and scenarios are numbered 1..n in list order. The
        ' readers treat Id 0 as the base case.
        If Me.loadWorkBook(Me, sqlConString, scenarioNo) = True Then
            '
            ' Now load comparison books
            '
            For Each sc As wmWorkbook In scenarios
                scenarioNo += 1
                ' A failing scenario does not stop the others. _errorMessage names the last one
                ' that failed.
                If Me.loadWorkBook(sc, sqlConString, scenarioNo) = False Then
                    _errorMessage = String.Format("Failure to load scenario {0}", scenarioNo)
                    res = False
                End If
            Next
            If res = True Then
                '
                ' Update status bar
                '
                If Not IsNothing(Me._formCallingMe) Then
                    _formCallingMe.setStatus("Comparing workbooks...")
                End If
                '
                ' Now perform comparison with base sheet for given workbook type
                '
                Select Case workbookType
                    Case = wmWorkbookType.AnalysisAttendanceByTargets
                        _compareAttendanceTargets(Command, scenarios, outputFile)
                    Case = wmWorkbookType.UtilisationByStation
                        _compareUus(Command, scenarios, outputFile)
                    Case = wmWorkbookType.AnalysisAttendanceByCoalescedTargets
                        _compareAttendanceTargetsCoalesced(Command, scenarios, outputFile)

                    Case Else
                        _errorMessage = "No comparison algorithm defined for this type of comparison"
                        res = False
                End Select
            End If
        Else
            _errorMessage = "Failure to load base case"
            res = False
        End If

        '
        Finally
        ' Clean up
        '
        _clearDatabaseLists()

        Command.Dispose()
        Command = Nothing

        Connection.Close()
        Connection.Dispose()
        '
        ' Delete temporary database
        '
        Try
            ' Option on form to keep SQLite database for debugging purposes
            If Not IsNothing(Me._formCallingMe) Then
                ' When the form asks to retain the database, the file is kept and _databaseName
                ' still points at it.
                If Not Me._formCallingMe.retainDatabase Then
                    File.Delete(Me._databaseName)
                    _databaseName = Nothing
                End If
            Else
                File.Delete(Me._databaseName)
                _databaseName = Nothing
            End If
        Catch ex As Exception

        End Try
        End Try
        '
        ' Update status bar
        '
        If Not IsNothing(Me._formCallingMe) Then
            _formCallingMe.setStatus(Nothing)
        End If
        '
        '
        Return res
    End Function

    '--------------------------------------------------------------------------------
    ' Load a workbook into the SQLite database
    '--------------------------------------------------------------------------------
    Private Function loadWorkBook(ByVal wb As wmWorkbook, ByVal sqlConString As String, ByVal workBookId As Integer) As Boolean
        '
        ' Update status bar
        '
        If Not IsNothing(Me._formCallingMe) Then
            If workBookId = 0 Then
                _formCallingMe.setStatus("Loading base case...")
            Else
                _formCallingMe.setStatus(String.Format("Loading scenario {0}...", workBookId))
            End If
        End If
        '
        Dim res As Boolean = True
        '
        ' Load workbook
        '
        Dim xlApp As New Excel.Application
        ' Opened read-only without updating links, so the source workbook is never changed or
        ' saved.
        Dim xlWb As Excel.Workbook = Nothing
        Try
        xlWb = xlApp.Workbooks.Open(wb.fileLocation, UpdateLinks:=False, ReadOnly:=True)
        '
        ' Call relevant data import function
        '
        Select Case wb._workbookType
            Case = wmWorkbookType.AnalysisAttendanceByTargets
                res = _readAttendance(xlWb, sqlConString, workBookId)
            Case = wmWorkbookType.UtilisationByStation
                res = _readUus(xlWb, sqlConString, workBookId)
            Case = wmWorkbookType.AnalysisAttendanceByCoalescedTargets
                res = _readAttendanceCoalesced(xlWb, sqlConString, workBookId)

            Case Else
                res = False
        End Select
        '
        Finally
        ' Close workbook without trying to save changes
        '
        If Not IsNothing(xlWb) Then xlWb.Close(SaveChanges:=False)
        '
        ' Quit Excel application
        '
        xlApp.Quit()
        ' Collect, wait for finalizers, then collect again, so the COM wrappers for the workbook,
        ' sheets and ranges used by the readers are released and the Excel process can exit. The
        ' workbook must be closed and Excel quit before this.
        If Marshal.IsComObject(xlApp) Then Marshal.FinalReleaseComObject(xlApp)
        xlApp = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        End Try
        '
        '
        '
        If Not IsNothing(Me._formCallingMe) Then
            _formCallingMe.setStatus(Nothing)
        End If
        Return res
    End Function

    '--------------------------------------------------------------------------------
    ' Add values to a command as numbered parameters @p0, @p1, ...
    '--------------------------------------------------------------------------------
    Private Sub _addSqlParameters(ByVal sqlCommand As SQLiteCommand, ByVal ParamArray values() As Object)
        ' Command is reused for every insert, so earlier @p values must be removed. Anything added
        ' after this call, such as @p15, has to come after it.
        sqlCommand.Parameters.Clear()
        For index As Integer = 0 To values.Length - 1
            ' Empty cells arrive as Nothing and are stored as empty text rather than NULL.
            If IsNothing(values(index)) Then values(index) = ""
            sqlCommand.Parameters.AddWithValue("@p" & index, values(index))
        Next
    End Sub

    '--------------------------------------------------------------------------------
    ' Extract relevant worksheets and create SQL 
    '     insert commands and execute
    '--------------------------------------------------------------------------------
    Private Function _readAttendance(ByVal xlwb As Excel.Workbook, ByVal sqlConString As String, ByVal workBookId As Integer) As Boolean
        '
        '
        '
        Dim res As Boolean = True
        ' 
        If workBookId = 0 Then _baseCaseAttendanceTargets = New List(Of attendanceTarget)
        ' Created once and kept across workbooks, unlike the target list.
        If IsNothing(_scopesNotInWmdb) Then _scopesNotInWmdb = New List(Of String)
        '
        ' Connect to database
        '
        Dim Connection As New SQLiteConnection()
        Connection.ConnectionString = sqlConString
        Try
            Connection.Open()
        Catch ex As Exception
            MsgBox("SQLite error encountered: " & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Return False
        End Try
        Dim Command As SQLiteCommand = Connection.CreateCommand()
        SetSqlitePragmas(Command)
        '
        ' Read data from sheet 2 (analysis attendance by target)
        '
        Dim myws As Excel.Worksheet = xlwb.Worksheets(2)
        Dim myRange As Excel.Range = myws.UsedRange
        '
        ' Read data from file
        '
        If myRange.Rows.Count > 1 Then
            '
            ' Loop through rows taking all rows contining data
            '
            For row As Integer = 2 To myRange.Rows.Count

                ' VB array bounds are inclusive, so this holds Columns.Count + 1 slots; the last
                ' one is always Nothing. Indexes 2, 3, 4 and 5 below, and 7 when stats columns
                ' are expected, need that many used columns or they throw.
                Dim rowValue(myRange.Columns.Count) As String
                For column As Integer = 1 To myRange.Columns.Count
                    rowValue(column - 1) = myws.Cells(row, column).value2
                Next

                ' Rows with an empty first column (no scope) are skipped.
                If Not String.IsNullOrEmpty(rowValue(0)) Then
                    Dim appNo As String = Nothing
                    Dim appStation As String = Nothing
                    Dim appClass As String = Nothing
                    Dim appShift As String = Nothing
                    Dim appHistoric As String = Nothing
                    ' appNo is a String handed to an Integer ByRef parameter, so VB converts it on
                    ' the way in and out. It comes back as digit text, "-1" unless a modelled
                    ' appliance number was decoded.
                    Dim scopeType As String = _determineScopeType(rowValue(0), appNo, appStation, appClass, appShift, appHistoric)
                    '
                    ' Create SQL to update scope row if there is one
                    '
                    Dim sqlCreate As String = Nothing
                    '
                    ' Chech to see whether row contains data to work with, test column 3 to see whether target present
                    '
                    If String.IsNullOrWhiteSpace(rowValue(2)) Then
                        '
                        ' No target specified (or InTarget column specified)
                        ' ... simply update num callouts
                        '
                        If String.IsNullOrWhiteSpace(rowValue(5)) Then
                            rowValue(1) = "No target"
                            sqlCreate = _
                                "INSERT INTO tblCompAtt (rowNo, workBookId, Scope, ScopeType, TargetName, NumCallouts, ApplianceNumber, ApplianceStation, ApplianceClass, ApplianceShift, ApplianceHistoric) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)"
                            _addSqlParameters(Command, row, workBookId, rowValue(0), scopeType, rowValue(1), rowValue(4), appNo, appStation, appClass, appShift, appHistoric)
                        Else
                            rowValue(1) = "Total"
                            ' If we get further than this then there is data for all the other columns, we therefore simply add the SQL for these
                            sqlCreate = _
                              "INSERT INTO tblCompAtt (rowNo, workBookId, Scope, ScopeType, TargetName, NumCallouts, InTarget, ApplianceNumber, ApplianceStation, ApplianceClass, ApplianceShift, ApplianceHistoric) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)"
                            _addSqlParameters(Command, row, workBookId, rowValue(0), scopeType, rowValue(1), rowValue(4), rowValue(5), appNo, appStation, appClass, appShift, appHistoric)
                        End If
                    Else
                        '
                        ' Determine whether target is absolute or relative and set column value as necessary
                        '
                        Dim targetType As String = "Absolute"
                        ' A leading "R" marks a relative target and is stripped, so "R5" is stored
                        ' as TargetValue "5" with TargetType "Relative".
                        If rowValue(3).StartsWith("R") Then
                            targetType = "Relative"
                            rowValue(3) = rowValue(3).Substring(1, rowValue(3).Length - 1)
                        End If
                        '
                        ' If we get further than this then there is data for all the other columns, we therefore simply add the SQL for these
                        '
                        Dim sb As New StringBuilder
                        sb.Append(
                            "INSERT INTO tblCompAtt (rowNo, workBookId, Scope, ScopeType, TargetName, NumCallouts, InTarget, TargetPosition, TargetValue, ApplianceNumber, ApplianceStation, ApplianceClass, ApplianceShift, ApplianceHistoric, TargetType")
                        '
                        ' Add column name and value if we are expecting one
                        '
                        If _hasStatsColumns AndAlso Not String.IsNullOrEmpty(rowValue(7)) Then
                            sb.Append(", Mean")
                        End If
                        '
                        ' Populate other column values
                        '
                        sb.Append(
                            ") VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14")
                        ' Order must match the column list: column 3 (rowValue(2)) goes to
                        ' TargetPosition and column 4 (rowValue(3)) goes to TargetValue.
                        _addSqlParameters(Command, row, workBookId, rowValue(0), scopeType, rowValue(1), rowValue(4), rowValue(5), rowValue(2), rowValue(3), appNo, appStation, appClass, appShift, appHistoric, targetType)

                        If _hasStatsColumns AndAlso Not String.IsNullOrEmpty(rowValue(7)) Then
                            sb.Append(", @p15")
                            ' @p15 is added after _addSqlParameters, which clears the collection.
                            ' Mean stays NULL when the workbook has no stats columns or the cell
                            ' is blank.
                            Command.Parameters.AddWithValue("@p15", rowValue(7))
                        End If

                        sb.AppendFormat(")")

                        sqlCreate = sb.ToString()

                    End If
                    Command.CommandText = sqlCreate
                    Try
                        Command.ExecuteNonQuery()
                        '
                        ' Update base case target list
                        '
                        If Not IsNothing(_baseCaseAttendanceTargets) Then
                            Dim t As Integer = -1
                            ' -1 marks a row with no target position. A non-integer such as "12.5"
                            ' makes Integer.Parse throw after the row is already inserted, so the
                            ' load reports failure.
                            If Not String.IsNullOrWhiteSpace(rowValue(2)) Then t = Integer.Parse(rowValue(2))
                            Dim at = New wmWorkbook.attendanceTarget(rowValue(1), t)
                            If Not _baseCaseAttendanceTargets.Contains(at) Then
                                _baseCaseAttendanceTargets.Add(at)
                            End If
                        End If
                    Catch ex As Exception
                        '
                        ' Error cerating SQL
                        ' Note the error message and return with error
                        '
                        _errorMessage = ex.Message
                        ' The loop carries on with later rows. Only the last error message
                        ' survives.
                        res = False
                    End Try
                    '
                    ' Keep track of scopes that dont exist within WMDB
                    '
                    If scopeType = "NOT IN WM DB" Then
                        ' Scopes are collected across all workbooks without duplicates, in their
                        ' sheet spelling rather than upper-cased.
                        If Not _scopesNotInWmdb.Contains(rowValue(0)) Then _scopesNotInWmdb.Add(rowValue(0))
                    End If

                End If

            Next

        End If
        '
        ' Close database
        '
        If Not IsNothing(Command) Then
            Command.Dispose()
        End If
        Connection.Close()
        Connection.Dispose()
        Return res
    End Function

    '--------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    Private Function _readAttendanceCoalesced(ByVal xlwb As Excel.Workbook, ByVal sqlConString As String, ByVal workBookId As Integer) As Boolean
        '
        '
        '
        Dim res As Boolean = True
        '
        If workBookId = 0 Then _baseCaseAttendanceTargets = New List(Of attendanceTarget)
        If IsNothing(_scopesNotInWmdb) Then _scopesNotInWmdb = New List(Of String)
        '
        ' Connect to database
        '
        Dim Connection As New SQLiteConnection()
        Connection.ConnectionString = sqlConString
        Try
            Connection.Open()
        Catch ex As Exception
            MsgBox("SQLite error encountered: " & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Return False
        End Try
        Dim Command As SQLiteCommand = Connection.CreateCommand()
        SetSqlitePragmas(Command)
        '
        ' Read data from sheet 2 (analysis attendance by target)
        '
        Dim myws As Excel.Worksheet = xlwb.Worksheets(2)
        Dim myRange As Excel.Range = myws.UsedRange
        '
        ' Read data from file
        '
        If myRange.Rows.Count > 1 Then
            '
            ' Loop through rows taking all rows contining data
            '
            For row As Integer = 2 To myRange.Rows.Count

                Dim rowValue(myRange.Columns.Count) As String
                For column As Integer = 1 To myRange.Columns.Count
                    rowValue(column - 1) = myws.Cells(row, column).value2
                Next

                If Not String.IsNullOrEmpty(rowValue(0)) Then
                    Dim scopeType As String = Nothing
                    ' Only "BRIGADE", in any case, is recognised; every other scope is recorded as
                    ' not in the WM database.
                    If rowValue(0).ToUpper() = "BRIGADE" Then
                        scopeType = "BRIGADE"
                    Else
                        scopeType = "NOT IN WM DB"
                    End If
                    '
                    ' Create SQL to update scope row if there is one
                    '
                    Dim sqlCreate As String = Nothing
                    '
                    ' Chech to see whether row contains data to work with, test column 4 to see whether in-target value present
                    '
                    If String.IsNullOrWhiteSpace(rowValue(3)) Then
                        '
                        ' No target specified (or InTarget column specified)
                        '
                        rowValue(1) = "No target"
                        sqlCreate = _
                            "INSERT INTO tblCompAttCoalesced (rowNo, workBookId, TargetName, NumIncidents) VALUES (@p0, @p1, @p2, @p3)"
                        _addSqlParameters(Command, row, workBookId, rowValue(1), rowValue(2))
                    Else
                        '
                        ' If we get further than this then there is data for all the other columns, we therefore simply add the SQL for these
                        '
                        sqlCreate = _
                            "INSERT INTO tblCompAttCoalesced (rowNo, workBookId, TargetName, NumIncidents, InTarget) VALUES (@p0, @p1, @p2, @p3, @p4)"
                        _addSqlParameters(Command, row, workBookId, rowValue(1), rowValue(2), rowValue(3))
                    End If
                    Command.CommandText = sqlCreate
                    Try
                        Command.ExecuteNonQuery()
                        '
                        ' Update base case target list
                        '
                        If Not IsNothing(_baseCaseAttendanceTargets) Then
                            ' Coalesced targets have no position, so 0 is used for every entry.
                            Dim at = New wmWorkbook.attendanceTarget(rowValue(1), 0)
                            If Not _baseCaseAttendanceTargets.Contains(at) Then
                                _baseCaseAttendanceTargets.Add(at)
                            End If
                        End If
                    Catch ex As Exception
                        '
                        ' Error cerating SQL
                        ' Note the error message and return with error
                        '
                        _errorMessage = ex.Message
                        res = False
                    End Try
                    '
                    ' Keep track of scopes that dont exist within WMDB
                    '
                    If scopeType = "NOT IN WM DB" Then
                        If Not _scopesNotInWmdb.Contains(rowValue(0)) Then _scopesNotInWmdb.Add(rowValue(0))
                    End If

                End If

            Next

        End If
        '
        ' Close database
        '
        If Not IsNothing(Command) Then
            Command.Dispose()
        End If
        Connection.Close()
        Connection.Dispose()
        Return res
    End Function

    '--------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    Private Function _readUus(ByVal xlwb As Excel.Workbook, ByVal sqlConString As String, ByVal workBookId As Integer) As Boolean
        Dim res As Boolean = True
        '
        ' Connect to database
        '
        Dim Connection As New SQLiteConnection()
        Connection.ConnectionString = sqlConString
        Try
            Connection.Open()
        Catch ex As Exception
            MsgBox("SQLite error encountered: " & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Return False
        End Try
        Dim Command As SQLiteCommand = Connection.CreateCommand()
        SetSqlitePragmas(Command)
        '
        ' List of stations in base case
        '
        ' -- for base case, includes all stations found in all sheets
        ' -- for other are just those not found in base case
        '
        Dim baseCaseStations As List(Of String) = Nothing
        Dim otherStations As New List(Of String)
        '
        ' If we are reading the base case input file, add station to list
        '
        If workBookId = 0 Then

            baseCaseStations = New List(Of String)
        Else
            '
            ' We are reading a subsequent reading file - check the existing stations
            ' from the base case so the lists can be populated accurateley
            '
            baseCaseStations = PopulateListFromSqliteColumn(Command, "SELECT stationName FROM tblStations WHERE InBaseCase='YES' ORDER BY Id")
        End If
        '
        ' Open Excel spreadsheet and extract data from each day in turn
        '
        For sheetNo As Integer = 2 To 9
            If Not _readUus_1(xlwb, Command, workBookId, sheetNo, baseCaseStations, otherStations) Then
                res = False
                Exit For
            End If
        Next
        '
        ' Cleanup - add any stations to the database that aren't present in all of the 
        ' UUs as the algorithm below relies on all stations being present on all days
        ' of the week
        ' (will clear up any Utilisation values AFTER the import has completed)
        '
        If workBookId = 0 Then
            For Each station As String In baseCaseStations
                Command.CommandText = "INSERT INTO tblStations (stationName, inBaseCase) VALUES (@p0, 'YES')"
                _addSqlParameters(Command, station)
                Command.ExecuteNonQuery()
            Next
        Else
            For Each station As String In otherStations
                Command.CommandText = "INSERT OR IGNORE INTO tblStations (stationName, inBaseCase) VALUES (@p0, 'NO')"
                _addSqlParameters(Command, station)
                Command.ExecuteNonQuery()
            Next

        End If
        '
        ' Close database
        '
        If Not IsNothing(Command) Then
            Command.Dispose()
        End If
        Connection.Close()
        Connection.Dispose()
        '
        Return res
    End Function

    '--------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------
    Private Function _readUus_1(ByVal xlwb As Excel.Workbook, ByVal sqlCommand As SQLiteCommand, ByVal workBookId As Integer, ByVal sheetNo As Integer, ByVal baseStations As List(Of String), ByVal otherStations As List(Of String)) As Boolean
        '
        If (sheetNo < 2) Or (sheetNo > 9) Then Throw New ApplicationException("Sheet number out of range : _readUus_1")
        '
        Dim res As Boolean = True
        Dim dayName As String = _daySheetName(sheetNo - 2)
        '
        ' Open worksheet
        '
        Dim myws As Excel.Worksheet = xlwb.Worksheets(sheetNo)
        Dim myRange As Excel.Range = myws.UsedRange
        '
        ' Determine station names
        '   Stations start on 3rd (or 2nd) row of spreadsheet
        '   Successive columns until next blank column determined
        '   Value of row 2 shws whether there is a station name in row 2 (or row 1 if row 2 is hour numbers)
        '
        Dim baseStationOffset As Integer = myRange.Columns.Count - 1

        ' If cell A2 is numeric, row 2 is the first hour and the station names are on row 1.
        ' Otherwise the names are on row 2 and hours run from row 3, e.g. offset 3 reads hours
        ' 0–23 from rows 3–26.
        Dim offset As Integer = 2
        If Not IsNumeric(myws.Cells(2, 1).value) Then
            offset = 3
        End If
        '
        ' Check there are enough rows on the spreadsheet to analyse
        '
        If myRange.Rows.Count < 25 Then
            _errorMessage = "Too few rows in worksheet"
            Return False
        End If
        '
        ' Read stations and build SQL
        '
        Try
            For column As Integer = 2 To baseStationOffset + 1
                Dim stationName As String = CStr(myws.Cells(offset - 1, column).value)
                '
                ' Set base case stations, or else stations from other cases not present in base cases
                '
                If workBookId = 0 Then
                    ' The base list keeps the order in which stations are first met across sheets,
                    ' which becomes their tblStations Id order.
                    If Not baseStations.Contains(stationName) Then
                        baseStations.Add(stationName)
                    End If
                Else
                    ' A scenario station is recorded once and only if the base case lacks it.
                    If (Not baseStations.Contains(stationName) AndAlso Not otherStations.Contains(stationName)) Then
                        otherStations.Add(stationName)
                    End If
                End If
                '
                For hour As Integer = 0 To 23
                    ' Assigning the cell value to an Integer rounds to nearest even, e.g. 2.5
                    ' becomes 2 and 3.5 becomes 4. An empty cell gives 0, and non-numeric text
                    ' throws, which fails the whole sheet.
                    Dim stationValue As Integer = myws.Cells(offset + hour, column).value
                    sqlCommand.CommandText = "INSERT INTO tblCompUus (workBookId, dayName, stationName, hourNumber, hourValue) VALUES(@p0, @p1, @p2, @p3, @p4)"
                    _addSqlParameters(sqlCommand, workBookId, dayName, stationName, hour, stationValue)
                    sqlCommand.ExecuteNonQuery()
                Next
            Next

        Catch ex As Exception
            res = False
            _errorMessage = ex.Message
        End Try
        '
        Return res
    End Function

    '--------------------------------------------------------------------------------
    ' Populate various database tables to speed up later analysis
    '--------------------------------------------------------------------------------
    Private Sub _getDatabaseLists()
        '
        ' Populate list of stations (bases) from the database
        '
        _listStations = PopulateListFromDatabase("SELECT BaseId FROM tblBases ORDER BY Len(BaseId) DESC", True)
        '
        ' Populate list of vehicle classes
        '
        _listVehicleClasses = PopulateListFromDatabase("SELECT VehicleClass FROM tblVehicleClasses WHERE VehicleClassPk > 0 ORDER BY Len(VehicleClass) DESC", True)
        '
        ' Populate list of shifts
        '
        _listShifts = PopulateListFromDatabase("SELECT ShiftName FROM tblShiftSystems ORDER BY Len(ShiftName) DESC", True)
        '
        ' Populate list of historic appliances
        '
        _listHistoricAppliances = PopulateListFromDatabase("SELECT VehicleId FROM tblAppliances ORDER BY Len(VehicleId) DESC", True)
    End Sub

    '--------------------------------------------------------------------------------
    ' Clear various database tables to free up memory
    '--------------------------------------------------------------------------------
    Private Sub _clearDatabaseLists()
        '
        ' List of stations (bases) from the database
        '
        If Not IsNothing(_listStations) Then _listStations.Clear()
        _listStations = Nothing
        '
        ' List of vehicle classes
        '
        If Not IsNothing(_listVehicleClasses) Then _listVehicleClasses.Clear()
        _listVehicleClasses = Nothing
        '
        ' List of shifts
        '
        If Not IsNothing(_listShifts) Then _listShifts.Clear()
        _listShifts = Nothing
        '
        ' List of historic appliances
        '
        If Not IsNothing(_listHistoricAppliances) Then _listHistoricAppliances.Clear()
        _listHistoricAppliances = Nothing
    End Sub

    '--------------------------------------------------------------------------------
    ' Determine scope type from scope value
    '--------------------------------------------------------------------------------
    Private Function _determineScopeType(ByVal ScopeValue As String, ByRef appNumber As Integer, ByRef appStation As String, ByRef appClass As String, ByRef appShift As String, ByRef applianceIsHistoric As String) As String
        '
        ' Set _default return values - these may be altered by
        ' procedure calls within this function
        '
        appNumber = -1
        appStation = ""
        appClass = ""
        appShift = ""
        applianceIsHistoric = ""
        '
        Dim res As String
        'Test to see if scope is a Brigade
        If ScopeValue.ToUpper() = "BRIGADE" Then
            res = "BRIGADE"
        Else
            ' Test to see if it is a station
            If _listStations.Contains(ScopeValue.ToUpper()) Then
                res = "STATION"
            Else
                ' Test to see if it is a vehicle class
                If _listVehicleClasses.Contains(ScopeValue.ToUpper()) Then
                    res = "VEHICLE CLASS"
                Else
                    ' Test to see if it is a historic appliance
                    If _listHistoricAppliances.Contains(ScopeValue.ToUpper()) Then
                        applianceIsHistoric = "HISTORIC"
                        ' The original spelling is passed, not the upper-cased one used for the
                        ' lookup.
                        _getApplianceHistoricDetails(ScopeValue, appStation, appClass)
                        res = "APPLIANCE"
                    Else
                        ' Test to see appliance model
                        If _decodeApplianceScope(ScopeValue, appNumber, appStation, appClass, appShift) Then
                            applianceIsHistoric = "MODEL"
                            res = "APPLIANCE"
                        Else
                            res = "NOT IN WM DB"
                        End If
                    End If
                End If
            End If
        End If
        '
        Return res
    End Function


End Class
