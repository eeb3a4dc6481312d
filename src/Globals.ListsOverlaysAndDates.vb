' Loads query results from a shared OleDb connection into lists, tests values against combo boxes,
' array lists and pipe-delimited strings, builds a database point overlay from a table's column
' schema, converts date/time strings to OLE Automation serial numbers or to one fixed text layout,
' lists the tables whose names start with tblMO_, and removes default workbook sheets. Every
' database method uses the module-level gvAccessCn connection. It creates the connection if
' needed, opens it with AccessConString only when it is closed, and leaves it open for later
' callers. The date methods all depend on gvDateFormatVariable and the gvDate*StartPos/gvDate*Len
' globals, so those must be set before any date string is parsed. GetPipeSeperatedList produces
' the "|a|b|" strings that IsValueInList searches.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports Talbenor.SIS.GisLink.Library
Imports Excel = Microsoft.Office.Interop.Excel


Partial Module Globals

    'RunMode is used when an underlying .gi subroutine is called 
    'from VBA, so subroutines know if they have to run in batch mode
    'or in an interactive ArcView session

    'strings and switches

#Region "Global variables used when grabbing current date/time from a string"
    '"GMS Integration"-style date time strings, but this can be changed
    'by the main Modeller to use any other variable representation
#End Region

    'Symbol to use for plotting point incidents

    'Bodge the co-ordinate reference system here so we don't have to open a plan

    'Run-time access to ADO recordsets using an ArrayList that mustn't be from a recordset
    Public Sub PopulateArrayListFromDatabase(ByVal al As ArrayList, ByVal SQL As String)

        ' The caller's list is emptied first, so a failed query leaves it empty rather than
        ' holding stale values.
        al.Clear()

        ' The shared connection is created on first use and opened only when closed. It is not
        ' closed on exit, so the next database call reuses it.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim Command As New OleDbCommand(SQL, gvAccessCn)

        Dim DbReader As OleDbDataReader

        'First thing is to execute the command
        Try
            ' If the command fails, a message box names the SQL and the method returns with the
            ' list still empty.
            DbReader = Command.ExecuteReader
        Catch ex As Exception
            MsgBox("Error executing " & SQL & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle & " / PopulateArrayListFromDatabase")
            Exit Sub
        End Try

        'Now put the results in an arraylist
        If DbReader.HasRows Then
            While DbReader.Read
                ' Only the first column is read and null values are skipped, so the list can be
                ' shorter than the row count. Each value is stored as its string form.
                If Not IsDBNull(DbReader.Item(0)) Then al.Add(DbReader.Item(0).ToString)
            End While
        End If
        DbReader.Close()
        Command.Dispose()

    End Sub

    ''' <summary>
    ''' Works like PopulateArrayListFromDatabase but returns a new List. With forceUpperCase each
    ''' value is upper-cased, e.g. "Abc" becomes "ABC". A failed query returns an empty list after
    ''' the message box.
    ''' </summary>
    Public Function PopulateListFromDatabase(ByVal SQL As String, ByVal forceUpperCase As Boolean) As List(Of String)

        Dim tempList As New List(Of String)

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim Command As New OleDbCommand(SQL, gvAccessCn)

        Dim DbReader As OleDbDataReader

        'First thing is to execute the command
        Try
            DbReader = Command.ExecuteReader
        Catch ex As Exception
            MsgBox("Error executing " & SQL & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle & " / PopulateListFromDatabase")
            Return tempList
        End Try

        'Now put the results in a List
        If DbReader.HasRows Then
            While DbReader.Read
                If Not IsDBNull(DbReader.Item(0)) Then
                    If forceUpperCase Then
                        tempList.Add(DbReader.Item(0).ToString.ToUpper)
                    Else
                        tempList.Add(DbReader.Item(0).ToString)
                    End If
                End If
            End While
        End If
        DbReader.Close()
        Command.Dispose()

        'Return the list
        Return tempList

    End Function

    ''' <summary>
    ''' Expects column 0 to hold an integer ordinal and column 1 the text. Each row is handed to
    ''' listOfNumberedItems.AddItem. A failed query returns the empty list.
    ''' </summary>
    Public Function PopulateNumberedListFromDatabase(ByVal SQL As String) As listOfNumberedItems

        Dim tempList As New listOfNumberedItems

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim Command As New OleDbCommand(SQL, gvAccessCn)

        Dim DbReader As OleDbDataReader

        'First thing is to execute the command
        Try
            DbReader = Command.ExecuteReader
        Catch ex As Exception
            MsgBox("Error executing " & SQL & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle & " / PopulateNumberedListFromDatabase")
            Return tempList
        End Try

        'Now put the results in a listOfNumberedItems
        If DbReader.HasRows Then
            While DbReader.Read
                ' -1 and "" act as "missing" markers. A row is dropped if its ordinal is null or
                ' really -1, or if its text is null or empty.
                Dim ordinal As Integer = -1
                Dim value As String = ""
                If Not IsDBNull(DbReader.Item(0)) Then
                    ' CInt raises an exception for a non-numeric first column, and nothing here
                    ' catches it.
                    ordinal = CInt(DbReader.Item(0))
                End If
                If Not IsDBNull(DbReader.Item(1)) Then
                    value = CStr(DbReader.Item(1))
                End If
                ' Not binds tighter than And here, so both the ordinal and the text must be
                ' present for the row to be added.
                If Not ordinal = -1 And Not value = "" Then
                    tempList.AddItem(ordinal, value)
                End If
            End While
        End If
        DbReader.Close()
        Command.Dispose()

        'Return the list
        Return tempList

    End Function


    ''' <summary>
    ''' Compares each item to strName with plain string equality and stops at the first match. An
    ''' empty name returns False without scanning.
    ''' </summary>
    Public Function NameInCombo(ByVal cb As ComboBox, ByVal strName As String) As Boolean

        Dim I As String

        NameInCombo = False
        If strName = "" Then Exit Function

        For Each I In cb.Items
            If I = strName Then
                NameInCombo = True
                Exit Function
            End If
        Next

    End Function

    'Used mostly when checking menu requests - these are controlled by an ArrayList rather than a combo box
    Public Function IsInArrayList(ByVal al As ArrayList, ByVal LookFor As String) As Boolean

        ' Both sides are upper-cased before comparing, so "file open" matches "FILE OPEN". An
        ' empty list returns False at once.
        Dim item As String
        Dim itemList As String

        IsInArrayList = False
        If al.Count = 0 Then Exit Function

        itemList = UCase(LookFor)
        For Each item In al
            If itemList = UCase(item) Then
                IsInArrayList = True
                Exit Function
            End If
        Next item

    End Function

    ''' <summary>
    ''' Each element is turned back into a number before the comparison, so the test is numeric
    ''' equality against LookFor. An empty list returns False.
    ''' </summary>
    Public Function IsInLongList(ByVal ll As List(Of Long), ByVal LookFor As Long) As Boolean

        Dim item As String

        If ll.Count = 0 Then Return False
        For Each item In ll
            If LookFor = CDbl(item) Then Return True
        Next item

        Return False

    End Function

    ''' <summary>
    ''' Wrapping LookFor in pipes makes only whole entries match, ignoring case. With
    ''' "|item1|item2|345|", "ITEM2" matches but "item" does not, because a pipe must follow it. An
    ''' empty LookFor matches only where the list contains "||".
    ''' </summary>
    Public Function IsValueInList(ByVal PsValueList As String, ByVal LookFor As String) As Boolean

        'Returns true if LookFor is in the PsValueList
        'Difference from IsInArrayList is that the values are separated by pipes
        'PsValuelist is a string like		"|item1|item2|345|12 4|dav|"

        'Characters to escape in a regex: \ ^ $ . [ ] | ( ) ? * + { }
        Dim tempString As String
        tempString = LookFor
        ' Backslashes are escaped first so the backslashes added by the later replacements are not
        ' doubled.
        tempString = tempString.Replace("\", "\\")
        tempString = tempString.Replace(".", "\.")
        tempString = tempString.Replace("$", "\$")
        tempString = tempString.Replace("^", "\^")
        tempString = tempString.Replace("(", "\(")
        tempString = tempString.Replace(")", "\)")
        tempString = tempString.Replace("|", "\|")
        tempString = tempString.Replace("*", "\*")
        tempString = tempString.Replace("+", "\+")
        tempString = tempString.Replace("?", "\?")
        tempString = tempString.Replace("{", "\{")
        ' Only the opening brackets are escaped because an unpaired ] or } is read literally by
        ' the .NET regex engine.
        tempString = tempString.Replace("[", "\[")

        Dim rx As New Regex("\|" & tempString & "\|", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return rx.IsMatch(PsValueList)

    End Function

    ''' <summary>
    ''' \w covers letters, digits and underscore, and the anchors make the whole name match. An
    ''' empty name or one containing spaces, dots or quotes returns False.
    ''' </summary>
    Public Function TableNameOk(ByVal TableName As String) As Boolean

        'Ensure that table names are made up exclusively of letters, number digits and the underscore
        TableNameOk = Regex.IsMatch(TableName, "^\w+$")

    End Function

    ''' <summary>
    ''' Returns the index of the new overlay, or -1 when the table has no coordinate columns or when
    ''' defining the recordset or creating the overlay fails. OverlayName falls back to the table
    ''' name, and ApplyStyling applies the gvView* symbol settings.
    ''' </summary>
    Public Function LoadViewPointsOverlay(ByVal sis As MapManager, ByVal strTable As String, ByVal OverlayName As String, ByVal ApplyStyling As Boolean) As Integer

        'Note - needs a field for Eastings or Easting 

        Dim InOverlay As Integer
        Dim nFields As Integer
        Dim XCol As Integer
        Dim YCol As Integer

        Dim tableString As New StringBuilder
        Dim fieldsString As New StringBuilder
        Dim typesString As New StringBuilder

        LoadViewPointsOverlay = -1
        nFields = 0
        XCol = -1
        YCol = -1

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' GetSchema("Columns") lists every column of every table, so rows are filtered by a
        ' case-insensitive table-name match. XCol and YCol are positions in the order the matching
        ' rows arrive.
        Dim schemaDataTable As DataTable = gvAccessCn.GetSchema("Columns")
        For i As Integer = 0 To schemaDataTable.Rows.Count - 1
            If UCase(schemaDataTable.Rows.Item(i)("TABLE_NAME").ToString) = strTable.ToUpper Then
                Dim columnName As String = schemaDataTable.Rows.Item(i)("COLUMN_NAME").ToString
                If nFields > 0 Then
                    tableString.Append(",")
                    fieldsString.Append(",")
                    typesString.Append(",")
                End If
                ' The table name is repeated once per column, and each type entry is the column
                ' name followed by a type character. For columns ID (integer), X and Y (double),
                ' the strings are "T,T,T", "ID,X,Y" and "ID&,X#,Y#".
                tableString.Append(strTable)
                fieldsString.Append(columnName)
                typesString.Append(columnName)

                '&  long long
                '#  double
                '$  null-terminated string
                '@  date
                Select Case schemaDataTable.Rows(i).Item("DATA_TYPE")
                    Case OleDbType.Double
                        typesString.Append("#")
                    Case OleDbType.Integer, OleDbType.SmallInt
                        typesString.Append("&")
                    Case OleDbType.VarChar, OleDbType.WChar
                        typesString.Append("$")
                    Case OleDbType.Date
                        ' The version is packed as Major*1000000 + Minor*10000 + Build, e.g. 8, 0,
                        ' 12 gives 8000012. That exceeds the threshold, so date columns are
                        ' declared with "@"; lower versions get "#".
                        Dim Major As Integer = sisLib.sisGetInt(sis, 2, 0, "_VersionMajor&")
                        Dim Minor As Integer = sisLib.sisGetInt(sis, 2, 0, "_VersionMinor&")
                        Dim Build As Integer = sisLib.sisGetInt(sis, 2, 0, "_BuildNumber&")
                        Dim verInteger As Integer = (Major * 1000000) + (Minor * 10000) + Build
                        If verInteger > 7011059 Then
                            typesString.Append("@")
                        Else
                            typesString.Append("#")
                        End If
                    Case OleDbType.Boolean
                        typesString.Append("&")
                    Case OleDbType.Single, OleDbType.Currency
                        typesString.Append("#")
                    Case Else
                        ' An unmapped type only shows a message. The column is still added, with
                        ' no type character after its name, and the loop carries on.
                        MsgBox("Data type not mapped: " & CStr(schemaDataTable.Rows.Item(i)("DATA_TYPE")), MsgBoxStyle.Critical, gvMsgBoxTitle)
                End Select

                ' Matches Easting, Eastings or X (and Northing, Northings or Y below) in any case.
                ' If several columns match, the last one wins.
                If Regex.IsMatch(columnName, "(?i)^(eastings?|x)$") Then
                    XCol = nFields
                End If
                If Regex.IsMatch(columnName, "(?i)^(northings?|y)$") Then
                    YCol = nFields
                End If
                nFields = nFields + 1
            End If
        Next

        ' Both coordinate columns must be found; otherwise the function returns -1 without
        ' touching the map.
        If XCol < 0 Or YCol < 0 Then
            MsgBox("View/table contains no co-ordinate fields", MsgBoxStyle.Critical, gvMsgBoxTitle)
            Exit Function
        End If

        ' Defines a recordset named "SisRs" over the same connection string, from the three
        ' comma-separated lists built above. The overlay is created from that recordset by name.
        If sisLib.sisDefineRecordset(sis, "SisRs", "ADO;" & AccessConString, _
                              tableString.ToString, fieldsString.ToString, typesString.ToString, "") Then
            ' The overlay count read here is used as the index when creating, naming, styling and
            ' refreshing the new overlay.
            InOverlay = sisLib.sisGetInt(sis, 4, 0, "_nOverlay&")
            If sisLib.sisCreateDbPointOverlay(sis, InOverlay, gvCrs, "SisRs", "Point", XCol, YCol, -1, -1, -1, -1, 2000000) Then

                If OverlayName = "" Then
                    sisLib.sisSetStr(sis, 5, InOverlay, "_name$", strTable)
                Else
                    sisLib.sisSetStr(sis, 5, InOverlay, "_name$", OverlayName)
                End If

                If ApplyStyling Then
                    'Add some default styling to the points
                    If gvViewSymbol <> "" Then
                        ' The symbol is applied only when gvViewSymbol is set. The point scale
                        ' override is written only when its magnitude exceeds 0.001, so a zero
                        ' scale leaves the overlay's own setting.
                        sisLib.sisSetStr(sis, 5, InOverlay, "_shape$", gvViewSymbol)
                        'If scale is 1.0 don't have to override it (although it seems to be ignored anyway)
                        If Math.Abs(gvViewGPointScale) > 0.001 Then _
                            sisLib.sisSetFlt(sis, 5, InOverlay, "GPointScaleOverride#", gvViewGPointScale)
                    End If
                End If

                ' Refreshes the dataset behind the overlay, looked up through the overlay's
                ' _nDataset& value.
                sisLib.sisRefreshDataset(sis, sisLib.sisGetInt(sis, 5, InOverlay, "_nDataset&"))
                LoadViewPointsOverlay = InOverlay

            End If
        End If

    End Function

    Public Function GetDateSerial(ByVal WellalorData As String) As Double

        'Use the global variables to work out the date time serial
        '(Max places after decimal point is 7.1)
        Dim nNow_Year As Integer = 0
        ' With gvDateFormatVariable, digit runs are taken in order as day, month, year, hour,
        ' minute, second, whatever separators lie between. "3/7/2021 14:05" gives day 3, month 7,
        ' year 2021, hour 14, minute 5, second 0. A string with no digits throws.
        Dim nNow_Month As Integer = 0
        Dim nNow_Day As Integer = 0
        Dim nNow_Hour As Integer = 0
        Dim nNow_Minute As Integer = 0
        Dim nNow_Second As Integer = 0

        If gvDateFormatVariable = True Then

            Dim MC As MatchCollection = Regex.Matches(WellalorData, "\d+")
            If MC.Count = 0 Then Throw New System.Exception("No numbers in date")

            If MC.Count >= 1 Then nNow_Day = CInt(MC(0).Value)
            If MC.Count >= 2 Then nNow_Month = CInt(MC(1).Value)
            If MC.Count >= 3 Then nNow_Year = CInt(MC(2).Value)

            If MC.Count >= 4 Then nNow_Hour = CInt(MC(3).Value)
            If MC.Count >= 5 Then nNow_Minute = CInt(MC(4).Value)
            If MC.Count >= 6 Then nNow_Second = CInt(MC(5).Value)

        Else

            Dim nLen As Integer = Len(WellalorData)
            nNow_Year = CInt(Mid(WellalorData, gvDateYearStartPos, gvDateYearLen))
            nNow_Month = CInt(Mid(WellalorData, gvDateMonthStartPos, gvDateMonthLen))
            nNow_Day = CInt(Mid(WellalorData, gvDateDayStartPos, gvDateDayLen))
            ' In fixed mode, Mid uses 1-based positions from the globals. Hour, minute and second
            ' are read only when the string reaches their start positions; shorter strings get
            ' zero for those parts.
            If nLen >= gvDateHourStartPos Then nNow_Hour = CInt(Mid(WellalorData, gvDateHourStartPos, gvDateHourLen))
            If nLen >= gvDateMinuteStartPos Then nNow_Minute = CInt(Mid(WellalorData, gvDateMinuteStartPos, gvDateMinuteLen))
            If nLen >= gvDateSecondStartPos Then nNow_Second = CInt(Mid(WellalorData, gvDateSecondStartPos, gvDateSecondLen))

        End If

        ' The result is the whole-day OLE Automation serial plus the fraction of a day. 14:05:00
        ' adds 14/24 + 5/1440 = 0.586806. Out-of-range months or days are rolled over by
        ' DateSerial rather than rejected.
        Return DateSerial(nNow_Year, nNow_Month, nNow_Day).ToOADate + (nNow_Hour / 24) + (nNow_Minute / (24 * 60)) + (nNow_Second / 86400)

    End Function

    ''' <summary>
    ''' Ignores the format globals and always reads dd/mm/yyyy with an optional time. Mid counts
    ''' from 1, while the ruler comment counts from 0.
    ''' </summary>
    Public Function GetDateSerialStandardFormat(ByVal WellalorData As String) As Double

        'Use the global variables to work out the date time serial
        '(Max places after decimal point is 7.1)
        Dim nNow_Year As Integer = 0
        Dim nNow_Month As Integer = 0
        Dim nNow_Day As Integer = 0
        Dim nNow_Hour As Integer = 0
        Dim nNow_Minute As Integer = 0
        Dim nNow_Second As Integer = 0

        ' Date strings in standard format
        ' dd/mm/yyyy
        ' dd/mm/yyyy hh:mm
        ' dd/mm/yyyy hh:mm:ss
        '01234567890123456789

        Dim nLen As Integer = Len(WellalorData)
        nNow_Year = CInt(Mid(WellalorData, 7, 4))
        nNow_Month = CInt(Mid(WellalorData, 4, 2))
        nNow_Day = CInt(Mid(WellalorData, 1, 2))
        ' For "25/12/2020 08:30" (length 16), the hour comes from position 12 ("08") and the
        ' minute from 15 ("30"), and seconds stay 0 because the length is below 19.
        If nLen >= 13 Then nNow_Hour = CInt(Mid(WellalorData, 12, 2))
        If nLen >= 16 Then nNow_Minute = CInt(Mid(WellalorData, 15, 2))
        If nLen >= 19 Then nNow_Second = CInt(Mid(WellalorData, 18, 2))

        Return DateSerial(nNow_Year, nNow_Month, nNow_Day).ToOADate + (nNow_Hour / 24) + (nNow_Minute / (24 * 60)) + (nNow_Second / 86400)

    End Function

    Public Function GetDateSerialShort(ByVal WellalorData As String) As Double

        'Use the global variables to work out the date serial
        Dim nNow_Year As Integer = 0
        ' Date part only, with no time fraction. Unlike GetDateSerial, the variable mode does not
        ' throw when there are no digits; the zero values go straight to DateSerial.
        Dim nNow_Month As Integer = 0
        Dim nNow_Day As Integer = 0

        If gvDateFormatVariable = True Then

            Dim MC As MatchCollection = Regex.Matches(WellalorData, "\d+")
            If MC.Count >= 1 Then nNow_Day = CInt(MC(0).Value)
            If MC.Count >= 2 Then nNow_Month = CInt(MC(1).Value)
            If MC.Count >= 3 Then nNow_Year = CInt(MC(2).Value)

        Else

            nNow_Year = CInt(Mid(WellalorData, gvDateYearStartPos, gvDateYearLen))
            nNow_Month = CInt(Mid(WellalorData, gvDateMonthStartPos, gvDateMonthLen))
            nNow_Day = CInt(Mid(WellalorData, gvDateDayStartPos, gvDateDayLen))

        End If

        Return DateSerial(nNow_Year, nNow_Month, nNow_Day).ToOADate

    End Function

    ''' <summary>
    ''' Returns only the fraction of a day, e.g. 06:00:00 gives 0.25. In variable mode the time is
    ''' taken from the fourth to sixth digit runs, so the string must still start with the three
    ''' date numbers.
    ''' </summary>
    Public Function GetTimeSerial(ByVal WellalorData As String) As Double

        'Use the global variables to work out the time serial
        Dim nNow_Hour As Integer = 0
        Dim nNow_Minute As Integer = 0
        Dim nNow_Second As Integer = 0

        If gvDateFormatVariable = True Then

            Dim MC As MatchCollection = Regex.Matches(WellalorData, "\d+")
            If MC.Count >= 4 Then nNow_Hour = CInt(MC(3).Value)
            If MC.Count >= 5 Then nNow_Minute = CInt(MC(4).Value)
            If MC.Count >= 6 Then nNow_Second = CInt(MC(5).Value)

        Else

            nNow_Hour = CInt(Mid(WellalorData, gvDateHourStartPos, gvDateHourLen))
            nNow_Minute = CInt(Mid(WellalorData, gvDateMinuteStartPos, gvDateMinuteLen))
            ' In fixed mode the hour and minute are always read. Seconds are read only when the
            ' string is strictly longer than the seconds start position.
            If Len(WellalorData) > gvDateSecondStartPos Then nNow_Second = CInt(Mid(WellalorData, gvDateSecondStartPos, gvDateSecondLen))

        End If

        Return (nNow_Hour / 24) + (nNow_Minute / (24 * 60)) + (nNow_Second / 86400)

    End Function

    Public Function MakeUniformDateTimeString(ByVal WellalorData As String) As String

        ' Produces dd/mm/yyyy hh:mm:ss, the layout GetDateSerialStandardFormat reads. In variable
        ' mode "3-7-2021 9:5" becomes "03/07/2021 09:05:00".
        Dim nNow_Year As Integer = 0
        Dim nNow_Month As Integer = 0
        Dim nNow_Day As Integer = 0
        Dim nNow_Hour As Integer = 0
        Dim nNow_Minute As Integer = 0
        Dim nNow_Second As Integer = 0

        If gvDateFormatVariable = True Then

            Dim MC As MatchCollection = Regex.Matches(WellalorData, "\d+")

            If MC.Count >= 1 Then nNow_Day = CInt(MC(0).Value)
            If MC.Count >= 2 Then nNow_Month = CInt(MC(1).Value)
            If MC.Count >= 3 Then nNow_Year = CInt(MC(2).Value)

            If MC.Count >= 4 Then nNow_Hour = CInt(MC(3).Value)
            If MC.Count >= 5 Then nNow_Minute = CInt(MC(4).Value)
            If MC.Count >= 6 Then nNow_Second = CInt(MC(5).Value)

        Else

            nNow_Year = CInt(Mid(WellalorData, gvDateYearStartPos, gvDateYearLen))
            nNow_Month = CInt(Mid(WellalorData, gvDateMonthStartPos, gvDateMonthLen))
            nNow_Day = CInt(Mid(WellalorData, gvDateDayStartPos, gvDateDayLen))

            nNow_Hour = CInt(Mid(WellalorData, gvDateHourStartPos, gvDateHourLen))
            nNow_Minute = CInt(Mid(WellalorData, gvDateMinuteStartPos, gvDateMinuteLen))
            ' The seconds test uses gvDateSecondStartPos. Strings that do not reach it get 00
            ' seconds.
            If Len(WellalorData) >= gvDateSecondStartPos Then nNow_Second = CInt(Mid(WellalorData, gvDateSecondStartPos, gvDateSecondLen))

        End If

        Dim DateTimeString As New StringBuilder
        ' The "00" and "0000" formats pad with zeros but never truncate, so a value wider than the
        ' pattern is written in full.
        DateTimeString.Append(Format(nNow_Day, "00"))
        DateTimeString.Append("/")
        DateTimeString.Append(Format(nNow_Month, "00"))
        DateTimeString.Append("/")
        DateTimeString.Append(Format(nNow_Year, "0000"))
        DateTimeString.Append(" ")
        DateTimeString.Append(Format(nNow_Hour, "00"))
        DateTimeString.Append(":")
        DateTimeString.Append(Format(nNow_Minute, "00"))
        DateTimeString.Append(":")
        DateTimeString.Append(Format(nNow_Second, "00"))

        Return DateTimeString.ToString

    End Function


    ''' <summary>
    ''' Runs SELECT ColumnName FROM TableName, adding the WHERE clause when one is given, and joins
    ''' the results as "|a|b|c|". No rows, or a failed query, gives just "|". Null values are left
    ''' out by PopulateArrayListFromDatabase.
    ''' </summary>
    Public Function GetPipeSeperatedList(ByVal TableName As String, ByVal ColumnName As String, ByVal WhereClause As String) As String

        GetPipeSeperatedList = ""

        Dim SQL As String = "SELECT " & ColumnName & " FROM " & TableName
        If WhereClause <> "" Then SQL = SQL & " WHERE " & WhereClause

        Dim rsData As New ArrayList
        PopulateArrayListFromDatabase(rsData, SQL)

        Dim ResponderList As New StringBuilder
        ResponderList.Append("|")

        For Each Field As String In rsData
            ResponderList.Append(Field)
            ResponderList.Append("|")
        Next
        rsData.Clear()

        GetPipeSeperatedList = ResponderList.ToString

    End Function

    ''' <summary>
    ''' Returns True and sets StopDateTime from the first non-null Stop for the incident. Otherwise
    ''' it returns False and StopDateTime keeps its incoming value. Any exception, including a
    ''' connection failure inside the Try, ends in False without a message.
    ''' </summary>
    Public Function GetIncidentStop(ByVal IncidentNo As Long, ByRef StopDateTime As String) As Boolean

        Dim sSQLStopTime As String = "SELECT Stop FROM tblIncidents WHERE Stop Is Not Null AND IncidentNo = " & IncidentNo

        'Note changed to OLEDB - think this function is not currently called so can't be sure it's working
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            Dim Command As New OleDbCommand(sSQLStopTime, gvAccessCn)
            Dim DbReader As OleDbDataReader = Command.ExecuteReader
            If DbReader.HasRows Then
                DbReader.Read()
                StopDateTime = CStr(DbReader.Item(0))
                ' A 10-character value such as "25/12/2020" is date-only, so midnight is appended
                ' to give the full dd/mm/yyyy hh:mm:ss layout.
                If StopDateTime.Length = 10 Then StopDateTime = StopDateTime & " 00:00:00"
                GetIncidentStop = True
            End If
            DbReader.Close()
            Command.Dispose()
        Catch ex As Exception
            'Don't raise anything
        End Try

    End Function


    ''' <summary>
    ''' Fills the combo box with tblMO_ table names minus the prefix ("tblMO_Winter" becomes
    ''' "Winter"), plus "Historic Data". Because Sorted is True, items are kept in alphabetical
    ''' order, so indexes follow that order rather than insertion order.
    ''' </summary>
    Public Sub PopulateIaaTableList(ByVal sis As MapManager, ByVal cb As ComboBox, Optional ByVal tableToSelect As String = "")

        'Populate the passed combo box with IAA table names
        cb.Items.Clear()
        cb.Sorted = True

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' The fourth restriction, "Table", limits the schema rows to ordinary tables, leaving out
        ' views and system tables. Column 2 of each row is the table name.
        Dim schemaDataTable As DataTable = gvAccessCn.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "Table"})
        For i As Integer = 0 To schemaDataTable.Rows.Count - 1
            Dim tableName As String = schemaDataTable.Rows(i)(2).ToString
            If Left(tableName, 6) = "tblMO_" Then
                Dim niceName As String = Right(tableName, Len(tableName) - 6)
                cb.Items.Add(niceName)
            End If
        Next

        cb.Items.Add("Historic Data")
        ' "Historic Data" becomes the default text, and it stays unless tableToSelect matches an
        ' item below.
        cb.Text = "Historic Data"

        If gvRunMode = RunMode.BatchSetup Or gvRunMode = RunMode.BatchEdit Then
            Dim tnList As String
            tnList = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::TurnoutModels$", "")
            'Add the tables to the combo box
            If tnList <> "" Then
                ' In batch modes the profile value is a tab-separated list of names. Each name is
                ' added only if not already in the box, so saved names appear even when no
                ' matching table exists.
                Dim tableNames() As String = tnList.Split(vbTab)
                For Each tn As String In tableNames
                    If cb.Items.Contains(tn) = False Then cb.Items.Add(tn)
                Next tn
            End If
        End If

        If String.IsNullOrWhiteSpace(tableToSelect) = False Then
            Dim index As Integer = -1
            ' The match ignores case and takes the first hit. With no match, SelectedIndex is left
            ' unchanged.
            For i As Integer = 0 To cb.Items.Count - 1
                If cb.Items.Item(i).ToString.ToUpper = tableToSelect.ToUpper Then
                    index = i
                    Exit For
                End If
            Next
            If Not index = -1 Then cb.SelectedIndex = index
        End If

    End Sub

    'Return list of all turnout modelling tables in the database, in an extremely inefficient way...
    '(but faster than populating the combo box and iterating through it again...)
    Public Function getListOfTurnoutModels(ByVal niceNames As Boolean) As List(Of String)

        ' Uses the same schema query and tblMO_ prefix filter as PopulateIaaTableList. niceNames
        ' returns names without the six-character prefix; otherwise the full table names are
        ' returned.
        Dim tableNames As New List(Of String)

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim schemaDataTable As DataTable = gvAccessCn.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "Table"})
        For i As Integer = 0 To schemaDataTable.Rows.Count - 1
            Dim tableName As String = schemaDataTable.Rows(i)(2).ToString
            If Left(tableName, 6) = "tblMO_" Then
                If niceNames Then
                    Dim niceName As String = Right(tableName, Len(tableName) - 6)
                    tableNames.Add(niceName)
                Else
                    tableNames.Add(tableName)
                End If
            End If
        Next i

        Return tableNames

    End Function

    ''' <summary>
    ''' All three deletions share one Try, so the first failure skips the rest and errors are
    ''' ignored. If "Sheet1" is missing, Sheet2 and Sheet3 are left in place.
    ''' </summary>
    Public Sub DeleteUnwantedSheets(ByVal ExWb As Excel.Workbook)

        Try
            ExWb.Worksheets("Sheet1").delete
            ExWb.Worksheets("Sheet2").delete
            ExWb.Worksheets("Sheet3").delete
        Catch ex As Exception
        End Try

    End Sub

End Module
