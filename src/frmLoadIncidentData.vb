Imports System.Data.OleDb
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Data > Import: loads an incident file and a callout file (delimited text, one record a line,
''' the first line a header) into tblIncidents, tblIncidentApplianceAssociation and the reference
''' tables they join on. Dates are read with the settings' DataDateFormat.
''' </summary>
Public Class frmLoadIncidentData
    ''' <summary>
    ''' Passed in by the caller and used by DatabaseOpen, the options dialog and the profile reads
    ''' that drive the callout time rules.
    ''' </summary>
    Private sis As MapModeller
    ''' <summary>Source incident number to IncidentNo, for the callouts of this import.</summary>
    Private ReadOnly _incidentNumbers As New Dictionary(Of String, Long)
    ''' <summary>
    ''' Collects skipped records, warnings and exception messages from both loads. LoadIncidents
    ''' also counts its entries toward progress, and the final report counts all of them.
    ''' </summary>
    Private ReadOnly _problems As New List(Of String)

    ''' <summary>
    ''' Keeps the desktop object for the later database and profile calls.
    ''' </summary>
    Public Sub New(ByVal sisDesktop As MapModeller)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sis = sisDesktop
    End Sub

    Private Sub frmLoadIncidentData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The form closes before showing when no database is open, so the import handlers can
        ' assume an open connection.
        If Not DatabaseOpen(sis) Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If
        Me.Text = $"Import data into {DatabaseName}"
    End Sub

    Private Sub cmdIncidentFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIncidentFile.Click
        txtIncidentFile.Text = BrowseFor("Incident file", txtIncidentFile.Text)
    End Sub

    Private Sub cmdCalloutFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCalloutFile.Click
        txtCalloutFile.Text = BrowseFor("Callout file", txtCalloutFile.Text)
    End Sub

    Private Function BrowseFor(title As String, current As String) As String
        Dim oFile = New OpenFileDialog With {.Title = title, .FileName = current, .CheckFileExists = True,
            .Filter = "Text files|*.csv;*.txt|All files|*.*"}
        ' A cancelled dialog returns the current path, so the text box keeps its old value.
        Return If(oFile.ShowDialog() = DialogResult.OK, oFile.FileName, current)
    End Function

    Private Sub cmdOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOptions.Click
        Dim options As New frmLoadCallsignOptions(sis)
        options.StartPosition = FormStartPosition.CenterParent
        options.ShowDialog()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        ' Either file may be left empty, so incidents and callouts can be imported alone or
        ' together.
        If txtIncidentFile.Text = "" AndAlso txtCalloutFile.Text = "" Then
            topMostMsgBox("Choose an incident file, a callout file or both", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        ' Only this run's problems are reported. _incidentNumbers is not cleared here, so numbers
        ' mapped by an earlier import in the same form stay available to callouts.
        _problems.Clear()
        Dim incidents = 0, callouts = 0
        Dim progress As New frmProcessing()
        progress.Text = "Importing data"
        progress.Show()
        Try
            ' Incidents load first so their numbers are in _incidentNumbers before any callout
            ' looks them up. A Cancel during incidents skips the callout file. An exception from
            ' reading a file ends the import, and its message becomes a problem.
            If txtIncidentFile.Text <> "" Then incidents = LoadIncidents(ReadRecords(txtIncidentFile.Text), progress)
            If txtCalloutFile.Text <> "" AndAlso Not progress.CancelClicked Then callouts = LoadCallouts(ReadRecords(txtCalloutFile.Text), progress)
        Catch ex As Exception
            _problems.Add(ex.Message)
        End Try
        progress.Close()
        progress.Dispose()
        ' Runs whether or not the import succeeded or was cancelled.
        SetBackwardCompatibilityFlags()
        Dim report As New Text.StringBuilder
        report.Append($"{incidents} incidents and {callouts} callouts imported into {DatabaseName}")
        ' The audit file gets every problem, while the message box lists at most the first 20.
        AuditFileWrite(report.ToString, True)
        For Each p In _problems
            AuditFileWrite(p, False)
        Next
        If _problems.Count > 0 Then
            report.Append($"{vbCrLf}{_problems.Count} records were not loaded or need attention:")
            For Each p In _problems.Take(20)
                report.Append(vbCrLf & p)
            Next
        End If
        topMostMsgBox(report.ToString, MessageBoxButtons.OK,
                      If(_problems.Count > 0, MessageBoxIcon.Exclamation, MessageBoxIcon.Information), gvMsgBoxTitle)
    End Sub

    ''' <summary>The records of a file after its header line, each field cleaned of control characters.</summary>
    Private Function ReadRecords(fileName As String) As List(Of String())
        Dim records As New List(Of String())
        Dim lines = IO.File.ReadAllLines(fileName)
        ' Starts at index 1 to skip the header and skips blank lines. Each remaining line is split
        ' at every comma, so a record has as many fields as its commas plus one.
        For i = 1 To lines.Length - 1
            If lines(i).Trim() = "" Then Continue For
            records.Add(lines(i).Split(","c).Select(Function(f) RemoveHexChars(f).Trim()).ToArray())
        Next
        Return records
    End Function

    Private Function Field(record As String(), position As Integer) As String
        ' Positions are 1-based. A position beyond the record gives an empty string: in a 5-field
        ' record, position 8 returns "".
        Return If(position <= record.Length, record(position - 1), "")
    End Function

    ''' <summary>The database number for a source incident number, by gvIncidentNumberScheme.</summary>
    Private Shared Function MakeIncidentNo(sourceNumber As String, incidentDate As Double) As Long
        ' Source number "1234" becomes 1234 under NONE. Under YYYY it gets the incident year's
        ' four digits prefixed. Under any other scheme except RETAIN it gets the year's last two
        ' digits, so a year ending in 21 gives 211234.
        Select Case gvIncidentNumberScheme
            Case "NONE"
                Return CLng(sourceNumber)
            Case "YYYY"
                Return CLng(Format(DateTime.FromOADate(incidentDate), "yyyy") & sourceNumber)
            Case "RETAIN"
                ' RETAIN reuses an earlier mapping for the same source number. Otherwise it
                ' allocates one above the highest stored number: highest 57 gives 58, and an empty
                ' table gives 1 because MAX returns DBNull.
                Dim existing = Scalar("SELECT IncidentNo FROM tblOriginalIncidentNumbers WHERE OriginalIncidentNumber = ?", sourceNumber)
                If existing IsNot Nothing Then Return CLng(existing)
                Dim highest = Scalar("SELECT MAX(IncidentNo) FROM tblOriginalIncidentNumbers")
                Dim newNumber = If(IsDBNull(highest), 1, CLng(highest) + 1)
                Execute("INSERT INTO tblOriginalIncidentNumbers (OriginalIncidentNumber, IncidentNo) VALUES (?, ?)", sourceNumber, newNumber)
                Return newNumber
            Case Else
                Return CLng(Format(DateTime.FromOADate(incidentDate), "yy") & sourceNumber)
        End Select
    End Function

    Private Shared Sub Execute(sql As String, ParamArray values() As Object)
        Dim cmd As New OleDbCommand(sql, gvAccessCn)
        For Each v In values
            ' OleDb binds parameters by position, so values must follow the order of the ? marks.
            ' Nothing is sent as DBNull.
            cmd.Parameters.AddWithValue("?", If(v, DBNull.Value))
        Next
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>The first value of the first row, or Nothing when there is no row.</summary>
    Private Shared Function Scalar(sql As String, ParamArray values() As Object) As Object
        Dim cmd As New OleDbCommand(sql, gvAccessCn)
        For Each v In values
            cmd.Parameters.AddWithValue("?", v)
        Next
        ' ExecuteScalar returns Nothing when no row matches but DBNull for an aggregate over no
        ' rows, which is why callers of MAX test IsDBNull.
        Dim result = cmd.ExecuteScalar()
        cmd.Dispose()
        Return result
    End Function

    Private Shared Function Exists(sql As String, ParamArray values() As Object) As Boolean
        ' A matching row whose first value is null still counts as existing, since DBNull is not
        ' Nothing.
        Return Scalar(sql, values) IsNot Nothing
    End Function

    Private Sub AddIncidentType(table As String, incidentType As String)
        ' Empty types are not added to the reference table.
        If incidentType = "" Then Return
        ' The table name is inserted into the SQL text; only the two incident type tables are
        ' passed.
        If Not Exists($"SELECT IncidentType FROM {table} WHERE IncidentType = ?", incidentType) Then
            Execute($"INSERT INTO {table} (IncidentType) VALUES (?)", incidentType)
        End If
    End Sub

    Private Function LoadIncidents(records As List(Of String()), progress As frmProcessing) As Integer
        ' The station column position comes from the settings file. It stays 0 when the setting is
        ' missing or not numeric, which turns off the station check and leaves OwningStation null.
        Dim stationField = 0
        Dim stationBuffer = ""
        If GetParameterFromSettingsFile("DataFieldIncidentStation", stationBuffer) AndAlso IsNumeric(stationBuffer) Then stationField = CInt(stationBuffer)
        Dim stations = GetPipeSeperatedList("tblBases", "BaseId", "")
        Dim loaded = 0
        ' Maximum is at least 1, so an empty file still gives a valid progress bar.
        progress.prgBar.Maximum = Math.Max(1, records.Count)
        For Each record In records
            ' Progress counts loaded records plus problems. A record that both warns and loads
            ' counts twice, so the value is capped at Maximum.
            progress.prgBar.Value = Math.Min(progress.prgBar.Maximum, loaded + _problems.Count)
            ' Lets the progress form process the Cancel click between records.
            Application.DoEvents()
            If progress.CancelClicked Then Exit For
            Try
                ' A start time is required; a bad one throws and the record is reported by the
                ' catch.
                Dim start = GetDateSerial(Field(record, 2))
                Dim finish As Object = If(Field(record, 3) = "", Nothing, CObj(GetDateSerial(Field(record, 3))))
                ' The number is built from the start date, so YYYY and the default scheme use the
                ' incident's year.
                Dim incidentNo = MakeIncidentNo(Field(record, 1), start)
                Dim station = If(stationField > 0, Field(record, stationField), "")
                ' An unknown station is only reported; the incident is still loaded with that
                ' station.
                If station <> "" AndAlso Not IsValueInList(stations, station) Then
                    _problems.Add($"Incident {Field(record, 1)}: station {station} is not in tblBases")
                End If
                ' A duplicate is skipped but still mapped, so its callouts in the callout file can
                ' load against the stored incident.
                If Exists("SELECT IncidentNo FROM tblIncidents WHERE IncidentNo = ?", incidentNo) Then
                    _problems.Add($"Incident {Field(record, 1)}: already in the database")
                    _incidentNumbers(Field(record, 1)) = incidentNo
                    Continue For
                End If
                ' The types are added to their reference tables before the incident that joins on
                ' them is inserted.
                AddIncidentType("tblIncidentTypeOriginal", Field(record, 6))
                AddIncidentType("tblIncidentTypeActual", Field(record, 7))
                ' Column 6 is stored as read even when empty, while columns 7, 8 and the station
                ' become null when empty. SpatiallyIncluded is set to -1, the Access value for
                ' True.
                Execute("INSERT INTO tblIncidents (IncidentNo, Start, Stop, Easting, Northing, IncidentTypeOriginal, IncidentTypeActual, " &
                        "PropertyType, OwningStation, SpatiallyIncluded) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, -1)",
                        incidentNo, start, finish, CDbl(Field(record, 4)), CDbl(Field(record, 5)), Field(record, 6),
                        NullIfEmpty(Field(record, 7)), NullIfEmpty(Field(record, 8)), NullIfEmpty(station))
                If gvIncidentNumberScheme = "RETAIN" Then
                    Execute("UPDATE tblIncidents SET OriginalIncidentNumber = ? WHERE IncidentNo = ?", Field(record, 1), incidentNo)
                End If
                ' Records the mapping used by LoadCallouts for this source number.
                _incidentNumbers(Field(record, 1)) = incidentNo
                loaded += 1
            Catch ex As Exception
                ' The whole cleaned line is echoed so the bad record can be found in the file.
                _problems.Add($"Incident line '{String.Join(",", record)}': {ex.Message}")
            End Try
        Next
        Return loaded
    End Function

    Private Shared Function NullIfEmpty(value As String) As Object
        ' Nothing is bound as DBNull by Execute.
        Return If(value = "", Nothing, value)
    End Function

    ''' <summary>The pk of a vehicle class by name, added as a new class when missing.</summary>
    Private Function VehicleClassPk(className As String) As Integer
        Dim pk = Scalar("SELECT VehicleClassPk FROM tblVehicleClasses WHERE VehicleClass = ?", className)
        If pk IsNot Nothing Then Return CInt(pk)
        Dim highest = Scalar("SELECT MAX(VehicleClassPk) FROM tblVehicleClasses")
        ' SelectionOrder takes the new pk, so a new class sorts after the existing ones when those
        ' follow pk order.
        Dim newPk = If(IsDBNull(highest), 1, CInt(highest) + 1)
        Execute("INSERT INTO tblVehicleClasses (VehicleClassPk, VehicleClass, SpecialRequest, SelectionOrder) VALUES (?, ?, 0, ?)",
                newPk, className, newPk)
        ' Adding a class is reported among the problems so it can be checked.
        _problems.Add($"Vehicle class {className} added to tblVehicleClasses")
        Return newPk
    End Function

    ''' <summary>
    ''' Fills the times a callout lacks by the callout options: Mobilised from Assigned,
    ''' InAttendance from Mobilised, Released from the incident's stop, then from InAttendance.
    ''' </summary>
    Private Sub ApplyCalloutOptions(incidentNo As Long, assigned As Double, ByRef mobilised As Double?,
                                   ByRef inAttendance As Double?, ByRef released As Double?)
        ' Gaps are stored in minutes and divided by 1440 to get days, because times are serial day
        ' numbers. A gap of 2 turns an Assigned of 0.5 into a Mobilised of about 0.50139.
        Dim gap = Function(key As String) Val(sisGetProfileStr(sis, $"WorkloadModeller::CalloutOption::{key}$", "0.0")) / 1440
        ' An option is on only when its stored value is exactly "Yes".
        Dim chosen = Function(key As String) sisGetProfileStr(sis, $"WorkloadModeller::CalloutOption::{key}$", "No") = "Yes"
        If Not mobilised.HasValue AndAlso chosen("SetMobilised") Then mobilised = assigned + gap("MobilisedGap")
        ' Runs after the Mobilised rule, so a Mobilised just filled from Assigned can in turn fill
        ' InAttendance.
        If Not inAttendance.HasValue AndAlso mobilised.HasValue AndAlso chosen("SetInattendance") Then
            inAttendance = mobilised + gap("InAttendanceGap")
        End If
        Dim stopText = ""
        ' The incident's stop time takes precedence. The InAttendance gap below is used only when
        ' no stop time could be found or that option is off.
        If Not released.HasValue AndAlso chosen("SetReleasedFromIncidentStop") AndAlso GetIncidentStop(incidentNo, stopText) Then
            released = GetDateSerialStandardFormat(stopText)
        End If
        If Not released.HasValue AndAlso inAttendance.HasValue AndAlso chosen("SetReleased") Then released = inAttendance + gap("ReleasedGap")
    End Sub

    ''' <summary>
    ''' Progress counts records processed rather than loaded plus problems.
    ''' </summary>
    Private Function LoadCallouts(records As List(Of String()), progress As frmProcessing) As Integer
        Dim loaded = 0
        Dim count = 0
        progress.prgBar.Value = 0
        progress.prgBar.Maximum = Math.Max(1, records.Count)
        For Each record In records
            count += 1
            progress.prgBar.Value = Math.Min(progress.prgBar.Maximum, count)
            Application.DoEvents()
            If progress.CancelClicked Then Exit For
            Try
                ' A callout must have an Assigned time. It also stands in for the incident date
                ' when the number has to be rebuilt.
                Dim assigned = GetDateSerial(Field(record, 4))
                Dim incidentNo As Long
                ' Incidents from this import are found in the map. Otherwise RETAIN only looks up
                ' an existing mapping, using 0 when there is none, so it never allocates a new
                ' number as MakeIncidentNo would. The other schemes rebuild the number from the
                ' Assigned date.
                If Not _incidentNumbers.TryGetValue(Field(record, 1), incidentNo) Then
                    incidentNo = If(gvIncidentNumberScheme = "RETAIN",
                        CLng(If(Scalar("SELECT IncidentNo FROM tblOriginalIncidentNumbers WHERE OriginalIncidentNumber = ?", Field(record, 1)), 0)),
                        MakeIncidentNo(Field(record, 1), assigned))
                    ' Callouts are only attached to incidents already in tblIncidents.
                    If incidentNo = 0 OrElse Not Exists("SELECT IncidentNo FROM tblIncidents WHERE IncidentNo = ?", incidentNo) Then
                        _problems.Add($"Callout {Field(record, 2)} to incident {Field(record, 1)}: the incident is not in the database")
                        Continue For
                    End If
                End If
                ' An empty time column gives a null time that ApplyCalloutOptions may fill.
                Dim readTime = Function(position As Integer) If(Field(record, position) = "", Nothing, CType(GetDateSerial(Field(record, position)), Double?))
                Dim mobilised = readTime(5), inAttendance = readTime(6), released = readTime(7)
                ApplyCalloutOptions(incidentNo, assigned, mobilised, inAttendance, released)
                Dim vehicleId = Field(record, 2)
                ' A callout is a duplicate when incident, vehicle and Assigned time all match.
                If Exists("SELECT IncidentNo FROM tblIncidentApplianceAssociation WHERE IncidentNo = ? AND VehicleId = ? AND Assigned = ?",
                          incidentNo, vehicleId, assigned) Then
                    _problems.Add($"Callout {vehicleId} to incident {Field(record, 1)}: already in the database")
                    Continue For
                End If
                ' An unknown vehicle is created with the class named in column 3, which may add
                ' that class too.
                If Not Exists("SELECT VehicleId FROM tblAppliances WHERE VehicleId = ?", vehicleId) Then
                    Execute("INSERT INTO tblAppliances (VehicleId, VehicleClass) VALUES (?, ?)", vehicleId, VehicleClassPk(Field(record, 3)))
                End If
                ' Gives the full day name, counting weeks from Sunday.
                Dim dayName = Function(d As Double) WeekdayName(Weekday(DateTime.FromOADate(d), FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday)
                ' Each time is also stored split into its whole-day part and time-of-day fraction.
                ' A serial of 12.75 gives date 12 and time 0.75, which is 18:00. The Released
                ' parts stay null when Released is unknown.
                Execute("INSERT INTO tblIncidentApplianceAssociation (IncidentNo, VehicleId, Assigned, Mobilised, InAttendance, Released, " &
                        "AssignedDate, AssignedTime, AssignedDayOfWeek, ReleasedDate, ReleasedTime, ReleasedDayOfWeek) " &
                        "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                        incidentNo, vehicleId, assigned, mobilised, inAttendance, released,
                        Int(assigned), assigned - Int(assigned), dayName(assigned),
                        If(released.HasValue, CObj(Int(released.Value)), Nothing),
                        If(released.HasValue, CObj(released.Value - Int(released.Value)), Nothing),
                        If(released.HasValue, dayName(released.Value), Nothing))
                ' A vehicle is based where it was first deployed from.
                Dim station = Field(record, 8)
                ' An unknown station is reported but the association is still inserted.
                If station <> "" AndAlso Not Exists("SELECT VehicleId FROM tblApplianceBaseAssociation WHERE VehicleId = ?", vehicleId) Then
                    If Not Exists("SELECT BaseId FROM tblBases WHERE BaseId = ?", station) Then
                        _problems.Add($"Callout {vehicleId}: station {station} is not in tblBases")
                    End If
                    Execute("INSERT INTO tblApplianceBaseAssociation (VehicleId, BaseId) VALUES (?, ?)", vehicleId, station)
                End If
                If gvIncidentNumberScheme = "RETAIN" Then
                    ' The update matches on incident and vehicle only, so every callout of that
                    ' vehicle to the incident gets the source number.
                    Execute("UPDATE tblIncidentApplianceAssociation SET OriginalIncidentNumber = ? WHERE IncidentNo = ? AND VehicleId = ?",
                            Field(record, 1), incidentNo, vehicleId)
                End If
                loaded += 1
            Catch ex As Exception
                ' Any failure, such as an unreadable time, skips the whole callout and echoes its
                ' line.
                _problems.Add($"Callout line '{String.Join(",", record)}': {ex.Message}")
            End Try
        Next
        Return loaded
    End Function
End Class
