' Manages the Access database connection, a per-session audit log and a plain-text settings file,
' and converts dates between Access "#month/day/year#" literals and "day monthname year" text.
' DatabaseOpen restores the last database name from the SIS profile and opens the shared
' gvAccessCn connection, which IncidentsHaveOwningStations reuses. OpenAuditFile must run before
' AuditFileWrite has any effect, and CloseAuditFile ends the session. ReadDateParameters fills the
' global position and width fields for each date and time part. The settings readers rescan
' gvSettingsFile on every call.
Imports System.Data.OleDb
Imports Talbenor.SIS.GisLink.Library

Partial Module Globals

    ''' <summary>
    ''' Helper function to open the last used database, if none is currently selected.
    ''' </summary>
    Function DatabaseOpen(sis As Talbenor.SIS.GisLink.Library.MapManager) As Boolean
        ' Returns True at once when a database is already selected. Otherwise it reopens the name
        ' saved in the profile, and nothing is opened when no name is saved.
        DatabaseOpen = False
        If DatabaseName = "" Then
            Dim savedDatabaseName As String
            savedDatabaseName = sisLib.sisGetProfileStr(sis, "WorkloadModeller::DatabaseName$", "")
            If Not savedDatabaseName = "" Then
                DatabaseName = savedDatabaseName
                MakeAccessConnectionString(DatabaseName)
                Try
                    If gvAccessCn Is Nothing Then
                        gvAccessCn = New OleDbConnection
                    End If

                    ' The connection is closed before its ConnectionString is reassigned, because
                    ' OleDbConnection does not allow that property to change while the connection
                    ' is open.
                    If gvAccessCn.State = ConnectionState.Open Then
                        gvAccessCn.Close()
                    End If
                    gvAccessCn.ConnectionString = Globals.AccessConString
                    gvAccessCn.Open()

                    ' The database stays selected only if SetBackwardCompatibilityFlags succeeds.
                    ' Otherwise the name and connection string are cleared so later calls see no
                    ' selection.
                    If SetBackwardCompatibilityFlags() = True Then
                        AuditFileWrite("Database selected:" & vbTab & DatabaseName, True)
                        DatabaseOpen = True
                    Else
                        'Becasue of an error!
                        AccessConString = ""
                        DatabaseName = ""
                        DatabaseOpen = False
                    End If
                Catch ex As Exception
                    'Becasue of an error!
                    AccessConString = ""
                    DatabaseName = ""
                    MsgBox("Database could not be opened." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    DatabaseOpen = False
                End Try
                ' The profile is written on success and on failure alike. After a failure it
                ' stores the cleared name, so the next session does not retry that database.
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::DatabaseName$", DatabaseName)
            End If
        Else
            DatabaseOpen = True
        End If

    End Function

    ''' <summary>
    ''' Each call creates a new log named by the current time to the second, under the user's
    ''' ApplicationData folder. CreateDirectory does nothing if the folder exists. If creation
    ''' fails, AuditFile is left unset and later writes are silently skipped.
    ''' </summary>
    Public Sub OpenAuditFile(sisVersion As String)
        Try
            AuditFileName = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), gvAppFolder)
            System.IO.Directory.CreateDirectory(AuditFileName)
            AuditFileName = System.IO.Path.Combine(AuditFileName, "Audit" & Format(Now(), "yyyyMMddHHmmss") & ".txt")
            AuditFile = System.IO.File.CreateText(AuditFileName)
            AuditFileWrite("SIS " & sisVersion & " " & gvBranding & " audit file opened on " & FormatDateTime(Now(), DateFormat.LongDate) & " at " & FormatDateTime(Now(), DateFormat.LongTime), True)
        Catch ex As Exception
            MsgBox("Unable to create Workload Modeller audit file", MsgBoxStyle.Exclamation, "Permissions?")
        End Try
    End Sub

    Public Sub CloseAuditFile()
        ' The closing line is written before Close, and AuditFile is set to Nothing afterwards. A
        ' second call, or any later write, therefore does nothing.
        If Not IsNothing(AuditFile) Then
            AuditFileWrite("Audit file closed:" & vbTab & FormatDateTime(Now(), DateFormat.LongDate) & " at " & FormatDateTime(Now(), DateFormat.LongTime), True)
            Try
                AuditFile.Close()
            Catch ex As Exception
            End Try
            AuditFile = Nothing
        End If
    End Sub

	''' <summary>
	''' With WithTimePrefix, lines start with the long time and a tab; otherwise they start with a
	''' tab alone. Each line is flushed so the file stays current if the program stops abruptly.
	''' </summary>
	Public Sub AuditFileWrite(ByVal entry As String, ByVal WithTimePrefix As Boolean)
		If Not IsNothing(AuditFile) Then
			If WithTimePrefix = True Then
				Dim TimePrefix As String
				TimePrefix = FormatDateTime(Now(), DateFormat.LongTime) & vbTab
				AuditFile.WriteLine(TimePrefix & entry)
			Else
				AuditFile.WriteLine(vbTab & entry)
			End If
			Try
				AuditFile.Flush()
			Catch ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' There is no Nothing check here. When no audit file is open, the exception from WriteLine is
	''' caught and the entry is dropped.
	''' </summary>
	Public Sub AuditFileWriteNoTab(ByVal entry As String)
		Try
			AuditFile.WriteLine(entry)
			AuditFile.Flush()
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Reads a format pattern by letter case: y year, m month, d day, H hour, M minute, S second.
	''' For each part it stores the 1-based position of the first occurrence and the length of that
	''' run. A letter that is absent leaves its globals unchanged.
	''' </summary>
	Public Sub ReadDateParameters(ByVal strDateSpec As String)
		Dim SpecLen As Integer
		Dim startpos As Integer
		Dim lenpart As Integer

		'Exit immediately if date format is to include variable width fields
		If UCase(strDateSpec) = "VARIABLEWIDTH" Then
			gvDateFormatVariable = True
			Exit Sub
		Else
			gvDateFormatVariable = False
		End If

		SpecLen = Len(strDateSpec)
		startpos = InStr(strDateSpec, "y")
		If startpos > 0 Then
			' Counts the run of repeated letters. For "yyyymmdd", y starts at 1. Positions 2 to 4
			' are y, and at lenpart 4 the character at position 5 is m, so the loop exits with
			' length 4. A run ending the string exits through the bounds test with the full run
			' length.
			For lenpart = 1 To SpecLen
				If startpos + lenpart > SpecLen Then Exit For
				If Not Mid(strDateSpec, startpos + lenpart, 1) = "y" Then Exit For
			Next
			gvDateYearStartPos = startpos
			gvDateYearLen = lenpart
		End If

		startpos = InStr(strDateSpec, "m")
		If startpos > 0 Then
			For lenpart = 1 To SpecLen
				If startpos + lenpart > SpecLen Then Exit For
				If Not Mid(strDateSpec, startpos + lenpart, 1) = "m" Then Exit For
			Next
			gvDateMonthStartPos = startpos
			gvDateMonthLen = lenpart
		End If

		startpos = InStr(strDateSpec, "d")
		If startpos > 0 Then
			For lenpart = 1 To SpecLen
				If startpos + lenpart > SpecLen Then Exit For
				If Not Mid(strDateSpec, startpos + lenpart, 1) = "d" Then Exit For
			Next
			gvDateDayStartPos = startpos
			gvDateDayLen = lenpart
		End If

		startpos = InStr(strDateSpec, "H")
		If startpos > 0 Then
			For lenpart = 1 To SpecLen
				If startpos + lenpart > SpecLen Then Exit For
				If Not Mid(strDateSpec, startpos + lenpart, 1) = "H" Then Exit For
			Next
			gvDateHourStartPos = startpos
			gvDateHourLen = lenpart
		End If

		startpos = InStr(strDateSpec, "M")
		If startpos > 0 Then
			For lenpart = 1 To SpecLen
				If startpos + lenpart > SpecLen Then Exit For
				If Not Mid(strDateSpec, startpos + lenpart, 1) = "M" Then Exit For
			Next
			gvDateMinuteStartPos = startpos
			gvDateMinuteLen = lenpart
		End If

		startpos = InStr(strDateSpec, "S")
		If startpos > 0 Then
			For lenpart = 1 To SpecLen
				If startpos + lenpart > SpecLen Then Exit For
				If Not Mid(strDateSpec, startpos + lenpart, 1) = "S" Then Exit For
			Next
			gvDateSecondStartPos = startpos
			gvDateSecondLen = lenpart
		End If
	End Sub

	''' <summary>
	''' Returns True with ParameterValue set from the first non-comment line whose name matches
	''' case-insensitively. If nothing matches, it returns False and ParameterValue keeps whatever
	''' the caller passed in.
	''' </summary>
	Function GetParameterFromSettingsFile(ByVal ParameterName As String, ByRef ParameterValue As String) As Boolean
		GetParameterFromSettingsFile = False
		'If gvSettingsFile is "" then this indicates that there is no current settings file to read from
		'And so we exit immediately
		If gvSettingsFile = "" Then Exit Function
		'Otherwise stream through the file reading each line (if it's not a comment)
		'Then we need to look to see if the variable name is the same as we the one we're interested in
		'If it is, we need to return the value assigned to that variable

		'If no such variable is found, GetParameterFromSettingsFile remains false and the passed parameter ParameterValue
		'will come back empty

		Dim oStream As System.IO.StreamReader
		oStream = System.IO.File.OpenText(gvSettingsFile)
		Dim thisLine As String
		thisLine = ""

		'Set up regular expressions to allow fancy parsing of file
		Dim tagRe As Text.RegularExpressions.Regex
		Dim valueRe As Text.RegularExpressions.Regex
		'tagRe: Match, starting at beginning of line, word characters, optional whitespace then equals sign (not part of match)
		tagRe = New Text.RegularExpressions.Regex("^\s*(?<Setting>\w+)\s*=")
		'valueRe: Match, equals sign, optional whitespace, actual value (word and/or non-white characters), optional whitespace, end of line (not part of match)
		valueRe = New Text.RegularExpressions.Regex("=\s*(?<Value>([\w\S]+|"".+""))\s*$")

		' At end of file ReadLine returns Nothing, which VB treats as equal to "". That empty-line
		' test therefore skips it, and the Loop Until condition then ends the loop.
		Do
			thisLine = oStream.ReadLine()
			If Not thisLine = "" Then
				'Do something with this line
				If Not thisLine.StartsWith("'") Then
					Dim currentvariablename As String
					'Break the string up on the first equals sign
					currentvariablename = UCase(Trim(tagRe.Match(thisLine).Groups("Setting").ToString))
					Dim currentvalue As String
					currentvalue = Trim(valueRe.Match(thisLine).Groups("Value").ToString)
					' A value in quotes loses its outer characters. For Name = "A B", the unquoted
					' alternative cannot reach the end of the line, so the quoted form matches "A
					' B", which becomes A B.
					If currentvalue.Length > 1 AndAlso currentvalue.StartsWith("""") Then
						currentvalue = currentvalue.Substring(1, currentvalue.Length - 2)
					End If

					If UCase(currentvariablename) = UCase(ParameterName) Then
						ParameterValue = currentvalue
						GetParameterFromSettingsFile = True
						Exit Do
					End If
				End If
			End If
		Loop Until thisLine Is Nothing
		oStream.Close()
	End Function

	''' <summary>
	''' Same scan as GetParameterFromSettingsFile. An empty ParameterValue only tests that the name
	''' is present; otherwise the value must also match, ignoring case.
	''' </summary>
	Function IsParameterInSettingsFile(ByVal ParameterName As String, ByVal ParameterValue As String) As Boolean
		IsParameterInSettingsFile = False
		If gvSettingsFile = "" Then Exit Function

		Dim oStream As System.IO.StreamReader
		oStream = System.IO.File.OpenText(gvSettingsFile)
		Dim thisLine As String
		thisLine = ""

		'Set up regular expressions to allow fancy parsing of file
		Dim tagRe As Text.RegularExpressions.Regex
		Dim valueRe As Text.RegularExpressions.Regex
		'tagRe: Match, starting at beginning of line, word characters, optional whitespace then equals sign (not part of match)
		tagRe = New Text.RegularExpressions.Regex("^\s*(?<Setting>\w+)\s*=")
        'valueRe: Match, equals sign, optional whitespace, actual value (word and/or non-white characters), optional whitespace, end of line (not part of match)
        valueRe = New Text.RegularExpressions.Regex("=\s*(?<Value>([\w\S]+|"".+""))\s*$")

		Do
			thisLine = oStream.ReadLine()
			If Not thisLine = "" Then
				'Do something with this line
				If Not thisLine.StartsWith("'") Then
					Dim currentvariablename As String
					'Break the string up on the first equals sign
					currentvariablename = UCase(Trim(tagRe.Match(thisLine).Groups("Setting").ToString))
					Dim currentvalue As String
					currentvalue = Trim(valueRe.Match(thisLine).Groups("Value").ToString)

					If currentvalue.Length > 1 AndAlso currentvalue.StartsWith("""") Then
						currentvalue = currentvalue.Substring(1, currentvalue.Length - 2)
					End If
					If UCase(currentvariablename) = UCase(ParameterName) Then
						If ParameterValue = "" Then
							IsParameterInSettingsFile = True
							Exit Do
						Else
							If UCase(ParameterValue) = UCase(currentvalue) Then
								IsParameterInSettingsFile = True
								Exit Do
							End If
						End If
					End If
				End If
			End If
		Loop Until thisLine Is Nothing
		oStream.Close()
	End Function


	''' <summary>
	''' Converts "#month/day/year#" into "day MonthName year". For example, month part 3 and day
	''' part "07" give "7 March " followed by the year part as written. CInt strips leading zeros
	''' from the day.
	''' </summary>
	Public Function DateFromAccessDate(ByVal AccessDate As String) As String
		If AccessDate.StartsWith("#") And AccessDate.EndsWith("#") Then
			Dim DateLength As Integer
			DateLength = Len(AccessDate)
			Dim DateParts() As String
			DateParts = Split(Mid(AccessDate, 2, DateLength - 2), "/")
			Dim dbsMonth As String
			dbsMonth = "00"
			' CInt throws if the month part is not numeric. An out-of-range number shows a message
			' but still builds a result.
			Select Case CInt(DateParts(0))
				Case 1
					dbsMonth = " January "
				Case 2
					dbsMonth = " February "
				Case 3
					dbsMonth = " March "
				Case 4
					dbsMonth = " April "
				Case 5
					dbsMonth = " May "
				Case 6
					dbsMonth = " June "
				Case 7
					dbsMonth = " July "
				Case 8
					dbsMonth = " August "
				Case 9
					dbsMonth = " September "
				Case 10
					dbsMonth = " October "
				Case 11
					dbsMonth = " November "
				Case 12
					dbsMonth = " December "
				Case Else
					MsgBox("Invalid month in 'DateStringFromAccessDate'", MsgBoxStyle.Critical, gvMsgBoxTitle)
			End Select
			DateFromAccessDate = CInt(DateParts(1)) & dbsMonth & DateParts(2)
		Else
			MsgBox("Not an Access date" & vbCrLf & AccessDate, MsgBoxStyle.Critical, "DateStringFromAccessDate")
			DateFromAccessDate = ""
		End If
	End Function

	''' <summary>
	''' Extracts the first digits, then a run of letters, then digits, each separated by non-word
	''' characters, matching letters case-insensitively. These are rebuilt as "#MM/day/year#": the
	''' month becomes two digits, while day and year keep the digits found.
	''' </summary>
	Public Function AccessDateFromDateString(ByVal dateString As String) As String
		Dim daterex As New System.Text.RegularExpressions.Regex(".*?(?<Day>\d+)\W+(?<Month>[A-Z]+)\W+(?<Year>\d+).*", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
		Dim daterx As System.Text.RegularExpressions.Match
		daterx = daterex.Match(dateString)

		Dim Day As String
		Dim Month As String
		Dim Year As String
		Dim Mnth As String
		Day = daterx.Groups("Day").ToString
		Month = daterx.Groups("Month").ToString
		Year = daterx.Groups("Year").ToString
		Mnth = ""

		' An unmatched input leaves Month empty. That lands in Case Else, which shows a message
		' and returns "".
		Select Case Month.ToUpper
			Case "JANUARY"
				Mnth = "01"
			Case "FEBRUARY"
				Mnth = "02"
			Case "MARCH"
				Mnth = "03"
			Case "APRIL"
				Mnth = "04"
			Case "MAY"
				Mnth = "05"
			Case "JUNE"
				Mnth = "06"
			Case "JULY"
				Mnth = "07"
			Case "AUGUST"
				Mnth = "08"
			Case "SEPTEMBER"
				Mnth = "09"
			Case "OCTOBER"
				Mnth = "10"
			Case "NOVEMBER"
				Mnth = "11"
			Case "DECEMBER"
				Mnth = "12"
			Case Else
				MsgBox("Unrecognised month: " & Month, MsgBoxStyle.Critical, gvMsgBoxTitle)
				AccessDateFromDateString = ""
				Exit Function
		End Select

		AccessDateFromDateString = "#" & Mnth & "/" & Day & "/" & Year & "#"

	End Function

	''' <summary>
	''' Reuses the shared connection and opens it with AccessConString if it is closed. The count of
	''' non-null OwningStation values is converted to Boolean, so any nonzero count gives True. A
	''' query error gives False.
	''' </summary>
	Public Function IncidentsHaveOwningStations() As Boolean
		Dim acqry As String
		acqry = "SELECT Count (OwningStation) AS CountOfOwningStation " _
		& "FROM tblIncidents " _
		& "WHERE OwningStation Is not Null"

		If gvAccessCn Is Nothing Then
			gvAccessCn = New OleDbConnection
		End If

		' Opening the connection is outside the Try, so a failure here propagates to the caller.
		If gvAccessCn.State = ConnectionState.Closed Then
			gvAccessCn.ConnectionString = Globals.AccessConString
			gvAccessCn.Open()
		End If

		Dim accmd As OleDbCommand
		Dim acdr As OleDbDataReader
		Try
			accmd = New OleDbCommand(acqry, Globals.gvAccessCn)
			acdr = accmd.ExecuteReader
			acdr.Read()
			IncidentsHaveOwningStations = acdr(0)
			acdr.Close()
			accmd.Dispose()
		Catch ex As Exception
			IncidentsHaveOwningStations = False
		End Try

	End Function

    ''' <summary>
    ''' Builds a string from the current date and time to the second, followed directly by the value
    ''' from RandomClass.Next().
    ''' </summary>
    Public Function GetViewNumber() As String
        Dim randominteger As Long
        randominteger = RandomClass.Next()
        Return Format(Now(), "yyyyMMdd") & Format(Now(), "HHmmss") & randominteger
    End Function

	''' <summary>
	''' Splits only on comma followed by a space, quotes each non-empty item and rejoins with ", ".
	''' For example, "a, b, , c" gives 'a', 'b', 'c', while "a,b" stays one item, 'a,b'. Input with
	''' no items gives "".
	''' </summary>
	Public Function ConvertToQuotedElements(ByVal strItems As String) As String
		Dim arry() As String
		arry = Split(strItems, ", ")
        Dim arrymax As Integer
        arrymax = arry.GetUpperBound(0)
        Dim sb As Text.StringBuilder
        sb = New Text.StringBuilder
        Dim cnt As Integer
		cnt = 0
		For elementcount As Integer = 0 To arrymax
			If Not arry(elementcount) = "" Then
				cnt = cnt + 1
				If cnt > 1 Then
					sb.Append(", ")
				End If
				sb.Append("'" & arry(elementcount) & "'")
			End If
		Next
		If cnt > 0 Then
			Return sb.ToString
		Else
            'No bits 
            Return ""
		End If
    End Function

	''' <summary>
	''' Same as ConvertToQuotedElements, but also drops every item equal to Ignore, ignoring case.
	''' For example, "a, B, c" ignoring "b" gives 'a', 'c'.
	''' </summary>
	Public Function ConvertToQuotedElementsIgnoring(ByVal strItems As String, ByVal Ignore As String) As String
		Dim arry() As String
		arry = Split(strItems, ", ")
        Dim arrymax As Integer
        arrymax = arry.GetUpperBound(0)
        Dim sb As Text.StringBuilder
        sb = New Text.StringBuilder
        Dim cnt As Integer
		cnt = 0
        For elementcount As Integer = 0 To arrymax
            If Not arry(elementcount) = "" Then
				If Not UCase(arry(elementcount)) = UCase(Ignore) Then
					cnt = cnt + 1
					If cnt > 1 Then
						sb.Append(", ")
					End If
					sb.Append("'" & arry(elementcount) & "'")
				End If
			End If
        Next
		If cnt > 0 Then
			Return sb.ToString
		Else
            'No bits 
            Return ""
		End If
    End Function

End Module
