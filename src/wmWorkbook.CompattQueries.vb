' Query helpers for wmWorkbook that read the SQLite table tblCompAtt and a few other tables.
' _getCompattRecord fetches one record for a workbook, scope type, target and optional scope, and
' returns it through ByRef parameters. When that record is missing, _getCompattAltertiveRecord
' looks up the appliance's station, class and shift, picks another appliance in the same workbook
' through _getCompAttAlternativeAppliance and _getSqliteString, and reruns the record lookup with
' that appliance as scope. The query methods all reuse the caller's SQLiteCommand by overwriting
' its CommandText, so each reader is closed before the next query runs. The lookup methods swallow
' exceptions, while the list and count helpers let them propagate.
Imports System.Text
Imports Talbenor.SIS.GisLink
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Linq


Partial Public Class wmWorkbook

    ''' <summary>
    ''' Builds the query text with values written straight in, and reads only the first row the
    ''' query yields. The outputs keep their sentinel values when there is no row, when a column is
    ''' NULL, or when the query throws.
    ''' </summary>
    Private Sub _getCompattRecord(sqlCommand As SQLiteCommand, tgt As attendanceTarget, workBookId As Integer, scopeType As String, scope As String,
                                  ByRef recordScope As String, ByRef recordTargetValue As Double, ByRef recordNumCallouts As Integer, ByRef recordInTarget As Integer, ByRef recordTargetIsRelative As Boolean,
                                  ByRef recordMean As Double)
        'get record from db for given settings - returns first match
        recordScope = ""
        ' Sentinel defaults: -1 for the target, callout and in-target values, and -999 for the
        ' mean.
        recordTargetValue = -1
        recordNumCallouts = -1
        recordInTarget = -1
        recordTargetIsRelative = False
        recordMean = -999
        Dim reader As SQLiteDataReader = Nothing
        ' Single quotes are doubled so names containing an apostrophe still form valid SQL. A
        ' Nothing scopeType or target name is treated as an empty string. workBookId is an
        ' Integer, so it needs no escaping.
        Dim sb As New StringBuilder(String.Format("SELECT Scope, TargetValue, NumCallouts, InTarget, TargetType, Mean FROM tblCompAtt WHERE workBookId={0} AND ScopeType='{1}' AND TargetName='{2}'", workBookId, If(scopeType, "").Replace("'", "''"), If(tgt.Name, "").Replace("'", "''")))
        ' A position of 0 or below adds no position filter, so any position matches. For example,
        ' targets from _addTargetCategoriesToList have position 0, and those from
        ' _addTargetsToList have -1 when the stored position is NULL.
        If tgt.Position > 0 Then
            sb.Append(String.Format(" AND TargetPosition={0}", tgt.Position))
        End If
        ' A blank or Nothing scope drops the Scope filter, so the first row for any scope is
        ' returned.
        If Not String.IsNullOrWhiteSpace(scope) Then
            sb.Append(String.Format(" AND Scope='{0}'", scope.Replace("'", "''")))
        End If
        Try
            sqlCommand.CommandText = sb.ToString
            reader = sqlCommand.ExecuteReader
            If reader.HasRows Then
                reader.Read()
                If Not reader.IsDBNull(0) Then
                    recordScope = reader.GetString(0)
                End If
                If Not reader.IsDBNull(1) Then
                    recordTargetValue = reader.GetDouble(1)
                End If
                If Not reader.IsDBNull(2) Then
                    recordNumCallouts = reader.GetInt32(2)
                End If
                If Not reader.IsDBNull(3) Then
                    recordInTarget = reader.GetInt32(3)
                End If
                If Not reader.IsDBNull(4) Then
                    ' This is an exact, case-sensitive comparison: any other TargetType text gives
                    ' False.
                    recordTargetIsRelative = (reader.GetString(4) = "Relative")
                End If
                If Not reader.IsDBNull(5) Then
                    recordMean = reader.GetDouble(5)
                End If
            End If
        Catch ex As Exception
            'well worth a try
        End Try
        ' The close happens after the Try so the reader is also closed after an exception. An open
        ' reader would block the next query on the same command.
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' Resets the outputs to the same sentinels as _getCompattRecord. If the appliance details or
    ''' an alternative appliance cannot be found, the outputs stay at those sentinels.
    ''' </summary>
    Private Sub _getCompattAltertiveRecord(sqlCommand As SQLiteCommand, tgt As attendanceTarget, workBookId As Integer, scopeType As String, scope As String,
                                         ByRef recordScope As String, ByRef recordTargetValue As Double, ByRef recordNumCallouts As Integer, ByRef recordInTarget As Integer, ByRef recordTargetIsRelative As Boolean,
                                         ByRef recordMean As Double)

        recordScope = ""
        recordTargetValue = -1
        recordNumCallouts = -1
        recordInTarget = -1
        recordTargetIsRelative = False
        recordMean = -999

        Dim ApplianceNumber As Integer = -1
        Dim ApplianceStation As String = ""
        Dim ApplianceClass As String = ""
        Dim ApplianceShift As String = ""
        Dim ApplianceHistoric As String = ""

        ' The details lookup matches on scope alone, across all workbooks.
        If _getCompattApplianceDetails(sqlCommand, scope, ApplianceNumber, ApplianceStation, ApplianceClass, ApplianceShift, ApplianceHistoric) Then
            Dim AlternativeAppliance As String = _getCompAttAlternativeAppliance(sqlCommand, workBookId, ApplianceStation, ApplianceClass, ApplianceShift)

            ' An empty string from _getCompAttAlternativeAppliance means no alternative was found.
            If AlternativeAppliance <> "" Then
                'if an alternative appliance was found, get the record for that appliance
                _getCompattRecord(sqlCommand, tgt, workBookId, scopeType, AlternativeAppliance, recordScope, recordTargetValue, recordNumCallouts, recordInTarget, recordTargetIsRelative, recordMean)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any matching APPLIANCE row exists, even if all five columns are NULL and
    ''' the outputs keep their defaults. Returns False when there is no row or the query fails.
    ''' </summary>
    Private Function _getCompattApplianceDetails(sqlCommand As SQLiteCommand, scope As String, ByRef ApplianceNumber As Integer, ByRef ApplianceStation As String, ByRef ApplianceClass As String, ByRef ApplianceShift As String, ByRef ApplianceHistoric As String) As Boolean

        Dim ReturnValue As Boolean = False
        ApplianceNumber = -1
        ApplianceStation = ""
        ApplianceClass = ""
        ApplianceShift = ""
        ApplianceHistoric = ""
        Dim reader As SQLiteDataReader = Nothing

        Try
            sqlCommand.CommandText = String.Format("SELECT ApplianceNumber, ApplianceStation, ApplianceClass, ApplianceShift, ApplianceHistoric FROM tblCompAtt WHERE ScopeType='APPLIANCE' AND Scope='{0}' LIMIT 1", scope.Replace("'", "''"))
            reader = sqlCommand.ExecuteReader()
            If reader.HasRows Then
                reader.Read()
                If Not reader.IsDBNull(0) Then
                    ApplianceNumber = reader.GetInt32(0)
                End If
                If Not reader.IsDBNull(1) Then
                    ApplianceStation = reader.GetString(1)
                End If
                If Not reader.IsDBNull(2) Then
                    ApplianceClass = reader.GetString(2)
                End If
                If Not reader.IsDBNull(3) Then
                    ApplianceShift = reader.GetString(3)
                End If
                If Not reader.IsDBNull(4) Then
                    ApplianceHistoric = reader.GetString(4)
                End If
                ReturnValue = True
            End If
        Catch ex As Exception
            'well worth a try
        End Try
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            reader.Close()
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Tries two stages. First it looks for an appliance with the same station, class and shift. If
    ''' that finds nothing, it retries with only station and class. Both stages compare the values
    ''' upper-cased, and both skip any scope that also appears in a workbookId 0 row.
    ''' </summary>
    Private Function _getCompAttAlternativeAppliance(sqlCommand As SQLiteCommand, workBookId As Integer, ApplianceStation As String, ApplianceClass As String, ApplianceShift As String) As String

        Dim ReturnValue As String = ""
        Dim foundScope As String = ""

        'try finding an appliance from the same station matching the class and the shift
        If Not String.IsNullOrWhiteSpace(ApplianceShift) Then
            ' The NOT IN subquery excludes any scope that also has a row with workbookId 0.
            Dim SQL As String = String.Format("SELECT Scope FROM tblCompAtt WHERE ScopeType='APPLIANCE' AND workBookId={0} AND ApplianceStation='{1}' AND ApplianceClass='{2}' AND ApplianceShift='{3}' AND Scope NOT IN (Select Scope FROM tblCompAtt WHERE workBookId=0)", workBookId, ApplianceStation.ToUpper.Replace("'", "''"), ApplianceClass.ToUpper.Replace("'", "''"), ApplianceShift.ToUpper.Replace("'", "''"))
            foundScope = _getSqliteString(sqlCommand, SQL)
        End If

        ' Also reached when the first stage ran but matched nothing, or when its query failed,
        ' because _getSqliteString returns empty in both cases.
        If foundScope = "" Then
            'try again another appliance from the same station matching the class
            Dim SQL As String = String.Format("SELECT Scope FROM tblCompAtt WHERE ScopeType='APPLIANCE' AND workBookId={0} AND ApplianceStation='{1}' AND ApplianceClass='{2}' AND Scope NOT IN (Select Scope FROM tblCompAtt WHERE workBookId=0)", workBookId, ApplianceStation.ToUpper.Replace("'", "''"), ApplianceClass.ToUpper.Replace("'", "''"))
            foundScope = _getSqliteString(sqlCommand, SQL)
        End If

        ' Empty means neither stage found a match.
        If foundScope <> "" Then ReturnValue = foundScope

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Shared single-value reader used by the alternative-appliance search. It returns an empty
    ''' string for no row, a NULL value, or any exception.
    ''' </summary>
    Private Function _getSqliteString(sqlCommand As SQLiteCommand, sqlStatement As String) As String
        'sets the command text to the given sql statement and executes the reader returning the value in the first column of the first row
        'if neither the column or rows exist the returned value is blank
        Dim returnValue As String = ""

        Dim SQL As String = sqlStatement
        ' The upper-cased check also recognises a trailing " limit 1" in lower case. For example,
        ' "SELECT Scope FROM t" becomes "SELECT Scope FROM t LIMIT 1".
        If Not SQL.ToUpper.EndsWith(" LIMIT 1") Then SQL = sqlStatement & " LIMIT 1"
        Dim reader As SQLiteDataReader = Nothing

        Try
            sqlCommand.CommandText = SQL
            reader = sqlCommand.ExecuteReader
            If reader.HasRows Then
                reader.Read()
                If Not reader.IsDBNull(0) Then returnValue = reader.GetString(0)
            End If
        Catch ex As Exception
            'well worth a try
        End Try
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then reader.Close()

        Return returnValue
    End Function

    ''' <summary>
    ''' Valid indexes are 0 to 7. Indexes 0 to 6 run Sunday to Saturday, and 7 is the composite
    ''' sheet. For example, 3 gives "Wednesday" and 8 throws.
    ''' </summary>
    Private Function _daySheetName(index As Integer) As String
        If index < 0 Or index > 7 Then Throw New ApplicationException("Sheet number out of range : _daySheetName")
        Dim calendarNames() As String = {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Composite"}
        Return calendarNames(index)
    End Function

    Private Function _daySheetNameShort(index As Integer) As String
        ' Same range as _daySheetName. For example, 4 gives "Thur" and 7 gives "Comp".
        If index < 0 Or index > 7 Then Throw New ApplicationException("Sheet number out of range : _daySheetName")
        Dim calendarNames() As String = {"Sun", "Mon", "Tues", "Wed", "Thur", "Fri", "Sat", "Comp"}
        Return calendarNames(index)
    End Function

    ''' <summary>
    ''' Exceptions are not caught here, so a failed query or read propagates to the caller.
    ''' </summary>
    Private Sub _addTargetsToList(sqlCommand As SQLiteCommand, workbookId As Integer, addToList As List(Of attendanceTarget), ifNotInList As List(Of attendanceTarget))
        'Add the targets found in the given workbookId to the list of targets
        'Populate the name and position prior to checking against exclusion list
        'If the given exclusion list is not empty then exclude those targets matching on name and position (-1 when no position)
        'queries tblCompatt using given workBookId and compares each distinct targetname to exclusion list
        'adds unique name/postion combinations not found in the exclusion list to the master list 
        sqlCommand.CommandText = String.Format("SELECT distinct targetname, targetPosition from tblCompatt where workbookid = {0}", workbookId)
        Dim reader As SQLiteDataReader = sqlCommand.ExecuteReader()
        If reader.HasRows Then
            While reader.Read()
                Dim tgtName As String = reader.GetString(0)
                ' A NULL position becomes -1. _getCompattRecord then applies no position filter
                ' for this target.
                Dim tgtPos As Integer = -1
                If Not reader.IsDBNull(1) Then
                    tgtPos = reader.GetInt32(1)
                End If
                Dim tgt As attendanceTarget = New attendanceTarget(tgtName, tgtPos)
                ' A Nothing exclusion list means no exclusion. Both Contains checks rely on
                ' attendanceTarget equality, which keeps duplicates out of addToList.
                If IsNothing(ifNotInList) OrElse Not ifNotInList.Contains(tgt) Then
                    If Not addToList.Contains(tgt) Then
                        addToList.Add(tgt)
                    End If
                End If
            End While
        End If
        reader.Close()
    End Sub

    ''' <summary>
    ''' The table name is inserted into the SQL exactly as given. Every target gets position 0, so
    ''' these entries can differ from the -1 or stored positions that _addTargetsToList produces for
    ''' the same name.
    ''' </summary>
    Private Sub _addTargetCategoriesToList(sqlCommand As SQLiteCommand, TableName As String, workbookId As Integer, addToList As List(Of attendanceTarget), ifNotInList As List(Of attendanceTarget))
        'Add the targets found in the given workbookId to the list of targets
        'Populate the name and position - set positions to zero
        'If the given exclusion list is not empty then exclude those targets that match on name and position
        'queries the given table using given workBookId and compares each distinct targetname to exclusion list
        'adds unique name/postion combinations not found in the exclusion list to the master list 
        sqlCommand.CommandText = String.Format("SELECT distinct targetname from {0} where workbookid = {1}", TableName, workbookId)
        Dim reader As SQLiteDataReader = sqlCommand.ExecuteReader()
        If reader.HasRows Then
            While reader.Read()
                Dim tgtName As String = reader.GetString(0)
                Dim tgtPos As Integer = 0
                Dim tgt As attendanceTarget = New attendanceTarget(tgtName, tgtPos)
                If IsNothing(ifNotInList) OrElse Not ifNotInList.Contains(tgt) Then
                    If Not addToList.Contains(tgt) Then
                        addToList.Add(tgt)
                    End If
                End If
            End While
        End If
        reader.Close()
    End Sub

    ''' <summary>
    ''' The caller supplies the table name and any WHERE clause as one string, for example
    ''' "tblCompAtt WHERE workbookId = 3". COUNT(*) always returns exactly one row, so Read needs no
    ''' check.
    ''' </summary>
    Private Function CountRecordsInSqlite(sqlCommand As SQLiteCommand, tableAndWhereClause As String) As Integer
        Dim returnValue As Integer = 0
        sqlCommand.CommandText = "SELECT COUNT (*) FROM " & tableAndWhereClause
        Dim reader As SQLiteDataReader = sqlCommand.ExecuteReader()
        reader.Read()
        returnValue = reader.GetInt32(0)
        reader.Close()
        Return returnValue
    End Function

    ''' <summary>
    ''' Collects the first column of every row, in the order the reader returns them. The result is
    ''' an empty list when there are no rows. Exceptions propagate to the caller.
    ''' </summary>
    Private Function PopulateListFromSqliteColumn(sqlCommand As SQLiteCommand, sqlStatement As String) As List(Of String)
        Dim returnValue As New List(Of String)
        sqlCommand.CommandText = sqlStatement
        Dim reader As SQLiteDataReader = sqlCommand.ExecuteReader()
        If reader.HasRows Then
            While reader.Read
                returnValue.Add(reader.GetString(0))
            End While
        End If
        reader.Close()

        Return returnValue
    End Function


End Class
