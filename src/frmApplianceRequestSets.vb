' Builds an appliance request table, prefixed tblART_, from the incidents and callouts that pass
' the current filters, either by copying historic callouts or by generating the callouts that a
' chosen deployment rule set prescribes. Create checks the name, its uniqueness and the rule
' selection, then makes two temporary filtered views and an empty table, and fills the table by
' one of the two paths. On success the table is catalogued in tblApplianceRequestTables, indexed
' and audited, and the form closes; on failure the table is dropped, and both views are dropped
' either way. The response mode and rule set choice are kept in profile strings, read on load and
' written when the radio buttons or combo change. The prescribed path reads incidents through the
' shared connection gvAccessCn and times each prescribed appliance from that incident's own
' callouts or from their averages, which getIncidentResponseTimes supplies.
Imports System.Data.OleDb
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

Public Class frmApplianceRequestSets
    ''' <summary>
    ''' Desktop object given by the caller; every profile read and write, the filters dialog, both
    ''' filtered views and the filter audit go through it.
    ''' </summary>
    Private sis As MapModeller 'SIS Interface

    ''' <summary>
    ''' The desktop object must be stored before the form is shown, because Load reads profile
    ''' settings through it.
    ''' </summary>
    Public Sub New(ByVal sisDesktop As MapModeller)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sis = sisDesktop

    End Sub

    ''' <summary>
    ''' The filters chosen in this modal dialog are the ones CreateFilteredView applies when Create
    ''' is later pressed; ShowDialog blocks until the dialog closes.
    ''' </summary>
    Private Sub cmdSetFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetFilters.Click
        'Show the Set Filters form in modal mode
        Dim childform As New frmSetFilters(sis)
        childform.StartPosition = FormStartPosition.CenterScreen
        childform.ShowDialog()
        Exit Sub
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: validate, make views, make the empty table, populate, then
    ''' catalogue, index, drop views, audit and close, so that each failure undoes only what already
    ''' exists.
    ''' </summary>
    Private Sub cmdCreateARsSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCreateARsSet.Click
        'First check the table name is ok
        Dim TableName As String = txtTableName.Text

        ' Validation works on the bare name the user typed, before the tblART_ prefix is added.
        If Not TableNameOk(TableName) Then
            ' It isn't, so warn user and exit
            MsgBox("Table name is not valid" & vbNewLine & "(Can contain alphanumeric and _ characters only)", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        'Now check a table of the same name does not already exist
        Dim existing As New ArrayList
        ' Each listed entry is compared with the bare typed name, ignoring case, so an entry
        ' 'north' blocks 'North'.
        GetArrayListOfSuffixedTables(existing, "tblART_")
        For Each item As Object In existing
            If UCase(CStr(item)) = UCase(TableName) Then
                ' Table already exists so warn user and exit
                MsgBox("Table already exists", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If
        Next

        ' Historic mode ignores the combo; prescribed mode needs a rule set name because
        ' populatePrescribedSet builds its DeploymentRule from the combo text.
        If (RadioButtonPrescribed.Checked And String.IsNullOrWhiteSpace(ComboBoxDeploymentRules.Text)) Then
            topMostMsgBox("No deployment rules have been selected", MessageBoxButtons.OK, MessageBoxIcon.Warning, gvMsgBoxTitle)
            Exit Sub
        End If

        ' From here on, every exit path puts the cursor back to the default.
        Cursor.Current = Cursors.WaitCursor

        'Construct the name for the new table
        TableName = "tblART_" & TableName

        'Now create a filtered view of the callouts
        Dim sourceTable As String = "tblIncidentApplianceAssociation"

        ' Both views come from the same source table; True asks for the callout view and False for
        ' the incident view, and an empty returned name is treated as failure.
        Dim callOutsView As String = CreateFilteredView(sis, sourceTable, True, "")
        If callOutsView = "" Then
            'Something went wrong with the view creation process,
            'so abort now without trying to do anything else
            '==============================================================
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        'Now create a filtered view of the incidents
        Dim incidentsView As String = CreateFilteredView(sis, sourceTable, False, "")
        ' If the second view fails, the first is dropped so no temporary view is left; the table
        ' does not exist yet, so nothing else needs undoing.
        If incidentsView = "" Then
            'Something went wrong with the view creation process,
            'so abort now without trying to do anything else
            '==============================================================
            ExecuteSql("DROP VIEW " & callOutsView, True, 0)
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        'Start off by creating an empty table for the data to be
        'added to later
        Dim SQL As String
        ' Both population paths share this column set; RecordId is a COUNTER, so neither INSERT
        ' supplies it, and LifeRiskCategory exists even when gvCompatHasLifeRisk is False, when it
        ' is simply left empty.
        SQL = "CREATE TABLE " & TableName _
            & " (RecordId COUNTER" _
            & ", IncidentNo LONG" _
            & ", Easting DOUBLE" _
            & ", Northing DOUBLE" _
            & ", OwningStation TEXT(255)" _
            & ", IncidentTypeOriginal TEXT(255)" _
            & ", Assigned DATE" _
            & ", Mobilised DATE" _
            & ", InAttendance DATE" _
            & ", Released DATE" _
            & ", VehicleClassPk INTEGER" _
            & ", AssignedDayOfWeek TEXT(10)" _
            & ", AssignedDate DATE" _
            & ", AssignedTime DATE" _
            & ", ReleasedDayOfWeek TEXT(10)" _
            & ", ReleasedDate DATE" _
            & ", ReleasedTime DATE" _
            & ", HistoricVehicleId TEXT(255)" _
            & ", LifeRiskCategory TEXT(255)" _
            & " ) "
        ' The table is created before either population path runs. If population fails, it is
        ' dropped again.
        ExecuteSql(SQL, True, 0)

        ' Despite its name, the flag records whether whichever path ran, historic or prescribed,
        ' populated the table.
        Dim bCreateFromHistoric As Boolean = False
        If RadioButtonHistoric.Checked = True Then
            'Use historic callouts
            ''''''''''''''''''''''''''''

            'From the variety of possible appliance columns, only 
            'the Vehicle Class Fk is required - to join to the
            'vehicle classes on
            Dim sb As New StringBuilder
            sb.Append("INSERT INTO ")
            sb.Append(TableName)
            ' The two branches differ only in copying LifeRiskCategory, which is taken from the
            ' callouts view ({0}); incident columns come from the incidents view ({1}).
            If gvCompatHasLifeRisk = True Then
                sb.Append(" (IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Assigned, Mobilised, InAttendance, Released, VehicleClassPk, AssignedDayOfWeek, AssignedDate, AssignedTime, ReleasedDayOfWeek, ReleasedDate, ReleasedTime, HistoricVehicleId, LifeRiskCategory) ")
                sb.Append(String.Format("SELECT {1}.IncidentNo, {1}.Easting, {1}.Northing, {1}.OwningStation, {1}.IncidentTypeOriginal, {0}.Assigned, {0}.Mobilised, {0}.InAttendance, {0}.Released, tblVehicleClasses.VehicleClassPk, {0}.AssignedDayOfWeek, {0}.AssignedDate, {0}.AssignedTime, {0}.ReleasedDayOfWeek, {0}.ReleasedDate, {0}.ReleasedTime, {0}.VehicleId, {0}.LifeRiskCategory ", callOutsView, incidentsView))
            Else
                sb.Append(" (IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Assigned, Mobilised, InAttendance, Released, VehicleClassPk, AssignedDayOfWeek, AssignedDate, AssignedTime, ReleasedDayOfWeek, ReleasedDate, ReleasedTime, HistoricVehicleId) ")
                sb.Append(String.Format("SELECT {1}.IncidentNo, {1}.Easting, {1}.Northing, {1}.OwningStation, {1}.IncidentTypeOriginal, {0}.Assigned, {0}.Mobilised, {0}.InAttendance, {0}.Released, tblVehicleClasses.VehicleClassPk, {0}.AssignedDayOfWeek, {0}.AssignedDate, {0}.AssignedTime, {0}.ReleasedDayOfWeek, {0}.ReleasedDate, {0}.ReleasedTime, {0}.VehicleId ", callOutsView, incidentsView))
            End If
            ' Because every join is inner, a callout is copied only when its incident is in the
            ' incidents view, its VehicleId is in tblAppliances and that appliance's VehicleClass
            ' is in tblVehicleClasses; VehicleClassPk therefore comes from the appliance, and the
            ' callout's VehicleId lands in HistoricVehicleId.
            sb.Append(String.Format(" FROM ({1} INNER JOIN ({0} INNER JOIN tblAppliances ON {0}.VehicleId = tblAppliances.VehicleId) ON {1}.IncidentNo = {0}.IncidentNo) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk", callOutsView, incidentsView))
            SQL = sb.ToString
            ' The insert's success alone decides whether the table is catalogued and indexed or
            ' dropped below.
            bCreateFromHistoric = ExecuteSql(SQL, True, 0)
        Else
            'Use prescribed response
            ''''''''''''''''''''''''''''''''
            bCreateFromHistoric = populatePrescribedSet(incidentsView, callOutsView, TableName, ComboBoxDeploymentRules.Text)
        End If

        ' Only a successful population is catalogued and indexed. The views are dropped either way;
        ' the audit entry is written and the form closed only on success.
        If bCreateFromHistoric Then
            'Create ART comment and add record in tblApplianceRequestTables
            Dim sb As New StringBuilder
            Dim sComment As String = txtComment.Text
            ' An empty comment gives a catalogue row with only TableName set.
            If sComment <> "" Then
                'First check the length doesn't exceed 255 characters
                '(Another check will have been made elsewhere to
                'check before they type the comment, but just in case . . .)
                If Len(sComment) > 255 Then
                    ' A 300-character comment keeps only its first 255 characters.
                    sComment = Microsoft.VisualBasic.Left(sComment, 255)
                End If
                sb.Append("INSERT INTO tblApplianceRequestTables (TableName, Comment) VALUES ('")
                sb.Append(TableName)
                sb.Append("','")
                ' Single quotes are doubled so the comment stays inside the SQL literal, e.g. it's
                ' becomes it''s.
                sb.Append(Replace(sComment, "'", "''"))
                sb.Append("')")
            Else
                sb.Append("INSERT INTO tblApplianceRequestTables (TableName) VALUES ('")
                sb.Append(TableName)
                sb.Append("')")
            End If
            SQL = sb.ToString
            ExecuteSql(SQL, True, 0)

            'Now create some extra indexes on the table, to speed up use
            '==========================================================
            'On RecordId
            SQL = "CREATE UNIQUE INDEX idx" & TableName & "RecordId ON " & TableName & "(RecordId)"
            ' Each index name joins idx, the full table name and the column, such as
            ' idxtblART_NorthRecordId, so every AR table gets its own set; RecordId is unique
            ' because COUNTER values never repeat, and LifeRiskCategory is the one column left
            ' unindexed.
            ExecuteSql(SQL, False, 0)

            'On Incident No
            SQL = "CREATE INDEX idx" & TableName & "IncidentNo ON " & TableName & "(IncidentNo)"
            ExecuteSql(SQL, False, 0)

            'On Easting
            SQL = "CREATE INDEX idx" & TableName & "Easting ON " & TableName & "(Easting)"
            ExecuteSql(SQL, False, 0)

            'On Northing
            SQL = "CREATE INDEX idx" & TableName & "Northing ON " & TableName & "(Northing)"
            ExecuteSql(SQL, False, 0)

            'On OwningStation
            SQL = "CREATE INDEX idx" & TableName & "OwningStation ON " & TableName & "(OwningStation)"
            ExecuteSql(SQL, False, 0)

            'On IncidentTypeOriginal
            SQL = "CREATE INDEX idx" & TableName & "IncidentTypeOriginal ON " & TableName & "(IncidentTypeOriginal)"
            ExecuteSql(SQL, False, 0)

            'On Assigned
            SQL = "CREATE INDEX idx" & TableName & "Assigned ON " & TableName & "(Assigned)"
            ExecuteSql(SQL, False, 0)

            'On Mobilised
            SQL = "CREATE INDEX idx" & TableName & "Mobilised ON " & TableName & "(Mobilised)"
            ExecuteSql(SQL, False, 0)

            'On InAttendance
            SQL = "CREATE INDEX idx" & TableName & "InAttendance ON " & TableName & "(InAttendance)"
            ExecuteSql(SQL, False, 0)

            'On Released
            SQL = "CREATE INDEX idx" & TableName & "Released ON " & TableName & "(Released)"
            ExecuteSql(SQL, False, 0)

            'On AssignedDayOfWeek
            SQL = "CREATE INDEX idx" & TableName & "AssignedDayOfWeek ON " & TableName & "(AssignedDayOfWeek)"
            ExecuteSql(SQL, False, 0)

            'On AssignedDate
            SQL = "CREATE INDEX idx" & TableName & "AssignedDate ON " & TableName & "(AssignedDate)"
            ExecuteSql(SQL, False, 0)

            'On AssignedTime
            SQL = "CREATE INDEX idx" & TableName & "AssignedTime ON " & TableName & "(AssignedTime)"
            ExecuteSql(SQL, False, 0)

            'On ReleasedDayOfWeek
            SQL = "CREATE INDEX idx" & TableName & "ReleasedDayOfWeek ON " & TableName & "(ReleasedDayOfWeek)"
            ExecuteSql(SQL, False, 0)

            'On ReleasedDate
            SQL = "CREATE INDEX idx" & TableName & "ReleasedDate ON " & TableName & "(ReleasedDate)"
            ExecuteSql(SQL, False, 0)

            'On ReleasedTime
            SQL = "CREATE INDEX idx" & TableName & "ReleasedTime ON " & TableName & "(ReleasedTime)"
            ExecuteSql(SQL, False, 0)

            'On VehicleClassPk
            SQL = "CREATE INDEX idx" & TableName & "VehicleClassPk ON " & TableName & "(VehicleClassPk)"
            ExecuteSql(SQL, False, 0)

            'On HistoricVehicleId
            SQL = "CREATE INDEX idx" & TableName & "HistoricVehicleId ON " & TableName & "(HistoricVehicleId)"
            ExecuteSql(SQL, False, 0)

        End If

        ' Drop temp views before exit
        SQL = "DROP VIEW " & incidentsView
        ' The views are dropped only after indexing, and whether or not population succeeded, so
        ' nothing after this line can read from them.
        ExecuteSql(SQL, True, 0)
        SQL = "DROP VIEW " & callOutsView
        ExecuteSql(SQL, True, 0)

        ' The catalogue row was never written on this path, so dropping the table leaves no trace;
        ' the typed name stays in place for another attempt.
        If Not bCreateFromHistoric Then
            'Population did not complete, so remove the new table and keep the form open
            SQL = "DROP TABLE " & TableName
            ExecuteSql(SQL, False, 0)
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        'Write to the audit file the creation action
        AuditFileWrite("Created AR Table '" & TableName & "' with the following filters:", True)
        ' The filters are written straight after the heading line so the audit records which
        ' filters produced this table.
        WriteFiltersToAuditFile(sis)

        'Clear form fields
        ''''''''''''''''''''''
        txtComment.Text = ""
        ' Fields are cleared only on success; a failed Create leaves them for correction.
        txtTableName.Text = ""

        Cursor.Current = Cursors.Default

        ' The form closes after every Create whose table was populated.
        Me.Close()
    End Sub

    ''' <summary>
    ''' With no database open, the form closes before any profile setting is read.
    ''' </summary>
    Private Sub frmApplianceRequestSets_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Open connection to the mdb if not already
        ' This may be required if Gaz records with a ZERO easting field are to be excluded
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        ' set default response method in Prescribed mode
        Dim bState As String = sisGetProfileStr(sis, "WorkloadModeller::Modelling::CreatePrescribedResponse$", "No")
        ' Any stored value other than "No" selects prescribed mode; setting Checked raises the
        ' shared CheckedChanged handler, which writes the value back and enables or disables the
        ' rule controls.
        If (bState = "No") Then
            RadioButtonHistoric.Checked = True
        Else
            RadioButtonPrescribed.Checked = True
        End If

        populateComboDeploymentRules(sis, ComboBoxDeploymentRules)
    End Sub

    ''' <summary>
    ''' Handles both buttons but decides by the Historic button alone, so when a switch raises two
    ''' events the profile and the controls still match the final state.
    ''' </summary>
    Private Sub RadioButtonHistoric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonHistoric.CheckedChanged, RadioButtonPrescribed.CheckedChanged
        If RadioButtonHistoric.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::CreatePrescribedResponse$", "No")
            ComboBoxDeploymentRules.Enabled = False
            ButtonPrescribeSettings.Enabled = False
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::CreatePrescribedResponse$", "Yes")
            ComboBoxDeploymentRules.Enabled = True
            ButtonPrescribeSettings.Enabled = True
        End If
    End Sub

    Private Sub ComboBoxDeploymentRules_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDeploymentRules.SelectedIndexChanged
        ' A cleared selection stores an empty rule set name rather than leaving the previous one.
        If (ComboBoxDeploymentRules.SelectedIndex = -1) Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", "")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", CStr(ComboBoxDeploymentRules.SelectedItem))
        End If
    End Sub

    ''' <summary>
    ''' Walks the filtered incidents in IncidentNo order, asks the rule which appliances each should
    ''' get, and inserts one timed callout per appliance. Returns True after showing a summary, even
    ''' if nothing matched; returns False when a read fails or an insert fails, and the caller then
    ''' drops the table.
    ''' </summary>
    Private Function populatePrescribedSet(ByVal incidentsView As String, ByVal calloutsView As String, _
                                           ByVal ARTableName As String, ByVal deploymentRuleName As String) _
                                           As Boolean
        Dim numberIncidents As Long = CountRecords(incidentsView)
        ' Number of rows per progress step; for 1,000 incidents this is 10, so the bar moves once
        ' every 10 rows.
        Dim progressValue As Long = numberIncidents / 100

        ' DoEvents lets the bar paint, since the whole loop runs on the UI thread.
        ProgressBar1.Visible = True
        Application.DoEvents()

        ' counts prescribed respones matched
        Dim deploymentCount As Long = 0

        ' counts callouts added
        Dim calloutCount As Long = 0

        ' name of report table if set
        Dim ARTMatchTableName As String = ""

        If (sisGetProfileStr(sis, "WorkloadModeller::Modelling::CreatePrescribedResponseMatchReport$", "Yes") = "Yes") Then
            ' The first seven characters are the tblART_ prefix, so tblART_North gives
            ' tblARTmatches_North.
            ARTMatchTableName = "tblARTmatches_" & ARTableName.Substring(7, ARTableName.Length - 7)

            ' A report table left by an earlier run with the same name is dropped before it is
            ' recreated.
            Dim SQL As String = "DROP TABLE " & ARTMatchTableName
            ExecuteSql(SQL, False, 0)

            SQL = "CREATE TABLE " & ARTMatchTableName & " (IncidentNo INTEGER, Status TEXT(8), incidentCode TEXT(255), propertyType TEXT(255), namedPeriod TEXT(255), " & _
                "prescribedAppliance TEXT(255), numberOfPrescribedAppliance INTEGER, numPrescribedCallouts INTEGER, numCallouts INTEGER)"
            ExecuteSql(SQL, True, 0)
        End If

        ' use the callout times?
        Dim bUseCalloutTime As Boolean = (sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseCalloutTimesInPrescribedResponse$", "Yes") = "Yes")

        ' check for long durations?
        Dim bIssuePrescribeDurationWarning As Boolean = (sisGetProfileStr(sis, "WorkloadModeller::Modelling::IssuePrescribeDurationWarning$", "Yes") = "Yes")
        Dim iThreshold As Integer = 0
        ' A non-numeric setting leaves the threshold at 0. With the default of 24, an incident
        ' first assigned at 10:00 and last assigned at 11:00 the next day spans 25 hours, so the
        ' flag is set and the summary adds a warning.
        Int32.TryParse(sisGetProfileStr(sis, "WorkloadModeller::Modelling::PrescribeDurationWarningThreshold$", "24"), iThreshold)
        Dim bCrossOnThreshold As Boolean = False

        ' deployment rule
        Dim rule As New DeploymentRule(deploymentRuleName, Nothing)
        ' A fresh namedPeriods object is attached before any matching; the rule's incidentField
        ' then chooses which incident column is read below as IncidentType.
        Dim namedPeriods As New namedPeriods()
        rule.namedPeriodList = namedPeriods

        ' open connection to mdb
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection()
        ' The shared connection is opened on demand and left open; getIncidentResponseTimes makes
        ' the same check, so either one may open it first.
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Read in from incidents
        Dim sb As New StringBuilder()
        ' Ordering by IncidentNo means callouts are inserted incident by incident in ascending
        ' order, and RecordId follows that order.
        sb.Append(String.Format("SELECT IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Start, Stop, PropertyType, {0} AS IncidentType ", rule.incidentField))
        If (gvCompatHasLifeRisk = True) Then
            sb.Append(", LifeRiskCategory")
        End If
        sb.Append(" FROM ")
        sb.Append(incidentsView)
        sb.Append(" ORDER BY IncidentNo")
        Dim cmd As OleDbCommand
        Dim rgr As OleDbDataReader
        Try
            cmd = New OleDbCommand(sb.ToString, gvAccessCn)
            rgr = cmd.ExecuteReader()
        Catch ex As Exception
            topMostMsgBox("Error executing SQL: " & sb.ToString & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            Return False
        End Try

        Dim totalRecords As Long = 0
        Dim progressCount As Integer = 0

        If rgr.HasRows Then
            While rgr.Read()
                totalRecords += 1
                progressCount += 1
                ' The bar advances one step every progressValue rows and never passes its Maximum.
                If (progressCount = progressValue) Then
                    If ProgressBar1.Value < ProgressBar1.Maximum Then
                        ProgressBar1.Value += 1
                        Application.DoEvents()
                    End If
                    progressCount = 0
                End If

                ' get incident data
                Dim incidentNo As Long = rgr.Item("IncidentNo")
                Dim incidentType As String = ""
                Dim propertyType As String = ""
                ' Null incident or property types are passed to the rule as empty strings.
                If Not IsDBNull(rgr.Item("IncidentType")) Then
                    incidentType = rgr.Item("IncidentType")
                End If
                If Not IsDBNull(rgr.Item("PropertyType")) Then
                    propertyType = rgr.Item("PropertyType")
                End If

                ' A null Start stays DateTime.MinValue and is skipped by the test below.
                Dim Start As DateTime = DateTime.MinValue
                If Not IsDBNull(rgr.Item("Start")) Then
                    Start = rgr.Item("Start")
                End If

                ' need something ot work with
                If (Start <> DateTime.MinValue) Then
                    ' incidentResponse fills this list with one entry per prescribed appliance;
                    ' each entry is written as the row's VehicleClassPk.
                    Dim appliances As New List(Of Integer)

                    ' is the incident in the rule - and how many callouts should there be
                    If rule.incidentResponse(incidentType, propertyType, Start, appliances, ARTMatchTableName, incidentNo) = True Then
                        ' Counts matched incidents; the summary compares it with numberIncidents,
                        ' and incidents with a null Start never count as matched.
                        deploymentCount += 1 ' track a match

                        ' Can assume that records with no VehicleId will
                        ' have been excluded at the filtering stage
                        ' =====================================================================

                        ' get the response times (max/average)
                        Dim earliestAssigned As DateTime = DateTime.MinValue
                        Dim latestAssigned As DateTime = DateTime.MinValue
                        Dim averageAssigned As DateTime = DateTime.MinValue
                        Dim averageMobilised As DateTime = DateTime.MinValue
                        Dim averageInattendance As DateTime = DateTime.MinValue
                        Dim averageReleased As DateTime = DateTime.MinValue
                        Dim timeRange As Double = 0
                        Dim numberCallouts As Integer = 0

                        ' Fills the earliest, latest and average times and the callout count from
                        ' this incident's own historic callouts.
                        getIncidentResponseTimes(calloutsView, incidentNo, earliestAssigned, latestAssigned, averageAssigned, averageMobilised, averageInattendance, averageReleased, timeRange, numberCallouts)
                        ' audit trail
                        If (ARTMatchTableName <> "") Then
                            ' Stores how many callouts happened against how many were prescribed
                            ' on this incident's row in the report table.
                            Dim SSQL As String = String.Format("UPDATE {0} SET numCallouts = {2}, numPrescribedCallouts = {3} WHERE IncidentNo={1}", ARTMatchTableName, incidentNo, numberCallouts, appliances.Count)
                            ExecuteSql(SSQL, False, 0)
                        End If

                        ' any incidents longer
                        bCrossOnThreshold = bCrossOnThreshold Or (DateDiff(DateInterval.Hour, earliestAssigned, latestAssigned) > iThreshold)

                        ' get existing response times
                        Dim SQL As String = String.Format("SELECT Assigned, Mobilised, InAttendance, Released FROM {0} WHERE IncidentNo={1} ORDER BY Assigned", calloutsView, incidentNo)
                        ' The lists are filled in Assigned order, so index i holds the i-th
                        ' callout to be assigned.
                        Dim assignedTimes As New List(Of DateTime)
                        Dim mobilisedTimes As New List(Of DateTime)
                        Dim inattendanceTimes As New List(Of DateTime)
                        Dim releasedTimes As New List(Of DateTime)

                        Dim tempCmd As OleDbCommand
                        Dim tempRgr As OleDbDataReader
                        Try
                            tempCmd = New OleDbCommand(SQL, gvAccessCn)
                            tempRgr = tempCmd.ExecuteReader()
                        Catch ex As Exception
                            topMostMsgBox("Error executing SQL: " & SQL & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                            Return False
                        End Try

                        If tempRgr.HasRows Then
                            While tempRgr.Read()
                                ' This second reader runs on the same connection while the
                                ' incident reader is still open.
                                assignedTimes.Add(tempRgr.Item("Assigned"))
                                mobilisedTimes.Add(tempRgr.Item("Mobilised"))
                                inattendanceTimes.Add(tempRgr.Item("InAttendance"))
                                releasedTimes.Add(tempRgr.Item("Released"))
                            End While
                        End If
                        ' The inner reader is closed before any insert for this incident is run.
                        tempRgr.Close()
                        tempCmd.Dispose()


                        ' One row is written per prescribed appliance, whether the incident had
                        ' more or fewer historic callouts.
                        For i As Integer = 0 To appliances.Count - 1


                            ' for each appliance that turns out, get a set of times
                            Dim workingAssigned As DateTime = DateTime.MinValue
                            Dim workingMobilised As DateTime = DateTime.MinValue
                            Dim workingInattendance As DateTime = DateTime.MinValue
                            Dim workingReleased As DateTime = DateTime.MinValue

                            ' With 3 prescribed appliances and 2 historic callouts, appliances 0
                            ' and 1 reuse callouts 0 and 1, and appliance 2 takes the average
                            ' times.
                            If (i + 1 <= numberCallouts) Then
                                ' use existing time
                                If (bUseCalloutTime = True) Then
                                    ' Copy that callout's times unchanged.
                                    workingAssigned = assignedTimes(i)
                                    workingMobilised = mobilisedTimes(i)
                                    workingInattendance = inattendanceTimes(i)
                                    workingReleased = releasedTimes(i)
                                Else
                                    ' use the incident times
                                    workingAssigned = Start
                                    ' The callout's intervals are shifted to start at the incident
                                    ' Start: Start 14:00 and a callout assigned 13:58, mobilised
                                    ' 14:01, in attendance 14:09 and released 15:00 give 14:00,
                                    ' 14:03, 14:11 and 15:02.
                                    workingMobilised = workingAssigned + (mobilisedTimes(i) - assignedTimes(i))
                                    workingInattendance = workingMobilised + (inattendanceTimes(i) - mobilisedTimes(i))
                                    workingReleased = workingInattendance + (releasedTimes(i) - inattendanceTimes(i))
                                End If
                            Else
                                ' use average times
                                If (bUseCalloutTime = True) Then
                                    ' Either the average assignment time or the incident Start
                                    ' anchors the extra appliance.
                                    workingAssigned = averageAssigned
                                Else
                                    workingAssigned = Start
                                End If

                                ' Each stage adds the gap between consecutive averages, so an
                                ' extra appliance keeps the average turnout, travel and release
                                ' durations of the incident's real callouts.
                                workingMobilised = workingAssigned + (averageMobilised - averageAssigned)
                                workingInattendance = workingMobilised + (averageInattendance - averageMobilised)
                                workingReleased = workingInattendance + (averageReleased - averageInattendance)
                            End If

                            ' store call out record
                            Dim insString As New StringBuilder
                            ' The column list follows the VALUES order below; RecordId is left to
                            ' the COUNTER, and prescribed rows leave HistoricVehicleId empty.
                            insString.Append(String.Format("INSERT INTO {0} (IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Assigned, Mobilised, InAttendance, Released, VehicleClassPk, AssignedDayOfWeek, AssignedDate, AssignedTime, ReleasedDayOfWeek, ReleasedDate, ReleasedTime", ARTableName))
                            If (gvCompatHasLifeRisk = True) Then
                                insString.Append(", LifeRiskCategory")
                            End If

                            Dim insValues As New StringBuilder
                            ' The day-of-week fields take the enum name, whose longest value,
                            ' Wednesday, fits TEXT(10); AssignedDate and AssignedTime take the
                            ' date and time parts of the same value, and text fields have their
                            ' quotes doubled.
                            insValues.Append(String.Format(") VALUES ({0}, {1}, {2}, '{3}', '{4}', '{5:dd/MM/yyyy HH:mm:ss}', '{6:dd/MM/yyyy HH:mm:ss}', '{7:dd/MM/yyyy HH:mm:ss}', '{8:dd/MM/yyyy HH:mm:ss}', {9}, '{10}', '{11:dd/MM/yyyy}', '{12:HH:mm:ss}', '{13}', '{14:dd/MM/yyyy}', '{15:HH:mm:ss}'", _
                                                           incidentNo, rgr.Item("Easting"), rgr.Item("Northing"), rgr.Item("OwningStation").ToString().Replace("'", "''"), rgr.Item("IncidentTypeOriginal").ToString().Replace("'", "''"), _
                                                           workingAssigned, workingMobilised, workingInattendance, workingReleased, _
                                                           appliances(i), workingAssigned.DayOfWeek, workingAssigned, workingAssigned, workingReleased.DayOfWeek, workingReleased, workingReleased))
                            If (gvCompatHasLifeRisk = True) Then
                                insValues.Append(String.Format(", '{0}'", rgr.Item("LifeRiskCategory").ToString().Replace("'", "''")))
                            End If
                            insValues.Append(")")

                            SQL = insString.ToString & insValues.ToString
                            ' A failed insert stops the run and returns False, so the caller skips
                            ' the catalogue row and indexes and drops the table.
                            If (ExecuteSql(SQL, True, 0) = False) Then
                                ' The outer reader is closed and the bar hidden before reporting
                                ' failure.
                                rgr.Close()
                                cmd.Dispose()
                                ProgressBar1.Visible = False
                                Return False
                            End If
                            calloutCount += 1 ' track a callout added
                        Next
                    End If
                End If
            End While
        End If
        rgr.Close()
        cmd.Dispose()

        ' The bar is forced full, whatever rounding left it short of Maximum.
        ProgressBar1.Value = ProgressBar1.Maximum
        Application.DoEvents()

        ' The summary shows how many incidents passed the filters, how many matched the rule set
        ' and how many callouts were written.
        Dim showMsg As New StringBuilder
        showMsg.Append("Incidents passing filters: ")
        showMsg.Append(vbTab)
        showMsg.Append(CStr(numberIncidents))
        showMsg.Append(vbNewLine)

        showMsg.Append("Number within deployment: ")
        showMsg.Append(vbTab)
        showMsg.Append(CStr(deploymentCount))
        showMsg.Append(vbNewLine)
        showMsg.Append(vbNewLine)


        showMsg.Append("Number prescribed callouts:")
        showMsg.Append(vbTab)
        showMsg.Append(CStr(calloutCount))

        If (ARTMatchTableName <> "") Then
            showMsg.Append(vbNewLine)
            showMsg.Append(vbNewLine)
            showMsg.Append("Match report: ")
            showMsg.Append(ARTMatchTableName)
        End If

        ' The duration warning needs both the profile switch on and at least one incident over the
        ' threshold.
        If (bIssuePrescribeDurationWarning = True And bCrossOnThreshold = True) Then
            showMsg.Append(vbNewLine)
            showMsg.Append(vbNewLine)
            showMsg.Append(String.Format("There are incidents exceeding {0} hours", iThreshold))
        End If

        ' only show a warning if not all incidents that passed the filters where matched
        If (numberIncidents = deploymentCount) Then
            ' With 1,000 incidents passing and 950 matched, the same text is shown with a warning
            ' icon instead.
            topMostMsgBox(showMsg.ToString, MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
        Else
            topMostMsgBox(showMsg.ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning, gvMsgBoxTitle)
        End If

        ProgressBar1.Visible = False
        ' True is returned even when no callouts were written, so an empty table is still
        ' catalogued.
        Return True
    End Function


    ''' <summary>
    ''' Reads one aggregate row for a single incident from the callouts view and returns its values
    ''' through the ByRef arguments.
    ''' </summary>
    Private Sub getIncidentResponseTimes(ByVal viewName As String, ByVal incidentNo As Long, ByRef earliest As DateTime, _
                                         ByRef latest As DateTime, ByRef averageAssigned As DateTime, _
                                         ByRef averageMobilised As DateTime, ByRef averageInattendance As DateTime, _
                                         ByRef averageReleased As DateTime, ByRef hourRange As Double, _
                                         ByRef numCallouts As Integer)
        ' Only numCallouts is reset; the other outputs keep the caller's values unless a row is
        ' found.
        numCallouts = 0
        ' HAVING keeps only this incident's group, so at most one row returns; Count(Assigned)
        ' counts only callouts with a non-null Assigned.
        Dim SQL As String = String.Format("SELECT Min(Assigned) AS MinOfAssigned, Max(Assigned) AS MaxOfAssigned, Avg(Assigned) AS AvgOfAssigned, Avg(Mobilised) AS AvgOfMobilised, Avg(InAttendance) AS AvgOfInAttendance, Avg(Released) AS AvgOfReleased, Count(Assigned) AS CountOfAssigned FROM {0} GROUP BY IncidentNo HAVING IncidentNo={1}", viewName, incidentNo)

        ' open connection to mdb
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection()
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Read in from callouts
        Dim cmd As OleDbCommand
        Dim rgr As OleDbDataReader
        Try
            cmd = New OleDbCommand(SQL, gvAccessCn)
            rgr = cmd.ExecuteReader()
        Catch ex As Exception
            topMostMsgBox("Error executing SQL: " & SQL & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            ' On a read error the caller continues with numCallouts at 0, so every prescribed
            ' appliance takes the average branch.
            Return
        End Try

        If rgr.HasRows Then
            rgr.Read()
            earliest = rgr.Item("MinOfAssigned")
            latest = rgr.Item("MaxOfAssigned")
            ' Avg over date columns returns a plain number, which FromOADate turns back into a
            ' date.
            averageAssigned = Date.FromOADate(rgr.Item("AvgOfAssigned"))
            averageMobilised = Date.FromOADate(rgr.Item("AvgOfMobilised"))
            averageInattendance = Date.FromOADate(rgr.Item("AvgOfInAttendance"))
            averageReleased = Date.FromOADate(rgr.Item("AvgOfReleased"))
            numCallouts = rgr.Item("CountOfAssigned")
            ' Range is in hours from a count of seconds, so 5,400 seconds between the first and
            ' last assignment gives 1.5.
            hourRange = DateDiff(DateInterval.Second, earliest, latest) / 3600
        End If
        rgr.Close()
        cmd.Dispose()
    End Sub
End Class
