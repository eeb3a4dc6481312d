''' <summary>
''' Models a named set of time bands. A header row in tblNamedPeriods holds the key, name and
''' comment, and one row per element in tblNamedPeriodElements is linked by entPK. Loading by name
''' reads the header first and then its elements by key. The elements can be shown in a DataGridView
''' or rebuilt from one, and InsertIntoDatabase writes a new header and then one INSERT per element
''' built by namedPeriodElement.sqlInsert. Each element keeps its start and end times as OLE
''' Automation date values, its days as a string of day letters, and optional from/to day, month and
''' year values where -1 means unset. The grid column names and the day letters are shared by
''' loading, display, grid reading and SQL building, so they must change together.
''' </summary>
Public Class namedPeriod
    ' load, save, input and output named periods. For use by any object make use of timebands

    Private _key As Integer = -1
    Private _name As String = ""
    Private _comment As String = ""
    ''' <summary>
    ''' The list object is created once and never replaced. Database loading appends to it, grid
    ''' loading clears it first, and the elements property hands out this same instance.
    ''' </summary>
    Private _elements As New List(Of namedPeriodElement)

    ''' <summary>
    ''' A blank or whitespace name gives an empty period with no database access. Otherwise the
    ''' period is loaded, and the grid is filled only when the load succeeds and a grid was passed.
    ''' A failed load is silent here: the name is kept and the key stays -1.
    ''' </summary>
    Public Sub New(Optional ByVal name As String = "", Optional dgv As DataGridView = Nothing)
        _name = name
        If Not String.IsNullOrWhiteSpace(name) Then
            ' _load returns False either when no header row matches the name or when reading the
            ' elements fails.
            If _load(_name) Then
                If Not IsNothing(dgv) Then
                    _loadElementsIntoGrid(dgv)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The header must be read first, because the element query filters on the _key that it sets.
    ''' </summary>
    Private Function _load(ByVal name As String) As Boolean
        ' gets itself from the database. return true if successfull

        ' get the base data
        If Not _getKeyAndCommentFromDatabase(name) Then
            Return False
        End If

        ' get the elements
        Return _getElementsFromDatabase()
    End Function

    Private Function _getKeyAndCommentFromDatabase(name As String) As Boolean
        ' gets itself from the database. return true if successfull

        Dim strs As List(Of String) = readSingleRecordFromDatabase("tblNamedPeriods", "entPK, entName, entComment", String.Format("entName='{0}'", name.Replace("'", "''")), True)
        ' Single quotes in the name are doubled inside the filter, so a name such as Week's End is
        ' sent as 'Week''s End'. An empty result means no match. Otherwise the fields come back in
        ' the order key, name, comment, and the stored spelling of the name replaces the one
        ' passed in.
        If strs.Count > 0 Then
            _key = CInt(strs(0))
            _name = strs(1)
            ' A null comment is compared here as the text "NULL" and stored as "".
            If Not strs(2) = "NULL" Then
                _comment = strs(2)
            Else
                _comment = ""
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds elements from the rows whose entPK equals _key and appends them to the existing list,
    ''' so calling it twice would duplicate them. Only _load calls it, once per load.
    ''' </summary>
    Private Function _getElementsFromDatabase() As Boolean
        ' get the fields
        Dim sql = "SELECT StartTime, EndTime, Days, FromDay, FromMonth, FromYear, ToDay, ToMonth, ToYear " _
            & "FROM tblNamedPeriodElements " _
            & "WHERE entPK = " & _key

        ' The shared connection is created on first use, and its connection string is set only
        ' while it is closed. It is left open after the read.
        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDb.OleDbConnection
        End If
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim cmd As OleDb.OleDbCommand
        Dim reader As OleDb.OleDbDataReader
        Try
            cmd = New OleDb.OleDbCommand(sql, gvAccessCn)
            reader = cmd.ExecuteReader()
            ' Each row becomes an element through the reader constructor, which relies on the
            ' column order of the SELECT above.
            If reader.HasRows Then
                While reader.Read()
                    Dim namedPeriod = New namedPeriodElement(reader)
                    _elements.Add(namedPeriod)
                End While
            End If
        Catch ex As Exception
            ' On failure the reader and command are closed, a message is shown and False is
            ' returned. Any elements read before the error stay in the list.
            If reader IsNot Nothing Then reader.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            MsgBox("Error reading tblNamedPeriodElements " & vbNewLine & ex.Message, vbCritical, gvMsgBoxTitle)
            Return False
        End Try

        ' The reader and command are released on success as well, but the shared connection stays
        ' open for later use.
        reader.Close()
        cmd.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Replaces all grid rows with one row per element. Only non-default values are written into
    ''' cells, so unset dates show as blank.
    ''' </summary>
    Private Sub _loadElementsIntoGrid(dgv As DataGridView)
        dgv.Rows.Clear()

        For Each element As namedPeriodElement In _elements
            Dim dgvr As New DataGridViewRow
            dgv.Rows.Add(dgvr)

            With element
                ' Count - 2 addresses the row just added, which sits above the grid's trailing
                ' new-row entry. After the first Add, for example, Count is 2 and the new row is
                ' index 0.
                Dim idxRow = dgv.Rows.Count - 2
                ' Stored OLE Automation doubles are turned back into Date values for display. A
                ' value of 0.5 appears as 12:00.
                dgv.Rows(idxRow).Cells("StartTime").Value = Date.FromOADate(.startTime)
                dgv.Rows(idxRow).Cells("endTime").Value = Date.FromOADate(.endTime)
                ' Checkboxes are only ever set to True here. Unticked days keep the new row's
                ' empty cell value.
                If .monday Then dgv.Rows(idxRow).Cells("chkMonday").Value = True
                If .tuesday Then dgv.Rows(idxRow).Cells("chkTuesday").Value = True
                If .wednesday Then dgv.Rows(idxRow).Cells("chkWednesday").Value = True
                If .thursday Then dgv.Rows(idxRow).Cells("chkThursday").Value = True
                If .friday Then dgv.Rows(idxRow).Cells("chkFriday").Value = True
                If .saturday Then dgv.Rows(idxRow).Cells("chkSaturday").Value = True
                If .sunday Then dgv.Rows(idxRow).Cells("chkSunday").Value = True
                ' -1 means unset and leaves the cell empty. Months are shown by name through
                ' monthNameFromNo, while days and years are shown as text.
                If Not .fromDay = -1 Then dgv.Rows(idxRow).Cells("cbFromDay").Value = .fromDay.ToString
                If Not .fromMonth = -1 Then dgv.Rows(idxRow).Cells("cbFromMonth").Value = monthNameFromNo(.fromMonth)
                If Not .fromYear = -1 Then dgv.Rows(idxRow).Cells("textFromYear").Value = .fromYear.ToString
                If Not .toDay = -1 Then dgv.Rows(idxRow).Cells("cbToDay").Value = .toDay.ToString
                If Not .toMonth = -1 Then dgv.Rows(idxRow).Cells("cbToMonth").Value = monthNameFromNo(.toMonth)
                If Not .toYear = -1 Then dgv.Rows(idxRow).Cells("textToYear").Value = .toYear.ToString
            End With
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the element list from the grid. Rows with an empty start-time cell are skipped,
    ''' which includes the grid's blank new row. The first row that fails validation stops the loop
    ''' with False, leaving earlier rows' elements in the list.
    ''' </summary>
    Private Function _createElementsFromGrid(dgv As DataGridView) As Boolean
        _elements.Clear()
        Dim row = 0
        For Each dgvr As DataGridViewRow In dgv.Rows
            row = row + 1
            If Not IsNothing(dgvr.Cells("startTime").Value) Then
                Dim namedPeriodElement As New namedPeriodElement
                If namedPeriodElement.loadFromGridRow(dgvr) Then
                    _elements.Add(namedPeriodElement)
                Else
                    Return False
                End If
            End If
        Next
        ' A grid with no usable rows is rejected, so a saved period always has at least one
        ' element.
        If _elements.Count = 0 Then
            topMostMsgBox("Named Period does not contain any elements", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Writes a new header and then its elements. The key comes from insertModellingSetEntityName
    ''' and is stored in _key for the element rows.
    ''' </summary>
    Public Function InsertIntoDatabase() As Boolean
        ' get the modelling set key
        _key = insertModellingSetEntityName(ModellingSet.NamedPeriods, _name, _comment, "")
        ' -1 is treated as a failed header insert, and then no elements are written. If an element
        ' insert fails later, the header row remains in the database.
        If Not _key = -1 Then
            ' insert the periods
            If _insertElementsIntoDatabase() Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Runs one INSERT per element in list order and stops at the first failure. Rows inserted
    ''' before that failure are not removed.
    ''' </summary>
    Private Function _insertElementsIntoDatabase() As Boolean
        For Each element As namedPeriodElement In _elements
            Dim insertSql As String = element.sqlInsert(_key)

            ' execute that sql
            If Not ExecuteSql(insertSql, True, 0) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns False when the grid contents were rejected; a message has already been shown to the
    ''' user by then.
    ''' </summary>
    Public Function loadFromGrid(dgv As DataGridView) As Boolean
        Return _createElementsFromGrid(dgv)
    End Function

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property Comment As String
        Get
            Return _comment
        End Get
        Set(value As String)
            _comment = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, so changes made by callers change what InsertIntoDatabase writes.
    ''' </summary>
    Public ReadOnly Property elements As List(Of namedPeriodElement)
        Get
            Return _elements
        End Get
    End Property


End Class

''' <summary>
''' Every numeric field defaults to -1, which counts as unset. sqlInsert leaves such fields out and
''' the grid shows them blank.
''' </summary>
Public Class namedPeriodElement

    ' holds the data for a single element of a list of named periods
    ' holds data in a time band - id days, start & end time, from date & to date
    ' logic of how the data is to be used are stored elsewhere

    Private _days As String = "" ' eg MhWFSu - day letters of days that tihs applies
    ''' <summary>
    ''' Times are OLE Automation date values; for example, 0.375 is 09:00.
    ''' </summary>
    Private _startTime As Double = -1
    Private _endTime As Double = -1
    Private _fromDay As Integer = -1
    Private _fromMonth As Integer = -1
    Private _fromYear As Integer = -1
    Private _toDay As Integer = -1
    Private _toMonth As Integer = -1
    Private _toYear As Integer = -1


    ''' <summary>
    ''' Creates an empty element that loadFromGridRow then fills.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Columns are read by position, so this must match the SELECT order in
    ''' namedPeriod._getElementsFromDatabase. The two time columns are converted without a null
    ''' check.
    ''' </summary>
    Sub New(oledatareader As OleDb.OleDbDataReader)
        ' load in class properties from row in access database using a datareader

        ' first two columns, start and end time, non null
        Dim dt As Date = CDate(oledatareader(0))
        _startTime = dt.ToOADate
        dt = CDate(oledatareader(1))
        _endTime = dt.ToOADate
        ' A null column keeps its default, "" for days or -1 for the dates.
        If Not IsDBNull(oledatareader(2)) Then _days = oledatareader(2).ToString
        If Not IsDBNull(oledatareader(3)) Then _fromDay = CInt(oledatareader(3))
        If Not IsDBNull(oledatareader(4)) Then _fromMonth = CInt(oledatareader(4))
        If Not IsDBNull(oledatareader(5)) Then _fromYear = CInt(oledatareader(5))
        If Not IsDBNull(oledatareader(6)) Then _toDay = CInt(oledatareader(6))
        If Not IsDBNull(oledatareader(7)) Then _toMonth = CInt(oledatareader(7))
        If Not IsDBNull(oledatareader(8)) Then _toYear = CInt(oledatareader(8))

    End Sub

    ''' <summary>
    ''' A blank or whitespace days argument leaves the string empty, so no day is selected.
    ''' </summary>
    Sub New(startTime As Double, endTime As Double, Optional days As String = "")

        ' first two columns, start and end time, non null
        _startTime = startTime
        _endTime = endTime

        If Not String.IsNullOrWhiteSpace(days) Then
            _days = days
        End If
    End Sub

    ''' <summary>
    ''' Each day is one letter in _days. Thursday is "h" and Sunday is "u", so they differ from
    ''' Tuesday "T" and Saturday "S". Setting True appends the letter if it is missing, and setting
    ''' False removes it. Letter order follows the order of setting: ticking friday and then monday
    ''' gives "FM".
    ''' </summary>
    Public Property monday() As Boolean
        Get
            Return _days.Contains("M")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("M") Then
                    _days = _days & "M"
                End If
            Else
                If _days.Contains("M") Then
                    _days = _days.Replace("M", String.Empty)
                End If
            End If
        End Set
    End Property

    Public Property tuesday() As Boolean
        Get
            Return _days.Contains("T")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("T") Then
                    _days = _days & "T"
                End If
            Else
                If _days.Contains("T") Then
                    _days = _days.Replace("T", String.Empty)
                End If
            End If
        End Set
    End Property

    Public Property wednesday() As Boolean
        Get
            Return _days.Contains("W")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("W") Then
                    _days = _days & "W"
                End If
            Else
                If _days.Contains("W") Then
                    _days = _days.Replace("W", String.Empty)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' "h" is lowercase to keep it distinct from Tuesday's "T".
    ''' </summary>
    Public Property thursday() As Boolean
        Get
            Return _days.Contains("h")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("h") Then
                    _days = _days & "h"
                End If
            Else
                If _days.Contains("h") Then
                    _days = _days.Replace("h", String.Empty)
                End If
            End If
        End Set
    End Property

    Public Property friday() As Boolean
        Get
            Return _days.Contains("F")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("F") Then
                    _days = _days & "F"
                End If
            Else
                If _days.Contains("F") Then
                    _days = _days.Replace("F", String.Empty)
                End If
            End If
        End Set
    End Property

    Public Property saturday() As Boolean
        Get
            Return _days.Contains("S")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("S") Then
                    _days = _days & "S"
                End If
            Else
                If _days.Contains("S") Then
                    _days = _days.Replace("S", String.Empty)
                End If
            End If
        End Set
    End Property

    Public Property sunday() As Boolean
        Get
            Return _days.Contains("u")
        End Get
        Set(value As Boolean)
            If value = True Then
                If Not _days.Contains("u") Then
                    _days = _days & "u"
                End If
            Else
                If _days.Contains("u") Then
                    _days = _days.Replace("u", String.Empty)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns "*" when all seven letters are present; otherwise it returns the raw
    ''' letters. The setter stores the value without checking it, and the day properties only look
    ''' for their own letters.
    ''' </summary>
    Public Property daysFlag() As String ' used to get or save a days flag of MTWhFSu
        Get
            If Me.allDays Then
                Return "*"
            Else
                Return _days
            End If
        End Get
        Set(value As String)
            _days = value
        End Set
    End Property


    ''' <summary>
    ''' True only when all seven letters are present, in any order. Setting it writes the fixed
    ''' order "MTWhFSu" or clears every day.
    ''' </summary>
    Public Property allDays() As Boolean
        Get
            Return (Me.monday And Me.tuesday And Me.wednesday And Me.thursday And Me.friday And Me.saturday And Me.sunday)
        End Get
        Set(value As Boolean)
            If value = True Then
                _days = "MTWhFSu"
            Else
                _days = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Keeps 1 to 31 and stores -1 for anything else. The value is not checked against the month,
    ''' so 31 with month 2 is accepted. loadFromGridRow writes _fromDay directly and does not pass
    ''' through this check.
    ''' </summary>
    Public Property fromDay() As Integer
        Get
            Return _fromDay
        End Get
        Set(value As Integer)
            If value > 0 And value < 32 Then
                _fromDay = value
            Else
                _fromDay = -1
            End If
        End Set
    End Property

    Public Property fromMonth() As Integer
        Get
            Return _fromMonth
        End Get
        Set(value As Integer)
            If value > 0 And value < 13 Then
                _fromMonth = value
            Else
                _fromMonth = -1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any positive year is kept, while 0 or a negative year becomes -1.
    ''' </summary>
    Public Property fromYear() As Integer
        Get
            Return _fromYear
        End Get
        Set(value As Integer)
            If value > 0 Then
                _fromYear = value
            Else
                _fromYear = -1
            End If
        End Set
    End Property

    Public Property toDay() As Integer
        Get
            Return _toDay
        End Get
        Set(value As Integer)
            If value > 0 And value < 32 Then
                _toDay = value
            Else
                _toDay = -1
            End If
        End Set
    End Property

    Public Property toMonth() As Integer
        Get
            Return _toMonth
        End Get
        Set(value As Integer)
            If value > 0 And value < 13 Then
                _toMonth = value
            Else
                _toMonth = -1
            End If
        End Set
    End Property

    Public Property toYear() As Integer
        Get
            Return _toYear
        End Get
        Set(value As Integer)
            If value > 0 Then
                _toYear = value
            Else
                _toYear = -1
            End If
        End Set
    End Property

    Public Property startTime As Double
        Get
            Return _startTime
        End Get
        Set(value As Double)
            _startTime = value
        End Set
    End Property

    Public Property endTime As Double
        Get
            Return _endTime
        End Get
        Set(value As Double)
            _endTime = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first problem with a message and False.
    ''' Fields assigned before that point stay set on this object.
    ''' </summary>
    Public Function loadFromGridRow(dgvr As DataGridViewRow) As Boolean
        ' loads this object from a named periods datagridview row
        Try
            ' Both times come from timeOnlyFromDateTimeString. Equal times are rejected as well as
            ' reversed ones, so 09:00 to 09:00 fails.
            _startTime = Globals.timeOnlyFromDateTimeString(CStr(dgvr.Cells("startTime").Value))
            _endTime = Globals.timeOnlyFromDateTimeString(CStr(dgvr.Cells("endTime").Value))
            ' check that the end time is not before the start time
            If _startTime >= _endTime Then
                topMostMsgBox("End time must be later than start time", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Return False
            End If

            ' An empty checkbox cell converts to False, so an untouched row ends up with no days
            ' and is rejected by the check below.
            monday = CBool(dgvr.Cells("chkMonday").Value)
            tuesday = CBool(dgvr.Cells("chkTuesday").Value)
            wednesday = CBool(dgvr.Cells("chkWednesday").Value)
            thursday = CBool(dgvr.Cells("chkThursday").Value)
            friday = CBool(dgvr.Cells("chkFriday").Value)
            saturday = CBool(dgvr.Cells("chkSaturday").Value)
            sunday = CBool(dgvr.Cells("chkSunday").Value)

            ' check that something is ticked
            If Not monday And Not tuesday And Not wednesday And Not thursday And Not friday And Not saturday And Not sunday Then
                topMostMsgBox("No days are ticked", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Return False
            End If

            ' A blank day combo leaves -1 in place. Non-numeric text makes CInt throw, and the
            ' Catch below reports it.
            If Not IsNothing(dgvr.Cells("cbFromDay").Value) Then
                If dgvr.Cells("cbFromDay").Value <> "" Then
                    _fromDay = CInt(dgvr.Cells("cbFromDay").Value)
                End If
            End If
            If Not IsNothing(dgvr.Cells("cbFromMonth").Value) Then
                ' The month name is converted by monthNoFromName and stored without a range check.
                _fromMonth = monthNoFromName(CStr(dgvr.Cells("cbFromMonth").Value))
            End If
            ' The year must parse as an integer and be above 0, so "abc" and "0" are both
            ' rejected.
            If Not IsNothing(dgvr.Cells("textFromYear").Value) Then
                Dim year As Integer = -1
                If Not Integer.TryParse(CStr(dgvr.Cells("textFromYear").Value), year) Then
                    topMostMsgBox("From year is not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Return False
                Else
                    If year > 0 Then
                        _fromYear = year
                    Else
                        topMostMsgBox("From year is not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                        Return False
                    End If
                End If
            End If
            If Not IsNothing(dgvr.Cells("cbToDay").Value) Then
                If dgvr.Cells("cbToDay").Value <> "" Then
                    _toDay = CInt(dgvr.Cells("cbToDay").Value)
                End If
            End If
            If Not IsNothing(dgvr.Cells("cbToMonth").Value) Then
                _toMonth = monthNoFromName(CStr(dgvr.Cells("cbToMonth").Value))
            End If
            If Not IsNothing(dgvr.Cells("textToYear").Value) Then
                Dim year As Integer = -1
                If Not Integer.TryParse(CStr(dgvr.Cells("textToYear").Value), year) Then
                    topMostMsgBox("To year is not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Return False
                Else
                    If year > 0 Then
                        _toYear = year
                    Else
                        topMostMsgBox("To year is not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any conversion error raised above is shown as its message and turned into False.
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Builds the field list and the value list side by side, adding each optional column only when
    ''' it is set, so omitted columns take the table's defaults.
    ''' </summary>
    Public Function sqlInsert(entPk As Integer) As String
        Dim sbFields As New System.Text.StringBuilder
        Dim sbValues As New System.Text.StringBuilder


        sbFields.Append("INSERT INTO tblNamedPeriodElements (entPk, StartTime, EndTime")
        ' Invariant culture keeps the decimal point as "." whatever the machine locale, so 0.375
        ' is never written as 0,375.
        sbValues.Append(String.Format(System.Globalization.CultureInfo.InvariantCulture, " VALUES ( {0}, {1}, {2}", entPk, _startTime, _endTime))

        If Not _days = "" Then
            sbFields.Append(", days")
            sbValues.Append(", '")
            ' All seven letters in any order are written in the fixed order "MTWhFSu". The
            ' whitespace check also turns a days string of only spaces into all days.
            If Me.allDays Or String.IsNullOrWhiteSpace(_days) Then
                sbValues.Append("MTWhFSu")
            Else
                sbValues.Append(_days)
            End If
            sbValues.Append("'")
        End If

        ' Integer values have no decimal separator, so these fields need no culture setting.
        If Not _fromDay = -1 Then
            sbFields.Append(", fromDay")
            sbValues.Append(String.Format(", {0}", _fromDay))
        End If
        If Not _fromMonth = -1 Then
            sbFields.Append(", fromMonth")
            sbValues.Append(String.Format(", {0}", _fromMonth))
        End If
        If Not _fromYear = -1 Then
            sbFields.Append(", fromYear")
            sbValues.Append(String.Format(", {0}", _fromYear))
        End If
        If Not _toDay = -1 Then
            sbFields.Append(", toDay")
            sbValues.Append(String.Format(", {0}", _toDay))
        End If
        If Not _toMonth = -1 Then
            sbFields.Append(", toMonth")
            sbValues.Append(String.Format(", {0}", _toMonth))
        End If
        If Not _toYear = -1 Then
            sbFields.Append(", toYear")
            sbValues.Append(String.Format(", {0}", _toYear))
        End If


        sbFields.Append(")")
        sbValues.Append(")")


        ' For key 7, times 0.375 and 0.5 and days "MF", the result is INSERT INTO
        ' tblNamedPeriodElements (entPk, StartTime, EndTime, days) VALUES ( 7, 0.375, 0.5, 'MF').
        Return sbFields.ToString & sbValues.ToString

    End Function
End Class
