Option Explicit On

Imports System.Windows.Forms
Imports System.Text

''' <summary>
''' Holds weekly shift patterns in memory. Each shift lives in _shifts, and its time slots live in
''' _elements, linked by shift id. An id of -1 marks the one shift that has been built from the grid
''' but not yet written to the database.
''' </summary>
Public Class ClassShifts

    'Structure "shift"
    '<shiftId>
    '<shiftName>
    '<shiftComment>
    Private Structure shift
        Dim id As Integer
        Dim name As String
        Dim comment As String
    End Structure

    'Structure "shiftElement"
    '<shiftId>
    '<shiftElementDayOfWeek>
    '<shiftElementStart>
    '<shiftElementEnd>
    '<shiftElementReactionTime>
    '<shiftElementAvailability>
    Private Structure shiftElement
        Dim shiftId As Integer
        Dim dayOfWeek As String
        ''' <summary>
        ''' Time of day as a fraction of a day, so 0.5 is 12:00. The end time is compared
        ''' inclusively.
        ''' </summary>
        Dim startTime As Double
        Dim endTime As Double
        Dim reactionTime As Double
        ''' <summary>
        ''' Clamped to 0..100 on load, and 100 when the column is null.
        ''' </summary>
        Dim availability As Integer  ''Percentage availability
    End Structure

    Private _elements As List(Of shiftElement)
    Private _shifts As List(Of shift)

	Public Sub New()

        _shifts = New List(Of shift)
        _elements = New List(Of shiftElement)

    End Sub

    ''' <summary>
    ''' Clears memory first, so this full reload also discards any unsaved new shift.
    ''' </summary>
    Public Function loadShifts() As Boolean

		'Pick up all the defined shift systems pattern names from the database

        _shifts.Clear()
        _elements.Clear()
        Return _loadShifts("")

    End Function

    ''Returns whether a given time within the timeslot of the year is within the shift given by the shiftID
    ''This does not allow for the day to wrap over from 6pm to 6am on the next day !!!
    Public Function timeInShift(ByVal shiftId As Integer, ByVal dblTime As Double, ByRef reactionTimeMinutes As Double) As Boolean

        ' Matched by exact, case-sensitive string against the stored day name. The name comes from
        ' WeekdayName, so stored names must be spelled the same way.
        Dim dowName As String = WeekdayName(Weekday(DateTime.FromOADate(dblTime), FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday)
        Dim fracTime As Double

        ' Splits off the date part. For example, 45000.75 gives a fracTime of 0.75, which is
        ' 18:00. This relies on the stored start and end being time-only values, so their OA value
        ' is a fraction of a day.
        Dim longDay As Long = CLng(Int(dblTime))
        fracTime = dblTime - longDay

        'Check there is a slot that the time fits into
		For Each shiftElement As shiftElement In _elements
			' The first matching slot in list order wins. Neither bound is exclusive, so a time
			' equal to one slot's end and the next slot's start falls in the earlier slot.
			If shiftElement.shiftId = shiftId Then
				If shiftElement.dayOfWeek = dowName Then
					If fracTime >= shiftElement.startTime And fracTime <= shiftElement.endTime Then
                        reactionTimeMinutes = shiftElement.reactionTime
						'a.k.a. timeToReactMilli in earlier versions !
						Return True
					End If
				End If
			End If
		Next

		' The ByRef outputs are left untouched when no slot matches.
		Return False
  
	End Function

    ''' <summary>
    ''' Same matching rules as the shorter overload, but this one also returns the slot's
    ''' availability and end fraction. The ByRef values are set only on True.
    ''' </summary>
    Public Function timeInShift(ByVal shiftId As Integer, ByVal dblTime As Double, ByRef reactionTimeMinutes As Double, ByRef availabilityPercent As Integer, ByRef elementEndTime As Double) As Boolean

        Dim dowName As String = WeekdayName(Weekday(DateTime.FromOADate(dblTime), FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday)
        Dim fracTime As Double

        Dim longDay As Long = CLng(Int(dblTime))
        fracTime = dblTime - longDay

        'Check there is a slot that the time fits into
		For Each shiftElement As shiftElement In _elements
			If shiftElement.shiftId = shiftId Then
				If shiftElement.dayOfWeek = dowName Then
					If fracTime >= shiftElement.startTime And fracTime <= shiftElement.endTime Then
                        reactionTimeMinutes = shiftElement.reactionTime
                        availabilityPercent = shiftElement.availability
                        elementEndTime = shiftElement.endTime
                        'a.k.a. timeToReactMilli in earlier versions !
                        Return True
                    End If
                End If
            End If
        Next

        Return False

    End Function

    Public Sub clear()
        _shifts.Clear()
        _elements.Clear()
    End Sub

	''Pick up all the defined shift systems pattern names from the database
    Private Function _loadShifts(ByVal singleShiftName As String) As Boolean

		''If using the old shifts system then all shifts always on but no point defining anything here

        If gvCompatOldShiftSystems Then

            ' Nothing is loaded, so every lookup in this mode finds no shift and no slots.
            Return True

        Else

            ''If singleShiftName blank then picking up all the shift names

            Dim strSQL As String = ("Not set")

            ' A blank name means load every shift. A non-blank name appends one shift to what is
            ' already in memory.
            If singleShiftName = "" Then

                strSQL = "SELECT ShiftId, ShiftName, ShiftComment FROM tblShiftSystems"

            Else

                strSQL = "SELECT ShiftId, ShiftName, ShiftComment FROM tblShiftSystems WHERE ShiftName=?"

                ''Trying to load a newly created shift system which has only been put into the global structures,
                ''not yet the database, so return saying the shift IS loaded

                If _getShiftId(singleShiftName) <> -1 Then Return True

            End If

			'Using WL Access database

			If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
			' The shared connection is reused and only opened when closed.
			If gvAccessCn.State = ConnectionState.Closed Then
				gvAccessCn.ConnectionString = AccessConString
				gvAccessCn.Open()
			End If

			Dim cmd As OleDb.OleDbCommand
			Dim gvDataReader As OleDb.OleDbDataReader
			Dim shiftIdText As String

			Try

				cmd = New OleDb.OleDbCommand(strSQL, gvAccessCn)
				If singleShiftName <> "" Then cmd.Parameters.AddWithValue("ShiftName", singleShiftName)
				gvDataReader = cmd.ExecuteReader

			Catch ex As Exception

				MsgBox("Error reading tblShiftSystems " & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
				Return False

			End Try

			Do While gvDataReader.Read = True

				Dim shiftId As Integer = 0
				Dim shiftName As String = ""
				Dim shiftComment As String = ""
				' Rows with a null id or name are skipped.
				If Not IsDBNull(gvDataReader("ShiftId")) And Not IsDBNull(gvDataReader("ShiftName")) Then

					shiftId = CInt(gvDataReader("ShiftId"))
					shiftName = CStr(gvDataReader("shiftName"))
					If Not IsDBNull(gvDataReader("shiftComment")) Then shiftComment = CStr(gvDataReader("shiftComment"))

					Dim thisShift As New shift
					thisShift.id = shiftId
					thisShift.name = shiftName
					thisShift.comment = shiftComment
					_shifts.Add(thisShift)

                End If

            Loop

			gvDataReader.Close()

			''Get the new shiftId if loading a single shift from name

            shiftIdText = ""

            ' The element query needs the id of the shift just read. If the name did not come
            ' back, nothing more is loaded.
            If singleShiftName <> "" Then

                Dim gotShift As Boolean = False
                For Each thisShift As shift In _shifts
                    If thisShift.name.ToUpper = singleShiftName.ToUpper Then
                        gotShift = True
                        shiftIdText = thisShift.id.ToString
                    End If
                Next
                If gotShift = False Then
                    cmd.Dispose()
                    Return False
                End If

            End If

			'Then pick up all the shift system element (times) which make up the shift
            If singleShiftName = "" Then
                strSQL = "SELECT pk, ShiftId, ShiftElementDayOfWeek, ShiftElementStart, ShiftElementEnd, ShiftElementReactionTime, ShiftElementAvailability FROM tblShiftSystemElements"
            Else
                strSQL = "SELECT pk, ShiftId, ShiftElementDayOfWeek, ShiftElementStart, ShiftElementEnd, ShiftElementReactionTime, ShiftElementAvailability FROM tblShiftSystemElements WHERE ShiftId=" & shiftIdText & " ORDER BY ShiftElementStart"
            End If

            Try
                ' The command is reused, so the ShiftName parameter from the first query must go.
                cmd.Parameters.Clear()
                cmd.CommandText = strSQL
                gvDataReader = cmd.ExecuteReader
			Catch ex As Exception
				MsgBox("Error reading tblShiftElements " & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
				cmd.Dispose()
				Return False
			End Try


			Do While gvDataReader.Read = True
				' A row that fails conversion is skipped, and the remaining rows still load.
				Try

					Dim shiftId As Integer = CInt(gvDataReader("ShiftId"))
					Dim dayOfWeek As String = CStr(gvDataReader("ShiftElementDayOfWeek"))
					Dim startTime As Date = CDate(gvDataReader("ShiftElementStart"))
					Dim endTime As Date = CDate(gvDataReader("ShiftElementEnd"))
					Dim reactionTime As Double = CDbl(gvDataReader("ShiftElementReactionTime"))
					Dim availability As Integer = 100
					If Not IsDBNull(gvDataReader("ShiftElementAvailability")) Then
						availability = CInt(gvDataReader("ShiftElementAvailability"))
					End If
					' Out-of-range values are clamped. For example, 130 becomes 100 and -5 becomes
					' 0.
					If availability < 0 Then availability = 0
					If availability > 100 Then availability = 100

					Dim thisShiftElement As New shiftElement
					thisShiftElement.shiftId = shiftId
					thisShiftElement.dayOfWeek = dayOfWeek
					thisShiftElement.reactionTime = reactionTime
					thisShiftElement.startTime = startTime.ToOADate
					thisShiftElement.endTime = endTime.ToOADate
					thisShiftElement.availability = availability
					_elements.Add(thisShiftElement)

				Catch ex As Exception

				End Try

			Loop

			gvDataReader.Close()
			cmd.Dispose()

			Return True

		End If

    End Function

    Public Function loadNamedShift(ByVal shiftName As String) As Boolean
        If shiftName = "" Then Throw New ApplicationException("No shift name specified to loadNamedShift")
        Return _loadShifts(shiftName)
    End Function

    ''Get the identifier integer for a shift from its name
    ''NB this picks up whatever shift definitions are stored in memory, rather than the ones in the database
    Public Function getShiftId(ByVal shiftName As String) As Integer
        If shiftName = "" Then Throw New ApplicationException("No shift name specified to getShiftId")
        Return _getShiftId(shiftName)
    End Function
    ''' <summary>
    ''' Case-insensitive match on name. It returns -1 both when the name is unknown and for the
    ''' unsaved new shift, whose id is -1.
    ''' </summary>
    Private Function _getShiftId(ByVal shiftName As String) As Integer

        For Each thisShift As shift In _shifts
            If thisShift.name.ToUpper = shiftName.ToUpper Then
                Return thisShift.id
            End If
        Next
        Return -1

    End Function

    ''Brand new shift definition not yet saved to the database - will only be one
    Private Sub _getNewShiftName(ByRef shiftName As String, ByRef shiftComment As String)

        shiftName = ""
        shiftComment = ""

        For Each thisShift As shift In _shifts
            If thisShift.id = -1 Then
                shiftName = thisShift.name
                shiftComment = thisShift.comment
                Return
            End If
        Next

    End Sub


    Public Function getShiftComment(ByVal shiftName As String) As String
        For Each thisShift As shift In _shifts
            If thisShift.name.ToUpper = shiftName.ToUpper Then
                Return thisShift.comment
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' shift is a structure, so the item is copied out, changed and written back into the list.
    ''' </summary>
    Private Sub _setShiftComment(ByVal shiftId As Integer, ByVal shiftComment As String)
        For i As Integer = 0 To _shifts.Count - 1
            If _shifts.Item(i).id = shiftId Then
                Dim thisShift As shift = _shifts.Item(i)
                thisShift.comment = shiftComment
                _shifts.Item(i) = thisShift
                Return
            End If
        Next
    End Sub

	''Only if using the new shift system - no point deleting from database using old shift system
	''as it would only recreate the whole shift definition always on
	Sub deleteShift(ByVal shiftName As String)

        If gvCompatOldShiftSystems Then Return
        Dim shiftId As Integer = _getShiftId(shiftName)
        ' An unknown name changes nothing.
        If shiftId = -1 Then Return

		'Using WL Access database

		If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
		If gvAccessCn.State = ConnectionState.Closed Then
			gvAccessCn.ConnectionString = AccessConString
			gvAccessCn.Open()
		End If

        'Save to the database
        Dim conTransaction As OleDb.OleDbTransaction
        Dim cmd As New OleDb.OleDbCommand
        ' Both deletes share one transaction, so either both tables lose the shift or, on any
        ' error, neither does. The in-memory lists are left as they are.
        conTransaction = gvAccessCn.BeginTransaction
        Try
            cmd.Connection = gvAccessCn
            cmd.Transaction = conTransaction

            cmd.CommandText = "DELETE FROM tblShiftSystems WHERE ShiftId=" & (shiftId)
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM tblShiftSystemElements WHERE ShiftId=" & (shiftId)
            cmd.ExecuteNonQuery()

            conTransaction.Commit()
        Catch ex As Exception
            conTransaction.Rollback()
            MsgBox("Error deleting shift " & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Try
        cmd.Dispose()

    End Sub

    ''Formats the shift into a Grid for modification/viewing
    Public Sub loadNamedShiftIntoGrid(ByVal shiftName As String, ByVal dgvControl As DataGridView)
        If shiftName = "" Then Throw New ApplicationException("No shift name specified to loadNamedShiftIntoGrid")
        ''Load this up from the definitions in the database
        If _loadShifts(shiftName) = True Then
            Dim shiftId As Integer = _getShiftId(shiftName)
            ' Days are always added Monday to Sunday, whatever order the elements are in. Within a
            ' day, rows follow list order.
            addDayToGrid(shiftId, "Monday", dgvControl)
            addDayToGrid(shiftId, "Tuesday", dgvControl)
            addDayToGrid(shiftId, "Wednesday", dgvControl)
            addDayToGrid(shiftId, "Thursday", dgvControl)
            addDayToGrid(shiftId, "Friday", dgvControl)
            addDayToGrid(shiftId, "Saturday", dgvControl)
            addDayToGrid(shiftId, "Sunday", dgvControl)
        End If
    End Sub
	Private Sub addDayToGrid(ByVal shiftId As Integer, ByVal dayName As String, ByVal dgvControl As DataGridView)

		'Retrieve each slot for this day of the week for this shift into the grid
		For Each shiftElement As shiftElement In _elements
			If shiftElement.shiftId = shiftId And shiftElement.dayOfWeek = dayName Then
				Dim newrow As New DataGridViewRow
				dgvControl.Rows.Add(newrow)
				' The added row lands just above the grid's trailing blank entry row, hence Count
				' - 2.
				Dim i As Integer = dgvControl.Rows.Count - 2
				dgvControl.Rows(i).Cells("Day").Value = shiftElement.dayOfWeek
				dgvControl.Rows(i).Cells("Start").Value = DateTime.FromOADate(shiftElement.startTime)
				dgvControl.Rows(i).Cells("End").Value = DateTime.FromOADate(shiftElement.endTime)
				dgvControl.Rows(i).Cells("Reaction").Value = shiftElement.reactionTime.ToString
				dgvControl.Rows(i).Cells("Availability").Value = shiftElement.availability.ToString
			End If
		Next

    End Sub

    ''Doing "Save As" on a named shift - don't update original, just the new one
    Public Sub makeCopyOfShiftInDatabase(ByVal fromName As String, ByVal newName As String, ByVal newComment As String)

        ''Fetch the original shift and everything above should be loaded into the memory-structures (_shifts, _elements etc)
        Dim loadedShiftid As Integer = _getShiftId(fromName)

        ''Create the new shift system name in the memory structure
        Dim insertedShiftItemId As Integer = Globals.insertShiftName(newName, newComment)

        ' A -1 from either lookup means there is nothing to copy elements to or from.
        If Not loadedShiftid = -1 And Not insertedShiftItemId = -1 Then

            'Create all the elements (if any !) of the original shift
            For Each thisElement As shiftElement In _elements
				If thisElement.shiftId = loadedShiftid Then
					insertShiftElement(insertedShiftItemId, thisElement.dayOfWeek, DateTime.FromOADate(thisElement.startTime), DateTime.FromOADate(thisElement.endTime), thisElement.reactionTime, thisElement.availability)
				End If
            Next

        End If

    End Sub

    ''Commits one (brand new, not yet saved) shift to the database
    Public Sub writeNewShiftToDatabase()

        ''Strip out the name and comment for the NEW shift
        Dim shiftName As String = ""
        Dim shiftComment As String = ""
        _getNewShiftName(shiftName, shiftComment)

        If Not shiftName = "" Then

            ''Get the shift Id for the NEW shift when saved, put back into the NEW shift struct 
            Dim shiftId As Integer = Globals.insertShiftName(shiftName, shiftComment)

            For i As Integer = 0 To _elements.Count - 1

                Dim thisElement As shiftElement = _elements.Item(i)
                ' Only elements of the unsaved shift, id -1, are written under the newly obtained
                ' id.
                If thisElement.shiftId = -1 Then
                    insertShiftElement(shiftId, thisElement.dayOfWeek, DateTime.FromOADate(thisElement.startTime), DateTime.FromOADate(thisElement.endTime), thisElement.reactionTime, thisElement.availability)
                    thisElement.shiftId = shiftId
                    _elements.Item(i) = thisElement
                End If

            Next

            For i As Integer = 0 To _shifts.Count - 1
                If _shifts.Item(i).id = -1 Then
                    Dim thisShift As shift = _shifts.Item(i)
                    thisShift.id = shiftId
                    _shifts.Item(i) = thisShift
                End If
            Next

        End If

    End Sub

    ''Updates one shift in the database (and the in memory structures of course)
    Public Sub updateExistingShiftInDatabase(ByVal shiftName As String, ByVal newComment As String)

        ''Change the comment for that shift in the database
        Dim shiftId As Integer = _getShiftId(shiftName)

        If Not shiftId = -1 Then

            Dim strSQL As New StringBuilder
            strSQL.Append("UPDATE tblShiftSystems SET ShiftComment = '")
            ' Single quotes are doubled so the comment stays inside its SQL string literal.
            strSQL.Append(newComment.Replace("'", "''"))
            strSQL.Append("' WHERE ShiftId=")
            strSQL.Append(CStr(shiftId))
            ExecuteSql(strSQL.ToString, True, 0)

            ''Remove all the existing elements from the database
            Dim strSQL2 As String = "DELETE FROM tblShiftSystemElements WHERE ShiftId=" & CStr(shiftId)
            ExecuteSql(strSQL2, True, 0)

            ''Write all the existing elements to the database
            For Each thisElement As shiftElement In _elements
                If thisElement.shiftId = shiftId Then
                    insertShiftElement(shiftId, thisElement.dayOfWeek, DateTime.FromOADate(thisElement.startTime), DateTime.FromOADate(thisElement.endTime), thisElement.reactionTime, thisElement.availability)
                End If
            Next

        End If

    End Sub
	''' <summary>
	''' The reaction time is appended in invariant-culture form, other values with their
	''' current-culture text form, and the times are quoted as strings for the database to parse.
	''' </summary>
	Private Sub insertShiftElement(ByVal shiftId As Integer, ByVal dayName As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal reactionTime As Double, ByVal availability As Integer)
		Dim strSQL As StringBuilder
		strSQL = New StringBuilder
		strSQL.Append("INSERT INTO tblShiftSystemElements (ShiftElementReactionTime, ShiftId, ShiftElementStart, ShiftElementEnd, ShiftElementDayOfWeek, ShiftElementAvailability) VALUES ( ")
		strSQL.Append(reactionTime.ToString(System.Globalization.CultureInfo.InvariantCulture))
		strSQL.Append(", ")
		strSQL.Append(CStr(shiftId))
		strSQL.Append(", '")
		strSQL.Append(startTime)
		strSQL.Append("', '")
		strSQL.Append(endTime)
		strSQL.Append("', '")
		strSQL.Append(Replace(dayName, "'", "''"))
		strSQL.Append("', ")
		strSQL.Append(CStr(availability))
		strSQL.Append(")")
        ExecuteSql(strSQL.ToString, True, 0)
	End Sub

  	''Get the shift information held in the data grid and put it into the in-memory shift structure
	''This does not commit it to the database
	Public Function loadShiftFromGrid(ByVal shiftName As String, ByVal shiftComment As String, ByVal dgvCon As DataGridView) As Boolean

		If shiftName = "" Then
            topMostMsgBox("No shift name entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return False
        End If

        ' A count of 1 means only the grid's blank entry row is present.
        If dgvCon.Rows.Count = 1 Then
            topMostMsgBox("Shift does not contain any elements", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return False
        End If

        ''Any existing new shift in the memory structure with shiftId of -1 (unsaved) should be removed, otherwise 
        ''any "new" shift names will be accumulated from edits each time around
        For i As Integer = _shifts.Count - 1 To 0 Step -1
            If _shifts.Item(i).id = -1 Then _shifts.RemoveAt(i)
        Next
        For i As Integer = _elements.Count - 1 To 0 Step -1
            If _elements.Item(i).shiftId = -1 Then _elements.RemoveAt(i)
        Next

		For Each row As DataGridViewRow In dgvCon.Rows
			Dim startTime As Double = timeOnlyFromDateTimeString(CStr(row.Cells("Start").Value))
			Dim endTime As Double = timeOnlyFromDateTimeString(CStr(row.Cells("End").Value))
			' A slot cannot cross midnight. Equal start and end is allowed.
			If endTime < startTime Then topMostMsgBox("End times must be later than Start times", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle) : Return False
			'Check the reactiontime is a number OK
			Try
				' Trial conversion only, to reject a non-numeric reaction time before memory is
				' changed.
				Dim rt As Double = CType(row.Cells("Reaction").Value, Double)
			Catch ex As Exception
				topMostMsgBox("Reaction time not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
				Return False
			End Try
			Try
				Dim av As Integer = CType(row.Cells("Availability").Value, Integer)
			Catch ex As Exception
				topMostMsgBox("Availability not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
				Return False
			End Try
		Next

		Dim shiftId As Integer = _getShiftId(shiftName)
		'If the shift pattern is new (i.e. not yet in the database) create a new shift
        If shiftId = -1 Then
            Dim newShift As New shift
            newShift.id = -1
            newShift.name = shiftName
            newShift.comment = shiftComment
            _shifts.Add(newShift)
        Else 'else just amend the existing one
            _setShiftComment(shiftId, shiftComment)
			'Delete any existing shift elements so that new ones can be inserted
            For i As Integer = _elements.Count - 1 To 0 Step -1
                If _elements.Item(i).shiftId = shiftId Then _elements.RemoveAt(i)
            Next
        End If

        'Create all the elements of the shift
        For Each row As DataGridViewRow In dgvCon.Rows
            ' Skips the blank entry row, whose empty Day value equals "".
            If row.Cells("Day").Value <> "" Then
				Dim thiselement As New shiftElement
				thiselement.shiftId = shiftId
				thiselement.dayOfWeek = CType(row.Cells("Day").Value, String)
				thiselement.startTime = timeOnlyFromDateTimeString(CStr(row.Cells("Start").Value))
				thiselement.endTime = timeOnlyFromDateTimeString(CStr(row.Cells("End").Value))
				thiselement.reactionTime = CType(row.Cells("Reaction").Value, Double)
				thiselement.availability = CType(row.Cells("Availability").Value, Integer)
				If thiselement.availability < 0 Then thiselement.availability = 0
				If thiselement.availability > 100 Then thiselement.availability = 100
				_elements.Add(thiselement)
			End If
        Next

        Return True

    End Function


    ''' <summary>
    ''' Appends to the caller's lists without clearing them. starts and ends stay paired by index.
    ''' </summary>
    Public Sub getShiftDaySlots(ByVal shiftId As Integer, ByVal dayName As String, ByVal starts As List(Of Double), ByVal ends As List(Of Double))

        For Each thiselement As shiftElement In _elements
            If thiselement.shiftId = shiftId And thiselement.dayOfWeek = dayName Then
                starts.Add(thiselement.startTime)
                ends.Add(thiselement.endTime)
            End If
        Next

	End Sub

End Class
