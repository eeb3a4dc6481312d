' Shows the results of several incident and attendance analyses in the list view lvData, and can
' export them to an Excel workbook with a title sheet, a data sheet and charts. The Load handler
' picks the analysis from Globals.ResultsType. Each analysis narrows its source table to a
' filtered database view, reads rows through the shared OleDb connection gvAccessCn, fills lvData
' and drops its temporary views and tables. Some paths also draw on the map through the sis
' object: a spider of lines from stations to incidents, pass/fail point overlays and hot-spot
' grids. The export code reads back whatever lvData holds, so the columns each analysis sets up
' decide the sheet layout and the chart ranges. In batch run mode the Load handler exports
' straight to the file named in the profile and then closes the form.
Option Explicit On

Imports Talbenor.SIS.GisLink.Library
Imports Excel = Microsoft.Office.Interop.Excel

Public Class frmResults

    ''' <summary>
    ''' Map component handed in by either constructor. Every map drawing, theme, overlay and
    ''' profile-setting call in the form goes through it, so it must be set before Load runs.
    ''' </summary>
    Private sis As MapModeller

    ''' <summary>
    ''' Builds the form with no content or title. Results type 6 splits _content, so it must be
    ''' shown through the three-argument constructor instead of this one.
    ''' </summary>
    Public Sub New(ByVal sisDesktop As MapModeller)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.sis = sisDesktop

    End Sub

    ''' <summary>
    ''' Closes the form and does nothing else. Each analysis drops its own temporary views and
    ''' tables inside Load.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

#Region "general logic"
    ''' <summary>
    ''' Tab-separated lines for the deployment-rules non-coverage results. It is set only by the
    ''' three-argument constructor and parsed by showDeploymentRulesNonCoverage.
    ''' </summary>
    Dim _content As String = Nothing
    ''' <summary>
    ''' Optional heading for the deployment-rules results. When it is blank, the title label stays
    ''' hidden.
    ''' </summary>
    Dim _title As String = Nothing

    ''' <summary>
    ''' Constructor for callers that already hold the result rows as text. Results type 6 uses it:
    ''' its lines are parsed from content rather than queried from the database.
    ''' </summary>
    Public Sub New(ByVal sisDesktop As MapModeller, ByVal content As String, ByVal title As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.sis = sisDesktop
        _content = content
        _title = title

    End Sub

    ''' <summary>
    ''' Branches on Globals.ResultsType. Types 1 and 2 count incidents or callouts per station,
    ''' types 3 to 5 run attendance analyses, and type 6 lists deployment-rule gaps taken from
    ''' _content. Each branch sets the caption and the list-view columns that the export code later
    ''' reads back by position. Batch-mode export runs only after a branch finishes normally.
    ''' </summary>
    Private Sub frmResults_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Default source for every branch. Branches 1 and 2 overwrite this local with a filtered
        ' view name, so later code reads the original name from Globals.ResultsTableSource again
        ' where it needs it.
        Dim TableToUse As String = Globals.ResultsTableSource

        ' Show the wait cursors
        Cursor.Current = Cursors.WaitCursor

        ' What kind of results will this form show?
        Select Case Globals.ResultsType
            ' Station-ground counts always come from the historic association table, whatever
            ' ResultsTableSource names.
            Case 1
                TableToUse = "tblIncidentApplianceAssociation"
                Me.Text = "Stations Grounds"

                lvData.Columns.Clear()
                lvData.Columns.Add("Station Id", 80)
                ' Width 0 hides the station name but keeps it as a sub-item, so the name still
                ' reaches the exported results sheet.
                lvData.Columns.Add("Station Name", 0)
                lvData.Columns.Add("Incidents", 80)

                ' But do we need to create a filtered view first?
                Dim ViewToUse As String = Globals.CreateFilteredView(sis, TableToUse, False, "")
                ' An empty name means no view was created, and the query then runs against the
                ' base table itself.
                If ViewToUse <> "" Then TableToUse = ViewToUse

                ' Groups rows by owning station and joins tblBases for the name. For example,
                ' three rows owned by station 12 and one owned by station 7 list 12 first with 3,
                ' then 7 with 1, because the order is by count, descending.
                Dim sqlSb As New System.Text.StringBuilder
                sqlSb.Append("SELECT OwningStation, BaseName, ")
                sqlSb.Append("Count(OwningStation) AS CountOfOwningStation ")
                sqlSb.Append("FROM ")
                sqlSb.Append(TableToUse)
                sqlSb.Append(" INNER JOIN tblBases ON ")
                sqlSb.Append(TableToUse)
                sqlSb.Append(".OwningStation = tblBases.BaseId ")
                sqlSb.Append("GROUP BY OwningStation, BaseName ")
                sqlSb.Append("ORDER BY Count(OwningStation) DESC")

                ' PopulateCbList receives a SELECT whose columns are in the same order as the
                ' three list columns: id, name, count.
                Globals.PopulateCbList(lvData, sqlSb.ToString)

                ' Do we need to delete the temp view?
                If ViewToUse <> "" And Globals.DeleteTempView = True Then
                    ' The view is dropped only when the global DeleteTempView flag allows it;
                    ' otherwise it stays in the database. The view is no longer needed at this
                    ' point.
                    Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)
                End If

            ' Counts callouts per station. It can also draw a spider of lines from each responding
            ' station to the incidents it attended.
            Case 2
                ' If we have already run this test for the current view, then just open the results table
                Dim ApplianceTable As String = "tblAppliances"
                ' Modelled-output tables start with tblMO_. Their appliances are read from the
                ' twin table whose fifth character is changed to R, so tblMO_Run1 reads appliances
                ' from tblMR_Run1.
                If UCase(Strings.Left(TableToUse, 6)) = "TBLMO_" Then
                    ApplianceTable = Globals.ResultsTableSource
                    Mid(ApplianceTable, 5, 1) = "R"
                End If

                Me.Text = "Stations responding to incidents"

                lvData.Columns.Clear()
                lvData.Columns.Add("Station Id", 80)
                lvData.Columns.Add("Station Name", 0)
                lvData.Columns.Add("Callouts", 80)

                ' First, we need to create a view including only the records that are selected on the map
                Dim ViewToUse As String = Globals.CreateFilteredView(sis, TableToUse, True, "")
                If ViewToUse <> "" Then TableToUse = ViewToUse

                ' MakeSqlForBaseCount picks its join shape from the tblMR_ prefix. The rename
                ' above therefore decides whether bases come straight from the modelled table or
                ' through tblApplianceBaseAssociation.
                Dim SqlStatement As String = MakeSqlForBaseCount(TableToUse, ApplianceTable)
                Globals.PopulateCbList(lvData, SqlStatement)

                'Optional output - draw spider
                If sisGetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::RespondingSpider$", "No") = "Yes" Then
                    ' Row count of the filtered view, used only as the denominator of the progress
                    ' bar. The spider query joins more tables and can return a different number of
                    ' rows, which is why the bar update below never goes past 100.
                    Dim recoordsToDraw As Long = Globals.CountRecords(TableToUse)
                    ' Progress window shown non-modally, so this loop keeps control. Its Cancel
                    ' flag is polled after every row.
                    Dim frmP As New frmProcessing
                    frmP.StartPosition = FormStartPosition.CenterScreen
                    frmP.Text = "Creating spider visualisation..."
                    frmP.Show()
                    frmP.prgBar.Minimum = 0
                    frmP.prgBar.Maximum = 100
                    frmP.prgBar.Value = 0

                    Dim StationsDrawn As New List(Of String)
                    Dim sqlSpider As String = ""
                    Dim spiderName As String = ""
                    ' Table that gives the base of each responding vehicle. Historic runs use
                    ' tblApplianceBaseAssociation; modelled runs use the tblMR_ twin of the tblMO_
                    ' source.
                    Dim responseTable As String = Globals.ResultsTableSource
                    If Globals.ResultsTableSource = "tblIncidentApplianceAssociation" Then
                        spiderName = "Historic Data"
                        responseTable = "tblApplianceBaseAssociation"
                    Else
                        ' Drops the six-character prefix for the overlay title, so tblMO_Run1
                        ' gives an overlay called Run1.
                        spiderName = Globals.ResultsTableSource.Substring(6, Globals.ResultsTableSource.Length - 6)
                        Mid(responseTable, 5, 1) = "R"
                    End If
                    ' The query is ordered by BaseId. The loop relies on this order to treat each
                    ' change of BaseId as the start of a new station's group of lines.
                    sqlSpider = makeSqlForSpider(TableToUse, responseTable)

                    'first, lets create the overlay.
                    sisSetInt(sis, 4, 0, "_bRedraw&", 0)
                    ' Redraw is switched off just before this, so the many lines stored below do
                    ' not repaint one by one. Both the error exit and the normal end set _bRedraw&
                    ' back to -1. The returned overlay number receives the lines, the pen setting
                    ' and both themes.
                    Dim overlayNum As Integer = sisLib.createInternalOverlay(sis, spiderName)

                    ' The shared connection is created and opened only when needed. It stays open
                    ' for the other helpers, which check its state the same way.
                    If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
                    If gvAccessCn.State = ConnectionState.Closed Then
                        gvAccessCn.ConnectionString = AccessConString
                        gvAccessCn.Open()
                    End If

                    'Response spider
                    Dim cmSpider As OleDb.OleDbCommand
                    Dim drSpider As OleDb.OleDbDataReader
                    Try
                        ' If the spider query fails, everything set up so far in this branch is
                        ' undone: the progress window, the redraw flag, the temporary view and the
                        ' cursor. Load then returns, so no batch export happens.
                        cmSpider = New OleDb.OleDbCommand(sqlSpider, gvAccessCn)
                        drSpider = cmSpider.ExecuteReader()
                    Catch ex As Exception
                        topMostMsgBox("Error executing SQL: " & sqlSpider & vbNewLine & ex.Message, MessageBoxButtons.OK, _
                                      MessageBoxIcon.Error, gvMsgBoxTitle)
                        frmP.Close()
                        sisSetInt(sis, 4, 0, "_bRedraw&", -1)
                        If ViewToUse <> "" And Globals.DeleteTempView = True Then
                            Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)
                        End If
                        Cursor.Current = Cursors.Default
                        Exit Sub
                    End Try

                    ' Attribute name written onto each stored line. The station theme created
                    ' after the loop colours lines by this attribute.
                    Dim stationPen As String = "StationId$"
                    ' Starts empty, so the first valid row always counts as a change of base and
                    ' starts the first group.
                    Dim lastBaseId As String = ""
                    Dim thisBaseId As String
                    Dim incX As Double, incY As Double, baseX As Double, baseY As Double
                    Dim recsProcessed As Long = 0

                    ' Holds one warning text per station that has no coordinates. Contains is
                    ' checked before adding, so each station is reported once however many rows it
                    ' has.
                    Dim stationsWithNoCoords As New List(Of String)

                    ' Each row is one incident attended from one station. Rows missing any
                    ' coordinate are not drawn. Valid rows become a line from the base to the
                    ' incident, added to the item list named lastBaseId, which holds the current
                    ' station's lines until the id changes.
                    Do While drSpider.Read

                        'check we have coordinates for both B and I. 
                        If IsDBNull(drSpider.Item("IncidentX")) Or IsDBNull(drSpider.Item("IncidentY")) Or IsDBNull(drSpider.Item("BaseId")) Or IsDBNull(drSpider.Item("BaseX")) Or IsDBNull(drSpider.Item("BaseY")) Then
                            'if not, add this station to the end of the audit file. We'll only expect one line per station so check before adding it.
                            If Not IsDBNull(drSpider.Item("BaseId")) AndAlso (IsDBNull(drSpider.Item("BaseX")) Or IsDBNull(drSpider.Item("BaseY"))) Then
                                ' Only rows that have a station but lack station coordinates are
                                ' reported. Rows missing incident coordinates are skipped without
                                ' a message.
                                Dim stationNoCoords As String = String.Format("No coordinates specified for station {0}", drSpider.Item("BaseId"))
                                If Not stationsWithNoCoords.Contains(stationNoCoords) Then
                                    stationsWithNoCoords.Add(stationNoCoords)
                                End If
                            End If

                        Else
                            ' All five values are non-null here, so the conversions read real
                            ' numbers.
                            thisBaseId = CStr(drSpider.Item("BaseId"))
                            baseX = CDbl(drSpider.Item("BaseX"))
                            baseY = CDbl(drSpider.Item("BaseY"))
                            incX = CDbl(drSpider.Item("IncidentX"))
                            incY = CDbl(drSpider.Item("IncidentY"))
                            'Once we see a change to a new base, empty the previous list and start a new one.
                            If thisBaseId <> lastBaseId Then
                                'Empty the previous list
                                If sisGetListSize(sis, "lastBaseId") > 0 Then
                                    ' Before emptying the list, every line collected for the
                                    ' previous station is stamped with that station's id. The
                                    ' attribute is thus written once per group rather than once
                                    ' per line.
                                    sis.SetListStr("lastBaseId", stationPen, lastBaseId)
                                    sis.EmptyList("lastBaseId")
                                End If
                                'and start a new one
                                lastBaseId = thisBaseId
                                'Keep a record of the stations drawn
                                StationsDrawn.Add(lastBaseId)
                            End If
                            'Store line from base to incident
                            sisMoveTo(sis, baseX, baseY, 0)
                            ' The line runs from the base position set by sisMoveTo to the
                            ' incident position, and is stored as a map item.
                            sisLineTo(sis, incX, incY, 0)
                            sisStoreAsLine(sis)
                            ' Adds the line just stored to the current station's list. It is
                            ' stamped with the station id when the base changes or after the loop
                            ' ends.
                            sis.AddToList("lastBaseId")
                        End If

                        ' Update the progress bar
                        recsProcessed += 1
                        ' Percentage of rows done; for example, 250 rows of 1000 give 25. The bar
                        ' only moves forward and never past 100. DoEvents runs only when the bar
                        ' moves, which lets the Cancel click register without yielding on every
                        ' row.
                        Dim newPercent As Integer = CInt(recsProcessed / recoordsToDraw * 100)
                        If newPercent > frmP.prgBar.Value AndAlso newPercent <= 100 Then
                            frmP.prgBar.Value = newPercent
                            Application.DoEvents()
                        End If

                        'Have they clicked Cancel?
                        If frmP.CancelClicked Then Exit Do

                    Loop

                    'Empty the previous list
                    If sisGetListSize(sis, "lastBaseId") > 0 Then
                        ' Flushes the last station's group. The check inside the loop never
                        ' reaches it, because no later base id follows.
                        sis.SetListStr("lastBaseId", stationPen, lastBaseId)
                        sis.EmptyList("lastBaseId")
                    End If

                    ' Closing the reader and disposing the command free the shared connection for
                    ' the queries that follow.
                    drSpider.Close()
                    cmSpider.Dispose()

                    ' Set the pen for the overlay to blank, in readiness for the colour
                    ' set by the individual theme
                    sis.SetStr(5, overlayNum, "_pen$", "Blank")

                    'create stations theme.
                    createStationTheme(StationsDrawn, overlayNum, stationPen)

                    'create length theme.
                    createLengthTheme(overlayNum)

                    ' The progress window is closed before the final redraw and before any warning
                    ' box appears.
                    frmP.Close()
                    frmP = Nothing

                    'Show the drawing because after setting bRedraw to false, all drawing is blocked, even when the event loop is entered. 
                    sisSetInt(sis, 4, 0, "_bRedraw&", -1)
                    ' Redraw is turned back on and forced once, after both themes are in place, so
                    ' the overlay first appears in its final colours.
                    sis.Redraw(1)

                    'Write to the audit file if necessary
                    If stationsWithNoCoords.Count > 0 Then
                        ' Audit lines are written only after drawing has finished, one per
                        ' station. The message box then points the user at the audit file.
                        For Each stn As String In stationsWithNoCoords
                            AuditFileWrite(stn, False)
                        Next

                        Dim msg As New System.Text.StringBuilder
                        msg.Append("Not all responding stations have co-ordinates" & vbNewLine)
                        msg.Append("See audit file for details" & vbNewLine & AuditFileName)

                        topMostMsgBox(msg.ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning, gvMsgBoxTitle)

                    End If


                End If

                ' Do we need to delete the temp view?
                If ViewToUse <> "" And Globals.DeleteTempView = True Then
                    ' Dropped only after the spider, because the spider query reads from the same
                    ' view.
                    Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)
                End If


            ' CalcAttendance sets its own columns, fills lvData and drops its own view.
            Case 3
                Me.Text = "1st and 2nd Appliance attendance"

                ' OK, now let's run the attendance analysis
                CalcAttendance()


            Case 4
                Me.Text = "Life Risk Attendance"

                ' OK, now let's run the attendance analysis
                If Globals.ResultsTypeTargetsAreCoalesced Then
                    ' Coalesced targets score each incident as a whole. Otherwise each arriving
                    ' unit is scored against the target for its position within the incident.
                    calculateIncidentAttendanceCoalesced("LIFE")
                Else
                    CalcAttendanceLifeRisk()
                End If

            Case 5
                Me.Text = "Incident Category Attendance"

                ' OK, now let's run the attendance analysis
                If Globals.ResultsTypeTargetsAreCoalesced Then
                    calculateIncidentAttendanceCoalesced("INCIDENT")
                Else
                    CalcAttendanceIncidentCategory()
                End If

            Case 6
                Me.Text = "Deployment Rules - Non coverage"
                ' The label stays hidden unless the three-argument constructor was given a
                ' non-blank title.
                If Not String.IsNullOrWhiteSpace(_title) Then
                    LabelTitle.Text = _title
                    LabelTitle.Visible = True
                End If
                ' The rows come from _content, so no database query runs for this type.
                showDeploymentRulesNonCoverage()

            Case Else
                ' Returns before the cursor is restored and before batch export, so an unknown
                ' type never writes an output file.
                MsgBox("Unrecognised results type:" & Globals.ResultsType, MsgBoxStyle.Critical, _
                       Globals.gvMsgBoxTitle)
                Exit Sub
        End Select

        ' Show the normal cursors
        Cursor.Current = Cursors.Default

        'If we are in batch mode then export to Excel and close this form. 
        If Globals.gvRunMode = RunMode.Batch Then
            ' Batch runs take the output path from the profile. With none set, a warning is
            ' written and the form stays open.
            Dim outputFilename As String = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")
            If outputFilename = "" Then
                writeExclamation("No output file specified", MessageBoxIcon.Warning)
            Else
                ' exportToExcel returns warning text, such as chart truncation notes. The warning
                ' is shown but does not stop the form closing.
                Dim msg As String = exportToExcel(outputFilename)
                If Not String.IsNullOrWhiteSpace(msg) Then
                    writeExclamation(msg, MessageBoxIcon.Warning)
                End If
                Me.Close()
            End If
        End If

    End Sub

#End Region

#Region "appliance availability logic"
    ''' <summary>
    ''' Builds a per-minute distribution of first-appliance attendance, second-appliance attendance
    ''' and the lag between the two arrivals. Rows arrive ordered by incident and then by arrival,
    ''' so an incident's first row is its first appliance and its next row is its second; later
    ''' arrivals are ignored. An incident is posted to the count arrays when the next incident
    ''' starts, and once more after the loop for the last incident.
    ''' </summary>
    Private Sub CalcAttendance()
        Dim TableToUse As String = Globals.ResultsTableSource
        Dim ApplianceTable As String = "tblAppliances"

        ' If we have already run this test for the current view, then just open the results table
        If UCase(Strings.Left(TableToUse, 6)) = "TBLMO_" Then
            ApplianceTable = Globals.ResultsTableSource
            Mid(ApplianceTable, 5, 1) = "R"
        End If

        ' First, we need to create a view including only the records that are selected on the map
        Dim ViewToUse As String = Globals.CreateFilteredView(sis, TableToUse, True, "")

        ' If no view is created, then we must be running in batch mode and there is no
        ' mapping involved - so we must not change the source table
        If ViewToUse <> "" Then

            ' Check this view contains any records! If it doesn't then exit
            If CountRecords(ViewToUse) = 0 Then
                ' Each early exit drops the view it created and then closes the form.
                ExecuteSql("DROP VIEW " & ViewToUse, True, 0)
                MsgBox("Selected data contains no records" & vbNewLine & "Are your filters set correctly?", _
                       MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Me.Close()
                Exit Sub
            End If

            ' Check this view contains only one vehicle class
            Dim numVehicleClasses As Integer = GetNumVehicleClasses(ViewToUse, ApplianceTable)
            ' If more than one vehicle class is found, the user is asked whether to go on, and the
            ' view is dropped if they answer No.
            If numVehicleClasses > 1 Then
                If MsgBox("Selected data contains more than one Vehicle Type" & _
                          vbNewLine & "Do you want to continue with the analysis?", MsgBoxStyle.YesNo, _
                          Globals.gvMsgBoxTitle) = MsgBoxResult.No Then
                    ExecuteSql("DROP VIEW " & ViewToUse, True, 0)
                    Me.Close()
                    Exit Sub
                End If
            End If
            ' Zero classes means no row of the view joined to a vehicle class through
            ' ApplianceTable.
            If numVehicleClasses = 0 Then
                ExecuteSql("DROP VIEW " & ViewToUse, True, 0)
                MsgBox("Selected data contains no Vehicle Types" & vbNewLine & "Did the modelling operation complete?", _
                       MsgBoxStyle.Exclamation, Globals.gvMsgBoxTitle)
                Me.Close()
                Exit Sub
            End If

            ' Get some parameters
            Dim LagIgnore As Boolean = sisGetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnore$", "No") = "Yes"
            ' Lag ignoring stays off unless the profile says Yes. The hour limit defaults to 3 and
            ' must parse as a number, or Double.Parse throws.
            Dim LagIgnoreHours As Double = Double.Parse(sisGetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnoreHours$", "3"))

            ' Start analysing
            Dim Tot2ndAppLagPreCoIgnore As Integer = 0

            Dim Tot1stAppEntry As Integer = 0
            Dim Tot2ndAppEntry As Integer = 0
            Dim TotLagEntry As Integer = 0
            Dim Tot1stApp() As Integer
            Dim Tot2ndApp() As Integer
            Dim TotLag() As Integer

            ' Initialise the count variables
            Dim MaxVal As Double = GetMaxVal(ViewToUse)
            ' The largest attendance time in minutes sets the array size. GetMaxVal returns 0 on
            ' failure, which gives arrays with a single slot.
            If MaxVal > Int32.MaxValue Then
                MsgBox("Data range is too large" & vbNewLine & "Check WaitInMinutes column values", _
                       MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Me.Close()
                Exit Sub
            End If

            ' Int truncates, so a largest time of 14.9 minutes gives MaxMinutes 14. ReDim with 14
            ' makes 15 slots, 0 to 14, enough for every whole-minute attendance time in the view.
            Dim MaxMinutes As Integer = CInt(Int(MaxVal))
            ReDim Tot1stApp(MaxMinutes)
            ReDim Tot2ndApp(MaxMinutes)
            ReDim TotLag(MaxMinutes)

            ' New Integer arrays already hold zeros, so this loop only restates their starting
            ' values.
            For A As Integer = 0 To MaxMinutes - 1
                Tot1stApp(A) = 0
                Tot2ndApp(A) = 0
                TotLag(A) = 0
            Next

            ' Open the connection to the database
            If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection

            ' The same lazy open of the shared connection that the other helpers use.
            If gvAccessCn.State = ConnectionState.Closed Then
                gvAccessCn.ConnectionString = Globals.AccessConString
                gvAccessCn.Open()
            End If

            ' Get the attendance records
            Dim sql As String = MakeSqlForAttendance(ViewToUse, ApplianceTable)
            ' MakeSqlForAttendance returns AttTime in minutes and orders rows by incident and then
            ' by arrival, which the loop below depends on.
            Dim cm As New OleDb.OleDbCommand(sql, gvAccessCn)

            Dim dr As OleDb.OleDbDataReader

            Try
                dr = cm.ExecuteReader()
            Catch ex As Exception
                MsgBox("Error executing SQL: " & sql & vbNewLine & ex.Message, _
                       MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                Exit Sub
            End Try

            ' State for the incident being assembled. A value of -1 in Min1, Min2 or LagMin means
            ' no value yet, and the posting code skips any value below zero.
            Dim CurrentIncident As Long = -1
            Dim Min1 As Integer = -1
            Dim Min2 As Integer = -1
            Dim LagMin As Integer = -1
            Dim TotVeh As Integer = 0
            Dim InAtt1 As Double = 0
            Dim Van1 As String = ""
            Dim Van2 As String = ""

            Do While dr.Read

                Dim VehicleClass As String = CStr(dr.Item("VehicleClass"))
                Dim IncidentNo As Long = CLng(dr.Item("IncidentNo"))
                ' Minutes from assignment to arrival, rounded to six places before Int truncates
                ' them, the same rounding GetMaxVal uses.
                Dim AttTime As Double = Math.Round(CDbl(dr.Item("AttTime")), 6)
                ' Arrival as an OLE date counted in days, so a difference times 24 times 60 gives
                ' minutes.
                Dim InAtt As Double = CDbl(dr.Item("InAttendance").ToOAdate)
                Dim VehicleId As String = CStr(dr.Item("PumpId"))
                ' Add to counter for total number of records
                TotVeh += 1

                ' Same incident as the previous row. Only the first such row, the second arrival,
                ' is kept.
                If IncidentNo = CurrentIncident Then

                    ' Same incident - only the second vehicle to arrive is stored
                    If Min2 < 0 Then
                        ' Lag is the gap between the first and second arrivals. For example,
                        ' arrivals at day fractions 0.5000 and 0.5035 give 0.0035 × 1440 = 5.04
                        ' minutes, stored as LagMin 5.
                        Dim LagTime As Double = Math.Round((InAtt - InAtt1) * 24 * 60, 6)
                        Min2 = CInt(Int(AttTime))
                        LagMin = CInt(Int(LagTime))
                        Van2 = VehicleId
                    End If

                Else
                    ' The incident number has changed, so must be starting 1st entry
                    ' Post the details of the previous incident first

                    If Min1 >= 0 Then
                        ' Posts the finished previous incident before this row starts a new one.
                        ' Tot1stAppEntry tracks the highest minute used, so the table can stop
                        ' there.
                        Tot1stApp(Min1) += 1
                        Tot1stAppEntry = Math.Max(Min1, Tot1stAppEntry)
                    End If

                    ' With LagIgnore on and a 3-hour limit, a lag of 200 minutes (3.33 hours)
                    ' drops both the second arrival and the lag. With LagIgnore off, nothing is
                    ' dropped. A second arrival with the same vehicle id as the first is counted
                    ' apart and reported, not added to the second-appliance or lag columns.
                    If Min2 >= 0 Then
                        ' If not ignoring lag checks, OR if we are ignoring
                        ' long lags but the lag is less than the value entered then
                        If Not ((LagMin / 60) > LagIgnoreHours And LagIgnore) Then
                            ' If the 1st and 2nd stations were different
                            If Van1 <> Van2 Then
                                ' Add to total number of 2nd appliances
                                Tot2ndApp(Min2) += 1

                                ' Sort out max minutes
                                If LagMin > TotLag.GetUpperBound(0) Then
                                    ' Lag is not bounded by the largest attendance time, so the
                                    ' lag array grows to fit. ReDim Preserve keeps the counts
                                    ' already stored.
                                    ReDim Preserve TotLag(LagMin)
                                End If
                                TotLag(LagMin) += 1

                                ' Get highest numbers
                                Tot2ndAppEntry = Math.Max(Min2, Tot2ndAppEntry)
                                TotLagEntry = Math.Max(LagMin, TotLagEntry)

                            Else
                                ' If the stations were the same then add to the number coincident with the 
                                ' 1st vehicle
                                Tot2ndAppLagPreCoIgnore += 1

                            End If

                        End If

                    End If

                    ' Store latest numbers
                    Min1 = CInt(Int(AttTime))
                    ' Starts the new incident from this row: its attendance becomes the
                    ' first-appliance time, and the second-appliance and lag slots are cleared.
                    Min2 = -1
                    LagMin = -1
                    CurrentIncident = IncidentNo
                    InAtt1 = InAtt
                    Van1 = VehicleId

                End If

            Loop

            ' Store details of last vehicle - Same logic as above
            ' (This should be tidied as duplicates code!) ... 
            If Min1 >= 0 Then
                ' The last incident has no following row to trigger posting, so the same rules are
                ' applied once more here.
                Tot1stApp(Min1) += 1
                Tot1stAppEntry = Math.Max(Min1, Tot1stAppEntry)
            End If

            If Min2 >= 0 Then
                ' If not ignoring lag checks, OR if we are ignoring
                ' long lags but the lag is less than the value entered then
                If Not ((LagMin / 60) > LagIgnoreHours And LagIgnore) Then
                    ' If the 1st and 2nd stations were different
                    If Van1 <> Van2 Then
                        Tot2ndApp(Min2) += 1
                        If LagMin > TotLag.GetUpperBound(0) Then
                            ReDim Preserve TotLag(LagMin)
                        End If
                        TotLag(LagMin) += 1

                        Tot2ndAppEntry = Math.Max(Min2, Tot2ndAppEntry)
                        TotLagEntry = Math.Max(LagMin, TotLagEntry)

                    Else
                        ' If the stations were the same then add to the number coincident with the 
                        ' 1st vehicle
                        Tot2ndAppLagPreCoIgnore += 1

                    End If

                End If

            End If

            'Need to close the data reader to release the connection
            dr.Close()
            ' The reader is closed first, because the DROP VIEW that follows goes through the same
            ' shared connection.
            cm.Dispose()

            ' Delete temp view
            Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)

            ' Add the fields
            lvData.Columns.Clear()
            ' Four columns: minute band, then the first-appliance, second-appliance and lag
            ' counts. GetChartRows and the chart ranges in exportToExcel assume this order.
            lvData.Columns.Add("Minutes", 80, HorizontalAlignment.Right)
            lvData.Columns.Add("1st Appliance", 80, HorizontalAlignment.Right)
            lvData.Columns.Add("2nd Appliance", 80, HorizontalAlignment.Right)
            lvData.Columns.Add("Lag", 80, HorizontalAlignment.Right)

            ' And then add the values - have to do them all in one go as can't add to the list twice
            Dim MaxCol As Integer = Math.Max(Math.Max(Tot1stAppEntry, Tot2ndAppEntry), TotLagEntry)

            ' Rows run up to the highest minute used in any of the three columns. A column whose
            ' own highest minute is lower gets blanks after it, and GetChartRows relies on those
            ' blanks to find the column's length.
            For A As Integer = 0 To MaxCol

                Dim LI As New ListViewItem

                ' Band label. Row 3 reads 3-<4 and counts times from 3 up to, but not including, 4
                ' minutes, matching the Int truncation above.
                LI.Text = CStr(A) & "-<" & CStr(A + 1)

                If A <= Tot1stAppEntry Then LI.SubItems.Add(CStr(Tot1stApp(A))) Else LI.SubItems.Add("")

                If A <= Tot2ndAppEntry Then LI.SubItems.Add(CStr(Tot2ndApp(A))) Else LI.SubItems.Add("")

                If A <= TotLagEntry Then LI.SubItems.Add(CStr(TotLag(A))) Else LI.SubItems.Add("")

                lvData.Items.Add(LI)

            Next

            Dim ignoredMsg As String
            ' The same-vehicle count is reported once, after the table has been built.
            If Tot2ndAppLagPreCoIgnore > 0 Then
                ignoredMsg = String.Format(
                    "Second appliance and lag have been ignored for {0} incidents where the second appliance is actually the first appliance making a return visit",
                    Tot2ndAppLagPreCoIgnore)
                writeExclamation(ignoredMsg, MessageBoxIcon.Information)
            End If

        End If

    End Sub

#End Region

#Region "batchable functions"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' START - BATCHABLE FUNCTIONS
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click

        ' Open a file and output the data held in the list view control
        Dim fileExtensionIndex As Integer = 2
        ' In the filter string below, filter index 1 is .xlsx and index 2 is .xls. The format used
        ' last is remembered in the profile, and xls is the default.
        If sisGetProfileStr(sis, "WorkloadModeller::Excel::Extension$", "xls").ToLower = "xlsx" Then
            fileExtensionIndex = 1
        End If

        Dim ExcelFileName As String = ""

        Dim msg As String

        SaveFileDialog1.Title = "Save Incidents and Stations data"

        ' Attendance results get a default file name from the source table. Historic data becomes
        ' Historic Data, and tblMO_Run1 becomes Run1.
        If Globals.ResultsType = 3 Or Globals.ResultsType = 5 _
                Or Globals.ResultsType = 4 Then
            SaveFileDialog1.Title = "Save attendance analysis"
            'trim 'tblMO_' prefix if present
            Dim defaultFilename As String = Globals.ResultsTableSource
            If defaultFilename = "tblIncidentApplianceAssociation" Then
                defaultFilename = "Historic Data"
            ElseIf defaultFilename.StartsWith("tblMO_") Then
                defaultFilename = defaultFilename.Substring(6, defaultFilename.Length - 6)
            End If
            SaveFileDialog1.FileName = defaultFilename
        End If

        ' The dialog itself asks before replacing an existing file.
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.Filter = "Excel Workbook|*.xlsx|Excel 97-2003 Workbook|*.xls"
        SaveFileDialog1.FilterIndex = fileExtensionIndex

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

            ' Open a file and output the data held in the list view control
            ExcelFileName = SaveFileDialog1.FileName

            ' The user has already agreed to the overwrite, so the old file is removed first. If
            ' it cannot be deleted, the export is abandoned with a message.
            If System.IO.File.Exists(ExcelFileName) Then
                Try
                    System.IO.File.Delete(ExcelFileName)
                Catch ex As Exception
                    MsgBox("Unable to delete existing file" & vbNewLine & ex.Message, _
                           MsgBoxStyle.Information, Globals.gvMsgBoxTitle)
                    Exit Sub
                End Try
            End If

            Cursor.Current = Cursors.WaitCursor
            ' exportToExcel builds and saves the whole workbook. A non-empty return is a warning,
            ' not a failure.
            msg = exportToExcel(ExcelFileName)
            Cursor.Current = Cursors.Default

            If msg <> "" Then
                writeExclamation(msg, MessageBoxIcon.Warning)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a workbook through Excel automation. It adds a title sheet, a results sheet after it,
    ''' and for types other than 4, 5 and 6 one or three chart sheets after that. Sheets are added
    ''' with the After argument, so they appear in that order. The save format follows the file
    ''' extension, which is remembered in the profile. Excel is then quit and its COM object
    ''' released. Returns chart truncation notes or an empty string.
    ''' </summary>
    Private Function exportToExcel(ByVal ExcelFileName As String) As String

        Dim exwb As Excel.Workbook

        Dim exwsTitle As Excel.Worksheet
        Dim exwsData As Excel.Worksheet
        Dim exwsChart As Excel.Worksheet
        Dim exwsChart2 As Excel.Worksheet
        Dim exwsChart3 As Excel.Worksheet

        Dim msg As String = ""

        Cursor.Current = Cursors.WaitCursor

        ' Get an Excel object
        Dim excelApp As Excel.Application = CType(CreateObject("Excel.Application"), Excel.Application)
        exwb = excelApp.Workbooks.Add

        ' Add worksheets
        ' Title pages
        exwsTitle = exwb.Worksheets.Add

        ' Write title page & get TitleText for the chart comment & audit log
        Dim titleTextAssignedPassedByRefs As String = Nothing
        ' The variable passed in starts as Nothing. WriteResultsTitlePage fills its ByRef text
        ' only when given a non-Nothing string, so no title text comes back here.
        WriteResultsTitlePage(exwsTitle, titleTextAssignedPassedByRefs)

        ' Add results and charts
        exwsData = exwb.Worksheets.Add(System.Reflection.Missing.Value, exwsTitle)

        ' Different format depending on the type
        Select Case Globals.ResultsType
            ' Attendance-target results get no chart sheet, so the results sheet is the last
            ' sheet.
            Case 4
                ' Write results
                WriteResultsSheet(exwsData)

            Case 5
                ' Write results
                WriteResultsSheet(exwsData)

            Case 6
                WriteDeploymentRulesCoverageSheet(exwsData)

            Case Else
                ' Add charts of results 
                Dim chartSheetComments As New Text.StringBuilder
                ' The chart sheet is placed after the data sheet before any data is written. The
                ' chart ranges point at that data sheet.
                exwsChart = exwb.Worksheets.Add(System.Reflection.Missing.Value, exwsData)

                'Write results sheet
                WriteResultsSheet(exwsData)

                If Globals.ResultsType = 3 Then

                    ' Counts of filled rows in the first-appliance, second-appliance and lag
                    ' columns of lvData.
                    Dim numChartRowsApp1 As Integer = GetChartRows(1)
                    Dim numChartRowsApp2 As Integer = GetChartRows(2)
                    Dim numChartRowsLag As Integer = GetChartRows(3)

                    'Excel limitations other than xlsx. 
                    'A series can have no more than  1000 entries.
                    'So if the Results table has more than this we will truncate it at 1000.
                    If numChartRowsApp1 > 1000 Then
                        ' When a series is cut to 1000 rows, a note is added to the returned
                        ' warning text, with a line break between notes.
                        numChartRowsApp1 = 1000
                        chartSheetComments.Append("Chart for appliance 1 has been truncated to 1000 rows")
                    End If
                    If numChartRowsApp2 > 1000 Then
                        numChartRowsApp2 = 1000
                        If chartSheetComments.ToString <> "" Then chartSheetComments.Append(vbNewLine)
                        chartSheetComments.Append("Chart for appliance 2 has been truncated to 1000 rows")
                    End If
                    If numChartRowsLag > 1000 Then
                        numChartRowsLag = 1000
                        If chartSheetComments.ToString <> "" Then chartSheetComments.Append(vbNewLine)
                        chartSheetComments.Append("Chart for lag has been truncated to 1000 rows")
                    End If

                    ' The range covers rows 1 to count plus 1, because row 1 holds the headers.
                    ' Column 1 gives the minute labels and column 2 the first-appliance counts.
                    ' The next two charts use column 3 for the second appliance and column 4 for
                    ' the lag.
                    WriteChartSheet(exwsData, exwsChart, "1st Appliance", "Appliance Attendance Minutes - 1st Appliance", _
                                    1, 1, numChartRowsApp1 + 1, 2)

                    exwsChart2 = exwb.Worksheets.Add(System.Reflection.Missing.Value, exwsChart)
                    WriteChartSheet(exwsData, exwsChart2, "2nd Appliance", "Appliance Attendance Minutes - 2nd Appliance", _
                                    1, 1, numChartRowsApp2 + 1, 3)

                    exwsChart3 = exwb.Worksheets.Add(System.Reflection.Missing.Value, exwsChart2)
                    WriteChartSheet(exwsData, exwsChart3, "Lag", "Total number of 2nd Appliances arrival after 1st Appliance", _
                    1, 1, numChartRowsLag + 1, 4)
                Else
                    ' Types 1 and 2 chart column 3, the count, against column 1, the station id,
                    ' over every list row.
                    WriteChartSheet(exwsData, exwsChart, "Chart", "", 1, 1, GetChartRows(2) + 1, 3)
                End If

                If chartSheetComments.Length > 0 Then
                    msg = chartSheetComments.ToString
                End If

        End Select

        Cursor.Current = Cursors.Default

        ' Delete any unwanted worksheets
        DeleteUnwantedSheets(exwb)

        ' Do the SaveAs while we're at it
        Dim saveAs As Boolean = True
        ' In batch mode no dialog has removed an existing file, so it is deleted here. If that
        ' fails, the save is skipped, but Excel is still closed.
        If gvRunMode = RunMode.Batch Then
            'delete the file so can write again
            If System.IO.File.Exists(ExcelFileName) Then
                Try
                    System.IO.File.Delete(ExcelFileName)
                Catch ex As Exception
                    writeExclamation(ex.Message, MessageBoxIcon.Warning)
                    saveAs = False
                End Try
            End If
        End If

        If saveAs Then
            ' The extension decides the format. Names ending .xlsx are saved as Open XML; anything
            ' else is saved in the older binary format. The choice is stored, so the next export
            ' dialog opens on the same filter.
            If ExcelFileName.EndsWith(".xlsx") Then
                exwb.SaveAs(ExcelFileName, Excel.XlFileFormat.xlOpenXMLWorkbook)
                'save new extension
                sisSetProfileStr(sis, "WorkloadModeller::Excel::Extension$", "xlsx")
            Else
                exwb.SaveAs(ExcelFileName, Excel.XlFileFormat.xlExcel5)
                'save new extension
                sisSetProfileStr(sis, "WorkloadModeller::Excel::Extension$", "xls")
            End If
        End If

        ' The workbook is closed and Excel quit even when saving was skipped.
        ' FinalReleaseComObject drops the runtime's reference to the Excel application.
        exwb.Close()
        exwb = Nothing
        excelApp.Quit()
        If System.Runtime.InteropServices.Marshal.IsComObject(excelApp) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(excelApp)


        Return msg
    End Function

    ''' <summary>
    ''' Returns how many list rows a chart should cover. For attendance results it counts the
    ''' non-blank cells in sub-item column col: 1 is the first appliance, 2 the second appliance and
    ''' 3 the lag. Blanks only come after a column's own last value, so the count is also that
    ''' column's last filled row. For example, values up to minute 20 in a 31-row table give 21.
    ''' </summary>
    Private Function GetChartRows(ByVal col As Integer) As Integer
        ' Examine the listview control's subitem corresponding to col for 1st_appliance (col = 1) 
        ' and 2nd_appliance (col = 2)
        ' Some will be blank and any blank ones at the end of the table may be ignored
        Select Case Globals.ResultsType
            Case 1, 2
                GetChartRows = lvData.Items.Count
            Case 3
                ' Put in filter to ignore blank values in subitem 
                Dim val As Integer = 0
                For Each lvi As ListViewItem In lvData.Items
                    lvi.SubItems.Item(col).ToString()
                    If lvi.SubItems.Item(col).Text <> "" Then
                        val = val + 1
                    End If
                Next
                GetChartRows = val
            Case Else
                GetChartRows = lvData.Items.Count
        End Select
    End Function

    ''' <summary>
    ''' Copies lvData into the sheet: headers in row 1, then one row per list item, with one cell
    ''' per sub-item. For the attendance-target results it turns the time columns into Excel times
    ''' and right-aligns the fourth column.
    ''' </summary>
    Private Sub WriteResultsSheet(ByVal exws As Excel.Worksheet)

        exws.Name = "Results"

        ' Add table headers
        Dim CurRow As Integer = 1

        For Col As Integer = 1 To lvData.Columns.Count

            ' The list's column headers are zero-based and sheet columns one-based, so sheet
            ' column Col takes header Col minus 1.
            exws.Cells(CurRow, Col) = lvData.Columns.Item(Col - 1).Text

        Next

        'we don't care about starting with a zero just because it is formatted like an id.
        If Globals.ResultsType = 1 Or Globals.ResultsType = 2 Then
            For Each lvi As ListViewItem In lvData.Items
                ' A leading apostrophe makes Excel store an all-digit station id as text, so 007
                ' keeps its zeros. The apostrophe is added to the list item itself, so it also
                ' shows in the form afterwards.
                If System.Text.RegularExpressions.Regex.IsMatch(lvi.Text, "^\d+$") Then lvi.Text = "'" & lvi.Text
            Next
        End If

        ' Then add the values
        For Each lvi As ListViewItem In lvData.Items

            CurRow = CurRow + 1
            Dim nsubitems As Integer = lvi.SubItems.Count

            For Col As Integer = 1 To nsubitems
                ' If a cell fails to write, it is skipped and the loop carries on with the rest of
                ' the row.
                Try
                    exws.Cells(CurRow, Col) = lvi.SubItems.Item(Col - 1).Text

                    If Col = 4 And (Globals.ResultsType = 5 _
                                    Or Globals.ResultsType = 4) Then exws.Cells(CurRow, Col).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

                    ' Columns 8 onward are Mean, St Dev, Min, Max and Median from SetUpListView.
                    ' FormatTime wrote them as mm:ss or hh:mm:ss.
                    If Col >= 8 And (Globals.ResultsType = 5 _
                                Or Globals.ResultsType = 4) Then
                        Dim targetTimeStr As String = lvi.SubItems.Item(Col - 1).Text
                        ' Five characters means mm:ss, so 00: is put in front to make Excel read
                        ' 07:30 as seven and a half minutes rather than seven hours thirty. A
                        ' blank St Dev cell takes the other branch and stays blank.
                        If targetTimeStr.Length = 5 Then
                            'set mm:ss
                            exws.Cells(CurRow, Col) = "00:" & targetTimeStr
                            exws.Cells(CurRow, Col).NumberFormat = "mm:ss"
                        Else
                            'set as hh:mm:ss
                            exws.Cells(CurRow, Col) = targetTimeStr
                            exws.Cells(CurRow, Col).NumberFormat = "hh:mm:ss"
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        Next

    End Sub

#Region "batchable life risk functions"

    ''' <summary>
    ''' Gets the maximum attendance time (in minutes) from the supplied view.
    ''' Used for analysis of distribution of attendance times.
    ''' </summary>
    ''' <param name="View">The name of the table or view to query.</param>
    ''' <returns>The maximum attendance time in minutes as a Double (not integer).</returns>
    ''' <remarks>Will be passed a filtered view including only the selected records.</remarks>
    Private Function GetMaxVal(ByVal View As String) As Double

        ' Open the connection to the database
        Dim sql As String = "SELECT Max(([inattendance]-[Assigned])*24*60) AS MaxVal FROM " & View
        ' Minutes from assignment to arrival. For example, times 0.01 days apart give 0.01 × 24 ×
        ' 60 = 14.4 minutes.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection

        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Get the attendance records

        Try
            Dim cmM As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, gvAccessCn)
            Dim drM As OleDb.OleDbDataReader = cmM.ExecuteReader()
            drM.Read()
            ' Rounded to six places like AttTime in CalcAttendance, so the array size and the
            ' indices both truncate from the same rounded values.
            GetMaxVal = Math.Round(CDbl(drM.Item(0)), 6)
            drM.Close()
            cmM.Dispose()

        Catch ex As Exception
            ' This wil happen if the view is empty 
            ' Should never happen as will have already been checked
            ' Just set to zero so we'll pick this up in the calling procedure
            GetMaxVal = 0
        End Try

    End Function

    ''' <summary>
    ''' Returns SQL for a table containing attendance details.
    ''' </summary>
    ''' <param name="View">The name of the view containing the filtered records.</param>
    ''' <param name="ApplianceTable">The name of the table containing the appliance details.</param>
    ''' <returns>A string containing the SQL statement.</returns>
    Private Function MakeSqlForAttendance(ByVal View As String, ByVal ApplianceTable As String) As String

        Dim sql As New System.Text.StringBuilder

        ' AttTime is the minutes from assignment to arrival. The view supplies both times and
        ' IncidentNo; the vehicle class name comes through ApplianceTable and tblVehicleClasses.
        sql.Append("SELECT tblVehicleClasses.VehicleClass, IncidentNo, ([inattendance]-[Assigned])*24*60 AS AttTime, inattendance")
        sql.AppendFormat(", {0}.VehicleId As PumpId", ApplianceTable)
        sql.Append(" FROM ")
        sql.Append(View)
        sql.Append(" INNER JOIN (")
        sql.Append(ApplianceTable)
        sql.Append(" INNER JOIN tblVehicleClasses ON ")
        sql.Append(ApplianceTable)
        sql.Append(".VehicleClass = tblVehicleClasses.VehicleClassPk) ON ")
        sql.Append(View)
        sql.Append(".VehicleId = ")
        sql.Append(ApplianceTable)
        sql.Append(".VehicleId ")
        ' Ordering by incident and then arrival is required: CalcAttendance treats an incident's
        ' first row as the first appliance and its next row as the second.
        sql.Append("ORDER BY IncidentNo, InAttendance, ([inattendance]-[Assigned])*24*60")

        MakeSqlForAttendance = sql.ToString

    End Function

    ''' <summary>
    ''' Returns SQL to create a query (view) of the number of callouts for each station, using the criteria specified in the view.
    ''' </summary>
    ''' <param name="View">A string containing the name of the view that has already been created.</param>
    ''' <returns>A string containing the SQL statement.</returns>
    ''' <remarks>It appears that this duplicates GetGridBases, but on reflection, it doesn't.</remarks>
    Private Function MakeSqlForBaseCount(ByVal View As String, ByVal ApplianceTable As String) As String

        ' Makes an SQL statement to get the list of stations and the number of incidents 
        ' they were assigned, given a set of records returned in the given view
        Dim SqlStr As New System.Text.StringBuilder

        ' Counts the view's rows for each base, so a station whose vehicles appear on ten rows
        ' gets 10.
        SqlStr.Append("SELECT tblBases.BaseId, tblBases.BaseName, ")
        SqlStr.Append("Count(tblBases.BaseId) AS CountOfBaseId")

        ' Modelled tblMR_ appliance tables carry BaseId themselves. For tblAppliances, the base is
        ' found one join further, through tblApplianceBaseAssociation.
        If UCase(Strings.Left(ApplianceTable, 6)) = "TBLMR_" Then
            SqlStr.Append(" FROM (")
            SqlStr.Append(View)
            SqlStr.Append(" INNER JOIN ")
            SqlStr.Append(ApplianceTable)
            SqlStr.Append(" ON ")
            SqlStr.Append(View)
            SqlStr.Append(".VehicleId = ")
            SqlStr.Append(ApplianceTable)
            SqlStr.Append(".VehicleId) INNER JOIN tblBases ON  ")
            SqlStr.Append(ApplianceTable)
            SqlStr.Append(".BaseId = tblBases.BaseId ")
        Else
            SqlStr.Append(" FROM ")
            SqlStr.Append("((")
            SqlStr.Append(View)
            SqlStr.Append(" INNER JOIN tblAppliances ON ")
            SqlStr.Append(View)
            SqlStr.Append(".VehicleId = tblAppliances.VehicleId)")
            SqlStr.Append(" INNER JOIN tblApplianceBaseAssociation ON tblAppliances.VehicleId = tblApplianceBaseAssociation.VehicleId)")
            SqlStr.Append(" INNER JOIN tblBases ON tblApplianceBaseAssociation.BaseId = tblBases.BaseId ")
        End If

        SqlStr.Append("GROUP BY tblBases.BaseId, tblBases.BaseName ")
        SqlStr.Append("ORDER BY tblBases.BaseId")

        MakeSqlForBaseCount = SqlStr.ToString

    End Function

    ''' <summary>
    ''' Returns the number of distinct vehicle classes found in the given view.
    ''' </summary>
    Private Function GetNumVehicleClasses(ByVal View As String, ByVal ApplianceTable As String) As Integer

        Dim SqlStr As New System.Text.StringBuilder

        ' The subquery is wrapped in parentheses so CountRecords can use it where it expects a
        ' table source. It then counts one row per distinct vehicle class.
        SqlStr.Append("(SELECT DISTINCT tblVehicleClasses.VehicleClass FROM (")
        SqlStr.Append(View)
        SqlStr.Append(" INNER JOIN ")
        SqlStr.Append(ApplianceTable)
        SqlStr.Append(" ON ")
        SqlStr.Append(View)
        SqlStr.Append(".VehicleId = ")
        SqlStr.Append(ApplianceTable)
        SqlStr.Append(".VehicleId) INNER JOIN tblVehicleClasses ON ")
        SqlStr.Append(ApplianceTable)
        SqlStr.Append(".VehicleClass = tblVehicleClasses.VehicleClassPk)")

        Return CInt(Globals.CountRecords(SqlStr.ToString))

    End Function
#End Region

#End Region

    ''' <summary>
    ''' Adds a clustered column chart to exws, drawn from two columns of the results sheet: label
    ''' column ileft and value column iright, both from row itop to row ibottom. The title, the axis
    ''' titles and whether a legend shows depend on the results type. ChartTitle is used only for
    ''' type 3.
    ''' </summary>
    Private Sub WriteChartSheet(ByVal ExWsResults As Excel.Worksheet, ByVal exws As Excel.Worksheet, ByVal SheetName As String, _
                                ByVal ChartTitle As String, ByVal itop As Integer, ByVal ileft As Integer, ByVal ibottom As _
                                Integer, ByVal iright As Integer)

        Try
            ' A name the sheet cannot take is reported, and the chart is still built.
            exws.Name = SheetName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, gvMsgBoxTitle)
        End Try

        Dim oChtobj As Excel.ChartObject

        ' Get a chart object
        oChtobj = exws.ChartObjects.Add(50, 50, Globals.ExcelFormatting.ChartWidth, Globals.ExcelFormatting.ChartHeight)

        ' Get a chart
        Dim exc As Excel.Chart

        ' Chart inside the chart object just added, at a fixed position of 50 by 50 with the width
        ' and height from Globals.ExcelFormatting.
        exc = oChtobj.Chart

        Try

            ' Set the source data for the overall chart
            Dim sb As New Text.StringBuilder
            ' Builds an address such as $A$1:$A$11,$C$1:$C$11 for ileft 1, iright 3, itop 1 and
            ' ibottom 11. Chr(n + 64) maps 1 to A, so only columns A to Z can be addressed.
            sb.Append("$")
            sb.Append(Chr(ileft + 64))
            sb.Append("$")
            sb.Append(itop)
            sb.Append(":$")
            sb.Append(Chr(ileft + 64))
            sb.Append("$")
            sb.Append(ibottom)
            sb.Append(",")
            sb.Append("$")
            sb.Append(Chr(iright + 64))
            sb.Append("$")
            sb.Append(itop)
            sb.Append(":$")
            sb.Append(Chr(iright + 64))
            sb.Append("$")
            sb.Append(ibottom)

            Dim SourceDataAddress As String = sb.ToString
            Dim SourceData As Excel.Range = ExWsResults.Range(SourceDataAddress)
            ' The two ranges become one source, so the first column gives the categories and the
            ' second the values.
            exc.SetSourceData(SourceData)

            ' Series run down columns, so each column of the source is read as one series.
            exc.PlotBy = Excel.XlRowCol.xlColumns
            exc.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowNone)

            ' Define the chart type
            exc.ChartType = Excel.XlChartType.xlColumnClustered

            ' Show the chart title
            exc.HasTitle = True

            ' Suppress legend if not required
            Select Case Globals.ResultsType

                ' Types 1 and 2 use fixed titles and ignore ChartTitle.
                Case 1
                    exc.ChartTitle.Text = "Incidents assigned to stations"
                    Globals.WriteChartAxesTitles(exc, "Stations", "Incidents")
                    exc.HasLegend = False

                Case 2
                    exc.ChartTitle.Text = "Callouts per station"
                    Globals.WriteChartAxesTitles(exc, "Stations", "Callouts")
                    exc.HasLegend = False

                Case 3
                    exc.ChartTitle.Text = ChartTitle

                    Globals.WriteChartAxesTitles(exc, "Minutes", "Callouts")
                    exc.HasLegend = False

                Case Else
                    exc.ChartTitle.Text = "Unspecified"

            End Select

            Try
                ' Value labels are put on each bar. Any error from this call is ignored.
                exc.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
            Catch ex As Exception
                ' labels may already exist
            End Try

            oChtobj.Activate()
            exc.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).Select()

        Catch ex As Exception
            ' Any chart failure is reported, and the export goes on with the remaining sheets.
            MsgBox("Error creating chart:" & vbNewLine & ex.Message, MsgBoxStyle.Critical, _
                   Globals.gvMsgBoxTitle)
        End Try

        exc = Nothing

    End Sub

    ''' <summary>
    ''' Writes the title sheet and builds the same information as one line of text. ExWs may be
    ''' Nothing, as when CreateKdeOverlay calls it; then only the text is built. Row 1 holds the
    ''' title and rows 2 and 3 the date and time. Next come the source table, the coalesce start
    ''' option when used, the model inputs for modelled tables and the filters from
    ''' Globals.WriteFiltersToExcel.
    ''' </summary>
    Private Sub WriteResultsTitlePage(ByVal ExWs As Excel.Worksheet, ByRef titleTextAsString As String)

        Dim sheetTitleTextAsString As New System.Text.StringBuilder
        ' Result type and chart title
        If Not IsNothing(ExWs) Then
            ExWs.Name = "Title"
        End If

        Dim RowNum As Integer = 1

        ' The title wording comes from the results type. For types 4 and 5 it also depends on
        ' whether the targets are coalesced.
        Select Case Globals.ResultsType
            Case 1
                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 1) = "Analysis of number of incidents assigned by Station Ground"
                End If
                sheetTitleTextAsString.Append("Analysis of number of incidents assigned by Station Ground")

            Case 2
                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 1) = "Analysis of number of callouts/mobilisations per station"
                End If
                sheetTitleTextAsString.Append("Analysis of number of callouts/mobilisations per station")

            Case 3
                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 1) = "Analysis of 1st and 2nd Appliance Attendance Times"
                End If
                sheetTitleTextAsString.Append("Analysis of 1st and 2nd Appliance Attendance Times")

            Case 5
                If Globals.ResultsTypeTargetsAreCoalesced Then
                    If Not IsNothing(ExWs) Then
                        ExWs.Cells(RowNum, 1) = "Analysis of attendance by coalesced Incident Category targets"
                    End If
                    sheetTitleTextAsString.Append("Analysis of attendance by coalesced Incident Category targets")
                Else
                    If Not IsNothing(ExWs) Then
                        ExWs.Cells(RowNum, 1) = "Analysis of attendance by Incident Category targets"
                    End If
                    sheetTitleTextAsString.Append("Analysis of attendance by Incident Category targets")
                End If

            Case 4

                If Globals.ResultsTypeTargetsAreCoalesced Then
                    If Not IsNothing(ExWs) Then
                        ExWs.Cells(RowNum, 1) = "Analysis of attendance by coalesced Life Risk targets"
                    End If
                    sheetTitleTextAsString.Append("Analysis of attendance by coalesced Life Risk targets")
                Else

                    If Not IsNothing(ExWs) Then
                        ExWs.Cells(RowNum, 1) = "Analysis of attendance by Life Risk targets"
                    End If
                    sheetTitleTextAsString.Append("Analysis of attendance by Life Risk targets")
                End If

            Case 6
                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 1) = "Deployment rules coverage test"
                End If
                sheetTitleTextAsString.Append("Deployment rules coverage test")
            Case Else

                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 1) = "Unknown result type"
                End If
                sheetTitleTextAsString.Append("Unknown result type")
        End Select

        ' Results table
        RowNum = RowNum + 1

        ' Add the current date and time
        Dim today As String = FormatDateTime(Now, DateFormat.LongDate)
        ' Date and time both come from Now, in the current culture's long formats.
        Dim timeNow As String = FormatDateTime(Now, DateFormat.LongTime)

        If Not IsNothing(ExWs) Then
            ExWs.Cells(RowNum, 1) = "Date:"
        End If

        If Not IsNothing(ExWs) Then
            ExWs.Cells(RowNum, 2) = today
        End If

        sheetTitleTextAsString.Append(". Date: ")
        sheetTitleTextAsString.Append(today)

        RowNum = RowNum + 1

        If Not IsNothing(ExWs) Then
            ExWs.Cells(RowNum, 1) = "Time:"
        End If

        sheetTitleTextAsString.Append(". Time: ")

        If Not IsNothing(ExWs) Then
            ExWs.Cells(RowNum, 2) = timeNow
        End If
        sheetTitleTextAsString.Append(". ")
        sheetTitleTextAsString.Append(timeNow)


        ' The historic table is shown under a readable label instead of its table name.
        If Globals.ResultsTableSource <> "" Then

            ' Leaves a blank row between the time and the table name.
            RowNum = RowNum + 2

            If Not IsNothing(ExWs) Then
                ExWs.Cells(RowNum, 1) = "Table:"
            End If
            sheetTitleTextAsString.Append(". Table: ")
            If Globals.ResultsTableSource = "tblIncidentApplianceAssociation" Then
                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 2) = "Historic data"
                End If
                sheetTitleTextAsString.Append("Historic data")
            Else
                If Not IsNothing(ExWs) Then
                    ExWs.Cells(RowNum, 2) = Globals.ResultsTableSource
                End If
                sheetTitleTextAsString.Append(Globals.ResultsTableSource)
            End If

        End If


        sheetTitleTextAsString.Append(". ")

        ' Coalesced results record which start time was used. An unknown profile value throws
        ' here, just as it does in calculateIncidentAttendanceCoalesced.
        If (Globals.ResultsType = 5 And Globals.ResultsTypeTargetsAreCoalesced) _
                Or (Globals.ResultsType = 4 And Globals.ResultsTypeTargetsAreCoalesced) Then
            RowNum += 1
            If Not IsNothing(ExWs) Then ExWs.Cells(RowNum, 1) = "Start:"

            Dim proopt As String = sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "")
            Dim rtxtopt As String = ""
            Select Case proopt.ToLower
                Case "incident"
                    rtxtopt = "Incident"
                Case "earliest"
                    rtxtopt = "Earliest"
                Case "actual"
                    rtxtopt = "Actual"
                Case Else
                    Throw New Exception(String.Format("'{0}' = invalid start option in 'WriteResultsTitlePage'", proopt))
            End Select
            If Not IsNothing(ExWs) Then ExWs.Cells(RowNum, 2) = rtxtopt
            sheetTitleTextAsString.AppendFormat(". Start: {0}", rtxtopt)
        End If

        'Add the model inputs if we have a non empty resultstablesource
        If Not String.IsNullOrWhiteSpace(Globals.ResultsTableSource) Then
            If Not IsNothing(ExWs) Then
                'model inputs
                'basecall, appliance, stations, routing
                If Not Globals.ResultsTableSource = "tblIncidentApplianceAssociation" Then
                    Dim baseCallsUsed As String = Nothing
                    Dim applianceUsed As String = Nothing
                    Dim stationsUsed As String = Nothing
                    Dim routing As String = Nothing
                    ' Model inputs are listed only for modelled tables, and only when
                    ' getModelInputs reports that it found them.
                    If Globals.getModelInputs(Globals.ResultsTableSource, baseCallsUsed, applianceUsed, stationsUsed, routing) Then
                        RowNum += 2
                        ExWs.Cells(RowNum, 1) = "Model Inputs"
                        RowNum += 1
                        ExWs.Cells(RowNum, 1) = "Callouts:"
                        ExWs.Cells(RowNum, 2) = baseCallsUsed
                        RowNum += 1
                        ExWs.Cells(RowNum, 1) = "Appliances:"
                        ExWs.Cells(RowNum, 2) = applianceUsed
                        RowNum += 1
                        ExWs.Cells(RowNum, 1) = "Stations:"
                        ExWs.Cells(RowNum, 2) = stationsUsed
                        RowNum += 1
                        ExWs.Cells(RowNum, 1) = "Routing:"
                        ExWs.Cells(RowNum, 2) = routing
                    End If
                End If
            End If
        End If

        Dim filtersGoInAudit As String = ""
        RowNum = RowNum + 2
        ' WriteFiltersToExcel returns the next row after the filters and fills filtersGoInAudit,
        ' which is added to the end of the returned text.
        RowNum = Globals.WriteFiltersToExcel(sis, ExWs, RowNum, filtersGoInAudit, Nothing)

        ' Send the title text back to the audit log
        If Not IsNothing(titleTextAsString) Then
            ' A caller that wants the text must pass a non-Nothing string. Passing Nothing means
            ' no text is returned.
            titleTextAsString = sheetTitleTextAsString.ToString & filtersGoInAudit 
        End If


        ' Set column widths - should probably count the width of the longest entry 
        ' in lvdata!
        Try
            ' A failure to set the widths is ignored.
            If Not IsNothing(ExWs) Then ExWs.Columns("A:A").ColumnWidth = 22
            If Not IsNothing(ExWs) Then ExWs.Columns("B:B").ColumnWidth = 12
        Catch ex As Exception

        End Try

    End Sub

#Region "batchable life risk functions"

    ''' <summary>
    ''' Scores each arriving unit against the life-risk target for its position within the incident
    ''' and writes one row per unit to a temporary results table. The table is summarised by target
    ''' for the whole brigade and, when the profile asks, by station, vehicle class and appliance.
    ''' Each summary row gives callouts, units within target, a percentage and time statistics. The
    ''' view is dropped once the table is filled, and the table at the end.
    ''' </summary>
    Private Sub CalcAttendanceLifeRisk()

        'AppliancesMoRs = true if selected appliances are from an _MO_ table
        Dim AppliancesMoRs As Boolean = False

        ' First, we need to create a view including only the records that are selected on the map
        ' And only the fields that are needed by the attendance analysis
        Dim TableToUse As String = Globals.ResultsTableSource
        Dim ApplianceTable As String = "tblAppliances"

        ' If we have already run this test for the current view, then just open the results table
        If UCase(Strings.Left(TableToUse, 6)) = "TBLMO_" Then
            ApplianceTable = Globals.ResultsTableSource
            Mid(ApplianceTable, 5, 1) = "R"
            ' Modelled appliances are later renamed to include base, class and shift, so the
            ' appliance rows are keyed by all four together.
            AppliancesMoRs = True
        End If

        Dim TargetsList As New List(Of ResponseTarget)

        ' LoadResponseTimes fills TargetsList with the life-risk targets. If it returns False,
        ' nothing runs and the list stays empty.
        If Globals.LoadResponseTimes(TargetsList, "LIFE") Then

            ' The next step is to check all of the records that the user has filtered
            ' using the standard SG functionality. 
            ' This view contains only the filtered records
            Dim ViewToUse As String = Globals.CreateFilteredView(sis, TableToUse, True, "")

            ' The next step is to create a results table that holds pass/fail information for each record
            If ViewToUse <> "" Then

                ' Find a unique name for the results table
                Dim ResultsTable As String = "tblLrCalc" & Globals.GetViewNumber()

                ' If the table was created successfully, run the analysis and populate the table with 
                ' one row per incident
                If Globals.CreateAttendanceResponseResultsTable(ResultsTable) Then

                    ' The query text comes from Globals, and its order decides the unit numbering
                    ' below: the nth row of an incident is scored as unit n.
                    Dim sql As String = Globals.MakeSqlForAttendanceResponseAnalysis(ViewToUse)

                    If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection

                    If gvAccessCn.State = ConnectionState.Closed Then
                        gvAccessCn.ConnectionString = AccessConString
                        gvAccessCn.Open()
                    End If

                    Dim cm As New OleDb.OleDbCommand(sql, gvAccessCn)
                    Dim dr As OleDb.OleDbDataReader

                    Try
                        dr = cm.ExecuteReader()
                    Catch ex As Exception
                        MsgBox("Error executing SQL: " & sql & vbNewLine & ex.Message, _
                               MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                        Exit Sub
                    End Try

                    ' Show the wait cursors
                    Cursor.Current = Cursors.WaitCursor

                    ' Cycle through each record in turn
                    ' and set pass or fail
                    Dim CurrentIncident As Long = -1
                    ' Position of the current unit within its incident. It is reset to 0 on a new
                    ' incident and incremented before use, so the first unit is 1.
                    Dim UnitWithinIncident As Integer = 0
                    '
                    Do While dr.Read

                        ' If you change the sort to IncidentNo/AppNo, then change this 
                        Dim IncidentNo As Long = CLng(dr.Item("IncidentNo"))

                        ' Keep track of incident/appliance numbers
                        If IncidentNo <> CurrentIncident Then
                            UnitWithinIncident = 0
                            CurrentIncident = IncidentNo
                        End If
                        UnitWithinIncident += 1

                        ' Get the response time for THIS unit
                        Dim ActualResponse As Double = CDbl((dr.Item("InAttendance").tooadate - _
                        dr.Item("Assigned").tooadate) * 24 * 60)

                        ' A null category is read as empty, which sends the unit to the no-target
                        ' branch below.
                        Dim LifeRiskCategory As String = ""
                        If Not IsDBNull(dr.Item("LifeRiskCategory")) Then
                            LifeRiskCategory = CStr(dr.Item("LifeRiskCategory"))
                        End If
                        Dim VehicleId As String = CStr(dr.Item("VehicleId"))

                        ' Keep track whether this incident is a Life Risk incident
                        Dim IsLifeRiskIncident As Boolean = False

                        If LifeRiskCategory <> "" Then

                            Dim ResponseTarget As Globals.ResponseTarget = Nothing

                            ' A target is found only when TargetsList has an entry for this
                            ' category at this unit position.
                            If Globals.GetResponseTarget(TargetsList, LifeRiskCategory, UnitWithinIncident, ResponseTarget) Then

                                ' Relative targets time the unit from the arrival of the unit at
                                ' PrecedingAbsolutePosition, not from its own assignment. If that
                                ' arrival is not found, the assignment-based time stays. For
                                ' example, a preceding arrival at 0.5000 and this arrival at
                                ' 0.5025 give 3.6 minutes.
                                If ResponseTarget.IsRelative Then
                                    Dim dtPreviousAbsTime As DateTime = Nothing
                                    If Globals.GetInAttendanceDateTime(ViewToUse, IncidentNo, ResponseTarget.PrecedingAbsolutePosition, dtPreviousAbsTime) Then
                                        ActualResponse = CDbl((dr.Item("InAttendance").tooadate - dtPreviousAbsTime.ToOADate()) * 24 * 60)
                                    End If
                                End If
                                'Returns 'false' if there was an error inserting the records
                                If Not Globals.InsertLifeRiskResult(ResultsTable, IncidentNo, UnitWithinIncident, ResponseTarget,
                                    ActualResponse, VehicleId, CDate(dr.Item("Assigned")),
                                    CDate(dr.Item("AssignedDate")), CDate(dr.Item("AssignedTime")),
                                    CStr(dr.Item("AssignedDayOfWeek")), CDate(dr.Item("InAttendance"))) Then

                                    ' If an insert fails, no further units are read. The summary
                                    ' still runs on the rows already written.
                                    Exit Do

                                End If

                                'Record that we do have a life risk incident with a valid callsign
                                IsLifeRiskIncident = True
                            End If
                        End If

                        'If this incident has a zero-length string as its life risk category OR its life risk category
                        'is not in the list of life risk targets and has valid callsigns then add a dummy response target
                        If IsLifeRiskIncident = False Then
                            ' Units with no category, or whose category and position have no
                            ' target, are still written, with an empty target. The summary's
                            ' no-target row then counts the rows whose ResponseCategory is NULL.
                            If Not Globals.InsertLifeRiskResult(ResultsTable, IncidentNo, UnitWithinIncident, New ResponseTarget, _
                                    ActualResponse, VehicleId, CDate(dr.Item("Assigned")), _
                                    CDate(dr.Item("AssignedDate")), CDate(dr.Item("AssignedTime")), _
                                    CStr(dr.Item("AssignedDayOfWeek")), CDate(dr.Item("InAttendance"))) Then

                                Exit Do

                            End If

                        End If

                    Loop

                    ' Closing the reader and disposing the command free the shared connection for
                    ' the update and count queries that follow.
                    dr.Close()
                    cm.Dispose()

                    ' Add VehicleClass, BaseId and ShiftName to the data
                    Globals.AddVehicleAndBaseInfo(ResultsTable)

                    'Check if we've been asked to create an overlay giving the pass/fail results for individual incidents
                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "No") = "Yes" Then

                        ' The overlay is built from the results table. So it comes after
                        ' AddVehicleAndBaseInfo has added base and class, and before the table is
                        ' dropped.
                        CreatePassFailOverlay(ResultsTable)

                    End If

                    ' Delete temp view
                    Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)

                    ' Set up the listview
                    SetUpListView(lvData, "Life Risk")

                    ' Statistics come back through the ByRef arguments of CountRecordsEx and are
                    ' reused for each summary row.
                    Dim meanLocal As Double = 0
                    Dim stdevLocal As Double = 0
                    Dim minLocal As Double = 0
                    Dim maxLocal As Double = 0
                    Dim medianLocal As Double = 0

                    ' The brigade summary is on by default; the station, class and appliance
                    ' scopes default to off.
                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", "Yes") = "Yes" Then

                        For Each rt As Globals.ResponseTarget In TargetsList
                            Dim lvi As New ListViewItem
                            lvi.Text = "Brigade"
                            lvi.SubItems.Add(rt.Category)
                            lvi.SubItems.Add(CStr(rt.Position))
                            If rt.IsRelative Then
                                lvi.SubItems.Add("R" & CStr(rt.Target))
                            Else
                                lvi.SubItems.Add(CStr(rt.Target))
                            End If
                            ' Single quotes in the category are doubled so it can sit inside a SQL
                            ' string literal.
                            Dim whereClause As String = "ResponseCategory='" & rt.Category.Replace("'", "''") & "' AND TargetPosition=" & CStr(rt.Position)
                            ' numInTarget counts the units scored against this category and
                            ' position. numMetTarget counts those whose ActualResponse is no more
                            ' than TargetTime.
                            Dim numInTarget As Integer = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, meanLocal, stdevLocal, minLocal, maxLocal)
                            'Need to get the median separately as includes a sub query for sql server
                            medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)
                            lvi.SubItems.Add(CStr(numInTarget))
                            Dim numMetTarget As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & rt.Category.Replace("'", "''") _
                                                            & "' AND TargetPosition=" & CStr(rt.Position) & " AND [ActualResponse]<=[TargetTime]")
                            lvi.SubItems.Add(CStr(numMetTarget))
                            Dim performance As Double = 0.0
                            If numInTarget = 0 Then ' avoid 'DivideByZeroException' by setting performance to 0 if no units are counted here
                                performance = 0.0
                            Else
                                ' For example, 45 units in target out of 60 give 75.0 per cent.
                                ' With none scored, the percentage stays 0.
                                performance = numMetTarget / numInTarget * 100
                            End If
                            AddStatValues(lvi, numInTarget, performance, meanLocal, stdevLocal, minLocal, maxLocal, medianLocal)
                            lvData.Items.Add(lvi)
                        Next

                        ' Units with no target, counted across the whole results table.
                        Dim NumNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL")

                        Dim lvi1 As New ListViewItem
                        lvi1.Text = "Brigade"
                        lvi1.SubItems.Add(gvNotALifeRiskText)
                        lvi1.SubItems.Add("")
                        lvi1.SubItems.Add("")
                        lvi1.SubItems.Add(CStr(NumNone))
                        lvData.Items.Add(lvi1)

                    End If

                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", "No") = "Yes" Then
                        Dim stationsList As New List(Of String)
                        ' One block per base in the results table, each preceded by an empty
                        ' separator row.
                        GetBaseIdsFromResultsTable(ResultsTable, stationsList)

                        For Each thisBaseId As String In stationsList

                            Dim lvi As New ListViewItem
                            lvi.Text = ""
                            lvData.Items.Add(lvi)

                            For Each rt As Globals.ResponseTarget In TargetsList
                                Dim lviStation As New ListViewItem
                                lviStation.Text = thisBaseId
                                lviStation.SubItems.Add(rt.Category)
                                lviStation.SubItems.Add(CStr(rt.Position))
                                If rt.IsRelative Then
                                    lviStation.SubItems.Add("R" & CStr(rt.Target))
                                Else
                                    lviStation.SubItems.Add(CStr(rt.Target))
                                End If
                                ' The same counts as the brigade rows, narrowed to one base.
                                Dim whereClause As String = "ResponseCategory='" & rt.Category & "' AND TargetPosition=" & CStr(rt.Position) & " AND BaseId ='" & thisBaseId & "'"
                                Dim numInTarget As Integer = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, meanLocal, stdevLocal, minLocal, maxLocal)
                                'Need to get the median separately as includes a sub query for sql server
                                medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)
                                lviStation.SubItems.Add(CStr(numInTarget))
                                Dim numMetTarget As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & rt.Category _
                                                            & "' AND TargetPosition=" & CStr(rt.Position) & " AND [ActualResponse]<=[TargetTime] AND BaseId ='" & thisBaseId & "'")
                                lviStation.SubItems.Add(CStr(numMetTarget))
                                Dim performance As Double = 0.0
                                If numInTarget = 0 Then ' avoid 'DivideByZeroException' by setting performance to 0 if no units are counted here
                                    performance = 0.0
                                Else
                                    performance = numMetTarget / numInTarget * 100
                                End If
                                AddStatValues(lviStation, numInTarget, performance, meanLocal, stdevLocal, minLocal, maxLocal, medianLocal)
                                lvData.Items.Add(lviStation)
                            Next

                            Dim numNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL AND BaseId ='" & thisBaseId & "'")

                            Dim lviNone As New ListViewItem
                            lviNone.Text = thisBaseId
                            lviNone.SubItems.Add(gvNotALifeRiskText)
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add(CStr(numNone))
                            lvData.Items.Add(lviNone)

                        Next

                    End If

                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", "No") = "Yes" Then
                        Dim listList As New List(Of String)
                        ' Distinct vehicle classes in the results, sorted, each given its own
                        ' block.
                        GetListIdsFromResultsTable(ResultsTable, "VehicleClass", listList)

                        For Each listItem As String In listList

                            Dim lvi As New ListViewItem
                            lvi.Text = ""
                            lvData.Items.Add(lvi)

                            For Each rt As Globals.ResponseTarget In TargetsList
                                Dim lviStation As New ListViewItem
                                lviStation.Text = listItem
                                lviStation.SubItems.Add(rt.Category)
                                lviStation.SubItems.Add(CStr(rt.Position))
                                If rt.IsRelative Then
                                    lviStation.SubItems.Add("R" & CStr(rt.Target))
                                Else
                                    lviStation.SubItems.Add(CStr(rt.Target))
                                End If
                                Dim whereClause As String = "ResponseCategory='" & rt.Category & "' AND TargetPosition=" & CStr(rt.Position) & " AND VehicleClass ='" & listItem & "'"
                                Dim numInTarget As Integer = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, meanLocal, stdevLocal, minLocal, maxLocal)
                                'Need to get the median separately as includes a sub query for sql server
                                medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)
                                lviStation.SubItems.Add(CStr(numInTarget))
                                Dim numMetTarget As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & rt.Category _
                                                            & "' AND TargetPosition=" & CStr(rt.Position) & " AND [ActualResponse]<=[TargetTime] AND VehicleClass ='" & listItem & "'")
                                lviStation.SubItems.Add(CStr(numMetTarget))
                                Dim performance As Double = 0.0
                                If numInTarget = 0 Then ' avoid 'DivideByZeroException' by setting performance to 0 if no units are counted here
                                    performance = 0.0
                                Else
                                    performance = numMetTarget / numInTarget * 100
                                End If
                                AddStatValues(lviStation, numInTarget, performance, meanLocal, stdevLocal, minLocal, maxLocal, medianLocal)
                                lvData.Items.Add(lviStation)
                            Next

                            Dim numNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL AND VehicleClass ='" & listItem & "'")

                            Dim lviNone As New ListViewItem
                            lviNone.Text = listItem
                            lviNone.SubItems.Add(gvNotALifeRiskText)
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add(CStr(numNone))
                            lvData.Items.Add(lviNone)

                        Next

                    End If

                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", "No") = "Yes" Then

                        'rename vehicleId to include shift and basId
                        If AppliancesMoRs Then renameVehicleIds(ResultsTable)

                        ' For modelled tables the ids were just renamed to include base, class and
                        ' shift, so each list entry is one appliance on one shift.
                        Dim listList As New List(Of String)
                        GetListIdsFromResultsTable(ResultsTable, "VehicleId", listList)

                        For Each listItem As String In listList

                            Dim lvi As New ListViewItem
                            lvi.Text = ""
                            lvData.Items.Add(lvi)

                            Dim numCountedAppliance As Integer = 0
                            Dim numTargetAppliance As Integer = 0
                            Dim sumPerformance As Double = 0
                            Dim numPerformers As Integer = 0

                            For Each rt As Globals.ResponseTarget In TargetsList
                                Dim lviStation As New ListViewItem
                                lviStation.Text = listItem
                                lviStation.SubItems.Add(rt.Category)
                                lviStation.SubItems.Add(CStr(rt.Position))

                                If rt.IsRelative Then
                                    lviStation.SubItems.Add("R" & CStr(rt.Target))
                                Else
                                    lviStation.SubItems.Add(CStr(rt.Target))
                                End If

                                Dim whereClause As String = "ResponseCategory='" & rt.Category & "' AND TargetPosition=" & CStr(rt.Position) & " AND VehicleId ='" & listItem & "'"
                                Dim numInTarget As Integer = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, meanLocal, stdevLocal, minLocal, maxLocal)
                                'Need to get the median separately as includes a sub query for sql server
                                medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)
                                ' Running totals over all targets of this appliance, with the
                                ' no-target units added below, make up the Overall row.
                                numCountedAppliance += numInTarget

                                lviStation.SubItems.Add(CStr(numInTarget))

                                Dim numMetTarget As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & rt.Category _
                                                            & "' AND TargetPosition=" & CStr(rt.Position) & " AND [ActualResponse]<=[TargetTime] AND VehicleId ='" & listItem & "'")
                                numTargetAppliance += numMetTarget

                                lviStation.SubItems.Add(CStr(numMetTarget))

                                Dim performance As Double = 0.0
                                If numInTarget = 0 Then
                                    performance = 0.0
                                Else
                                    performance = numMetTarget / numInTarget * 100
                                    sumPerformance += performance
                                    numPerformers += 1
                                End If


                                AddStatValues(lviStation, numInTarget, performance, meanLocal, stdevLocal, minLocal, maxLocal, medianLocal)
                                lvData.Items.Add(lviStation)

                            Next

                            ' The no-target units are added to the appliance total but not to the
                            ' count within target.
                            Dim numNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL AND VehicleId ='" & listItem & "'")
                            numCountedAppliance += numNone

                            Dim lviNone As New ListViewItem
                            lviNone.Text = listItem
                            lviNone.SubItems.Add(gvNotALifeRiskText)
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add(CStr(numNone))
                            lvData.Items.Add(lviNone)

                            ' The Overall row shows the total units and the total within target.
                            ' Its percentage cell is left blank.
                            Dim lviOverall As New ListViewItem
                            lviOverall.Text = listItem
                            lviOverall.SubItems.Add("Overall")
                            lviOverall.SubItems.Add("")
                            lviOverall.SubItems.Add("")
                            lviOverall.SubItems.Add(CStr(numCountedAppliance))
                            lviOverall.SubItems.Add(CStr(numTargetAppliance))
                            lviOverall.SubItems.Add("")
                            lvData.Items.Add(lviOverall)

                        Next

                    End If


                    ' Drop the temp table
                    Globals.ExecuteSql("DROP TABLE " & ResultsTable, True, 0)

                    ' Show the normal cursors
                    Cursor.Current = Cursors.Default
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws one point per scored unit at its incident's coordinates and marks it PASS or FAIL. A
    ''' fixed-name view joins the results table to tblIncidents; it is loaded as an overlay, made
    ''' internal and then dropped. The yes/no PASS column becomes a BENCHMARK text attribute and is
    ''' then removed. The pass/fail theme is applied, and the optional hot-spot overlays are added.
    ''' </summary>
    Private Sub CreatePassFailOverlay(ByVal CalcTable As String)

        ' Create a view that includes the incident coordinates and the pass/fail result of each unit
        Dim CalcView As String = "AttendanceBenchmarkView"

        ' Make the SQL that will be used to create the view
        Dim Sqlstr As New System.Text.StringBuilder

        Sqlstr.Append("SELECT ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".IncidentNo, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".AppliancePosition, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".ResponseCategory, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".TargetPosition, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".TargetTime, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".ActualResponse, ")
        Sqlstr.Append("tblIncidents")
        Sqlstr.Append(".Easting, ")
        Sqlstr.Append("tblIncidents")
        Sqlstr.Append(".Northing, ")
        Sqlstr.Append("tblIncidents")
        Sqlstr.Append(".IncidentTypeOriginal, ")
        ' PASS is a comparison worked out by the database. The property filters below test it as
        ' -1 for true and 0 for false.
        Sqlstr.Append("[ActualResponse]<=[TargetTime] AS PASS, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".VehicleId, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".VehicleClass, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".BaseId, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".Assigned, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".AssignedDate, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".AssignedTime, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".AssignedDayOfWeek, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".TargetType, ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".InAttendance ")
        Sqlstr.Append("FROM ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(" INNER JOIN ")
        Sqlstr.Append("tblIncidents")
        Sqlstr.Append(" ON ")
        Sqlstr.Append(CalcTable)
        Sqlstr.Append(".IncidentNo = ")
        Sqlstr.Append("tblIncidents")
        Sqlstr.Append(".IncidentNo")
        Sqlstr.Append(" WHERE ")
        Sqlstr.Append(CalcTable)
        ' Units with no target are left off the map.
        Sqlstr.Append(".ResponseCategory IS NOT NULL")

        ' Create the view
        Globals.CreateViewOfQuery(CalcView, Sqlstr.ToString)

        ' Load the overlay
        Dim iOverlayNumber As Integer = Globals.LoadViewPointsOverlay(sis, CalcView, "Attendance Analysis Results", False)
        ' Convert the overlay to internal
        Globals.ConvertOverlayToInternal(sis, iOverlayNumber, "Attendance Analysis Results")

        ' Turn the PASS flag into a BENCHMARK text attribute
        sisCreatePropertyFilter(sis, "CwmBenchmarkFilter", "PASS&=-1")
        ' Every item matching the filter gets BENCHMARK PASS in one list operation. The list is
        ' then cleared before the FAIL filter reuses its name.
        If sisScanOverlay(sis, "ItemList", iOverlayNumber, "CwmBenchmarkFilter", "") > 0 Then
            sisSetListStr(sis, "ItemList", "BENCHMARK$", "PASS")
            sisEmptyList(sis, "ItemList")
        End If

        sisCreatePropertyFilter(sis, "CwmBenchmarkFilter", "PASS&=0")
        ' The same filter name is redefined, so it now selects the failing items.
        If sisScanOverlay(sis, "ItemList", iOverlayNumber, "CwmBenchmarkFilter", "") > 0 Then
            sisSetListStr(sis, "ItemList", "BENCHMARK$", "FAIL")
            sisEmptyList(sis, "ItemList")
        End If

        ' Then delete the view
        Globals.ExecuteSql("DROP VIEW " & CalcView, False, 0)

        ' Remove the PASS attribute from the items and the schema
        sisScanOverlay(sis, "ItemList", iOverlayNumber, "", "")
        ' PASS is removed from every item and then from the schema, so BENCHMARK carries the
        ' result.
        sisRemoveListAtt(sis, "ItemList", "PASS&")
        sisEmptyList(sis, "ItemList")
        RemoveNameFromSchema(iOverlayNumber, "PASS")

        ' Then create a theme with pass in green / fail in red
        CreatePassFailTheme()

        ' Set the size of the points
        If Math.Abs(Globals.gvViewGPointScale) > 0.001 Then
            ' A stored view point scale is reused unless it is effectively zero (within 0.001);
            ' then -0.5 is used.
            sisSetFlt(sis, 5, iOverlayNumber, "GPointScaleOverride#", Globals.gvViewGPointScale)
        Else
            sisSetFlt(sis, 5, iOverlayNumber, "GPointScaleOverride#", -0.5)
        End If

        ' Insert the theme
        sisInsertOverlayTheme(sis, iOverlayNumber, "CwmAttendanceResponseTargets", 0)

        ' Hot-spot grids for passes and for failures are separate profile options. Both read the
        ' BENCHMARK values set above.
        If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKde$", "No") = "Yes" Then
            CreateKdeOverlay(iOverlayNumber, False)
        End If

        If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKdeFail$", "No") = "Yes" Then
            CreateKdeOverlay(iOverlayNumber, True)
        End If

    End Sub

    ''' <summary>
    ''' Works like CalcAttendanceLifeRisk but scores units against incident-category targets, looked
    ''' up from each row's IncidentTypeOriginal. Its summary rows come from a query over
    ''' tblIncidentCategories and tblIncidentResponseTimes rather than from the loaded target list.
    ''' That query is run again for each station, vehicle class and appliance group.
    ''' </summary>
    Private Sub CalcAttendanceIncidentCategory()

        'AppliancesMoRs = true if selected appliances are from an _MO_ table
        Dim AppliancesMoRs As Boolean = False

        ' First, we need to create a view including only the records that are selected on the map
        ' And only the fields that are needed by the attendance analysis
        Dim TableToUse As String = Globals.ResultsTableSource
        Dim ApplianceTable As String = "tblAppliances"

        ' If we have already run this test for the current view, then just open the results table
        If UCase(Strings.Left(TableToUse, 6)) = "TBLMO_" Then
            ApplianceTable = Globals.ResultsTableSource
            Mid(ApplianceTable, 5, 1) = "R"
            AppliancesMoRs = True
        End If

        Dim TargetsList As New List(Of Globals.ResponseTarget)

        If Globals.LoadResponseTimes(TargetsList, "INCIDENT") Then

            ' Mapping that getIncidentCategory uses to turn an incident type into a category.
            Dim NonUKClassMap As New ArrayList
            Globals.LoadIncidentClassMapping(NonUKClassMap)

            ' The next step is to check all of the records that the user has filtered
            ' using the standard SG functionality. This view contains only the filtered records
            Dim ViewToUse As String = Globals.CreateFilteredView(sis, TableToUse, True, "")

            ' The next step is to create a results table that holds pass/fail information for each record
            If ViewToUse <> "" Then

                ' Find a unique name for the results table
                Dim ResultsTable As String = "tblLrCalc" & Globals.GetViewNumber()

                ' If the table was created successfully, run the analysis and populate the table with 
                ' one row per incident
                If Globals.CreateAttendanceResponseResultsTable(ResultsTable) Then

                    Dim sql As String = Globals.MakeSqlForAttendanceResponseAnalysis(ViewToUse)

                    If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection

                    If gvAccessCn.State = ConnectionState.Closed Then
                        gvAccessCn.ConnectionString = AccessConString
                        gvAccessCn.Open()
                    End If

                    Dim cm As New OleDb.OleDbCommand(sql, gvAccessCn)
                    Dim dr As OleDb.OleDbDataReader

                    Try
                        dr = cm.ExecuteReader()
                    Catch ex As Exception
                        MsgBox("Error executing SQL: " & sql & vbNewLine & ex.Message, _
                               MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                        Exit Sub
                    End Try

                    ' Show the wait cursors
                    Cursor.Current = Cursors.WaitCursor

                    ' Cycle through each record in turn
                    ' and set pass or fail
                    Dim CurrentIncident As Long = -1
                    Dim UnitWithinIncident As Integer = 0

                    ' Same per-unit loop as the life-risk analysis: units are numbered within each
                    ' incident in query order, and each unit is written to the results table once.
                    Do While dr.Read

                        ' If you change the sort to IncidentNo/AppNo, then change this 
                        Dim IncidentNo As Long = CLng(dr.Item("IncidentNo"))

                        ' Keep track of incident/appliance numbers
                        If IncidentNo <> CurrentIncident Then
                            UnitWithinIncident = 0
                            CurrentIncident = IncidentNo
                        End If
                        UnitWithinIncident += 1

                        ' Get the response time for THIS unit
                        Dim ActualResponse As Double = CDbl((dr.Item("InAttendance").tooadate - _
                        dr.Item("Assigned").tooadate) * 24 * 60)

                        ' Get the category based on the incident class but preserve the original incident class name for the audit report.
                        Dim IncidentCategory As String = getIncidentCategory(NonUKClassMap, CStr(dr.Item("IncidentTypeOriginal")))
                        Dim VehicleId As String = CStr(dr.Item("VehicleId"))

                        ' Keep track whether this incident has a response target
                        Dim IncidentTargetNotNone As Boolean = False

                        ' The mapped category only decides whether a target is looked up; the
                        ' lookup itself uses the original incident type.
                        If IncidentCategory <> "" Then

                            Dim ResponseTarget As Globals.ResponseTarget = Nothing

                            If Globals.GetResponseTarget(TargetsList, CStr(dr.Item("IncidentTypeOriginal")), UnitWithinIncident, ResponseTarget) Then

                                If ResponseTarget.IsRelative Then
                                    Dim dtPreviousAbsTime As DateTime = Nothing
                                    If Globals.GetInAttendanceDateTime(ViewToUse, IncidentNo, ResponseTarget.PrecedingAbsolutePosition, dtPreviousAbsTime) Then
                                        ActualResponse = CDbl((dr.Item("InAttendance").tooadate - dtPreviousAbsTime.ToOADate()) * 24 * 60)
                                    End If
                                End If
                                'Returns 'false' if there was an error inserting the records
                                If Not Globals.InsertLifeRiskResult(ResultsTable, IncidentNo, UnitWithinIncident, ResponseTarget, _
                                    ActualResponse, VehicleId, CDate(dr.Item("Assigned")), _
                                    CDate(dr.Item("AssignedDate")), CDate(dr.Item("AssignedTime")), _
                                    CStr(dr.Item("AssignedDayOfWeek")), CDate(dr.Item("InAttendance"))) Then

                                    ' If an insert fails, no further units are read; the rows
                                    ' already written are still summarised.
                                    Exit Do

                                End If

                                'Record that we do have an incident with a valid target
                                IncidentTargetNotNone = True
                            End If
                        End If

                        'If this incident has no category OR its category is not in the list of targets
                        'then add a dummy response target
                        If IncidentTargetNotNone = False Then
                            ' Units whose incident has no category or no matching target are
                            ' written with an empty target. The other rows later count them.
                            If Not Globals.InsertLifeRiskResult(ResultsTable, IncidentNo, UnitWithinIncident, New ResponseTarget, _
                                    ActualResponse, VehicleId, CDate(dr.Item("Assigned")), _
                                    CDate(dr.Item("AssignedDate")), CDate(dr.Item("AssignedTime")), _
                                    CStr(dr.Item("AssignedDayOfWeek")), CDate(dr.Item("InAttendance"))) Then

                                Exit Do

                            End If

                        End If

                    Loop

                    dr.Close()
                    cm.Dispose()

                    ' Add VehicleClass, BaseId and ShiftName to the data
                    Globals.AddVehicleAndBaseInfo(ResultsTable)

                    'Check if we've been asked to create an overlay giving the pass/fail results for individual incidents
                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "No") = "Yes" Then

                        ' Runs before the results table is dropped, because the overlay view reads
                        ' from it.
                        CreatePassFailOverlay(ResultsTable)

                    End If

                    ' Delete temp view
                    Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)

                    ' Set up the listview
                    SetUpListView(lvData, "Incident Category")

                    ' Might as well get the results for each target first, as will need this 
                    ' in each of the sub-sets below
                    '
                    Dim sqlstr As New System.Text.StringBuilder

                    ' One row per category and arrival position, giving the target time and
                    ' whether it is relative. Rows are ordered by SortOrder when that column
                    ' exists, and by category name otherwise.
                    sqlstr.Append("SELECT tblIncidentCategories.IncidentCategoryType, ")
                    sqlstr.Append("tblIncidentResponseTimes.VehicleArrivalPosition, ")
                    sqlstr.Append("tblIncidentResponseTimes.ResponseTime, tblIncidentResponseTimes.TargetType ")
                    sqlstr.Append("FROM tblIncidentCategories ")
                    sqlstr.Append("INNER JOIN tblIncidentResponseTimes ON ")
                    sqlstr.Append("tblIncidentCategories.IncidentCategoryPk = ")
                    sqlstr.Append("tblIncidentResponseTimes.IncidentCategoryPk ORDER BY ")

                    If Globals.AccessColumnExists("tblIncidentCategories", "SortOrder") = True Then
                        ' tblIncidentCategories includes a sort order field so sort on this field
                        sqlstr.Append("tblIncidentCategories.SortOrder, tblIncidentResponseTimes.VehicleArrivalPosition")
                    Else
                        sqlstr.Append("tblIncidentCategories.IncidentCategoryType, tblIncidentResponseTimes.VehicleArrivalPosition")
                    End If

                    Dim cmLr As New OleDb.OleDbCommand(sqlstr.ToString, gvAccessCn)
                    Dim drLr As OleDb.OleDbDataReader

                    Try
                        drLr = cmLr.ExecuteReader()
                    Catch ex As Exception
                        MsgBox("Error reading incident categories: " & vbNewLine & ex.Message, MsgBoxStyle.Critical, _
                               Globals.gvMsgBoxTitle)
                        Exit Sub
                    End Try

                    'Global stats
                    Dim meanLocal As Double = 0
                    Dim stdevLocal As Double = 0
                    Dim minLocal As Double = 0
                    Dim maxLocal As Double = 0
                    Dim medianLocal As Double = 0
                    '
                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", "Yes") = "Yes" Then
                        ' The brigade rows read this reader to the end. So each later scope closes
                        ' it and runs the command again to start from the first target.
                        Do While drLr.Read

                            Dim lvi As New ListViewItem
                            lvi.Text = "Brigade"

                            lvi.SubItems.Add(drLr.Item("IncidentCategoryType"))

                            lvi.SubItems.Add(drLr.Item("VehicleArrivalPosition"))

                            ' Add relative/absolute information
                            lvi.SubItems.Add(FormatTargetTime(drLr))

                            ' Built from reader values without doubling quotes, then used by both
                            ' the statistics query and the median query.
                            Dim whereClause = "ResponseCategory='" & _
                                                                drLr.Item("IncidentCategoryType") & "' AND TargetPosition=" _
                                                                    & CStr(drLr.Item("VehicleArrivalPosition"))
                            Dim numInTarget As Int32 = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, _
                                                    meanLocal, stdevLocal, minLocal, maxLocal)
                            medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)

                            lvi.SubItems.Add(CStr(numInTarget))


                            ' Units whose ActualResponse is no more than TargetTime count as
                            ' within target.
                            Dim numMetTarget As Int32 = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & _
                                                            drLr.Item("IncidentCategoryType") & "' AND TargetPosition=" _
                                                                & CStr(drLr.Item("VehicleArrivalPosition")) & " AND [ActualResponse]<=[TargetTime]")
                            lvi.SubItems.Add(CStr(numMetTarget))

                            Dim performance As Double = 0.0
                            If numInTarget = 0 Then
                                performance = 0.0
                            Else
                                performance = numMetTarget / numInTarget * 100
                            End If

                            AddStatValues(lvi, numInTarget, performance, meanLocal, stdevLocal, minLocal, maxLocal, medianLocal)
                            lvData.Items.Add(lvi)

                        Loop

                        ' Units without a target, labelled other in this analysis.
                        Dim NumNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL")

                        Dim lvi1 As New ListViewItem
                        lvi1.Text = "Brigade"
                        lvi1.SubItems.Add("other")
                        lvi1.SubItems.Add("")
                        lvi1.SubItems.Add("")
                        lvi1.SubItems.Add(CStr(NumNone))
                        lvData.Items.Add(lvi1)


                    End If

                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", "No") = "Yes" Then

                        Dim stationsList As New List(Of String)
                        GetBaseIdsFromResultsTable(ResultsTable, stationsList)

                        For Each thisBaseId As String In stationsList

                            Dim lvi As New ListViewItem
                            lvi.Text = ""
                            lvData.Items.Add(lvi)

                            ' Running cmLr again restarts the target rows for this station.
                            drLr.Close()
                            drLr = cmLr.ExecuteReader()

                            Do While drLr.Read

                                Dim lviStation As New ListViewItem
                                lviStation.Text = thisBaseId
                                lviStation.SubItems.Add(drLr.Item("IncidentCategoryType"))
                                lviStation.SubItems.Add(drLr.Item("VehicleArrivalPosition"))

                                ' Add relative/absolute information
                                lviStation.SubItems.Add(FormatTargetTime(drLr))

                                Dim whereClause As String = "ResponseCategory='" & _
                                                                CStr(drLr.Item("IncidentCategoryType")) & "' AND TargetPosition=" _
                                                                        & CStr(drLr.Item("VehicleArrivalPosition")) & " AND BaseId ='" & thisBaseId & "'"
                                Dim numInTarget As Int32 = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, _
                                                        meanLocal, stdevLocal, minLocal, maxLocal)
                                medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)

                                lviStation.SubItems.Add(CStr(numInTarget))


                                Dim numMetTarget As Int32 = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & _
                                                            CStr(drLr.Item("IncidentCategoryType")) & "' AND TargetPosition=" _
                                                                & CStr(drLr.Item("VehicleArrivalPosition")) & " AND [ActualResponse]<=[TargetTime] AND BaseId ='" & thisBaseId & "'")
                                lviStation.SubItems.Add(CStr(numMetTarget))

                                Dim performance As Double = 0.0
                                If numInTarget = 0 Then
                                    performance = 0.0
                                Else
                                    performance = numMetTarget / numInTarget * 100
                                End If

                                AddStatValues(lviStation, numInTarget, performance, meanLocal, stdevLocal, 
                                            minLocal, maxLocal, medianLocal)
                                lvData.Items.Add(lviStation)

                            Loop

                            Dim numNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL AND BaseId ='" & thisBaseId & "'")

                            Dim lviNone As New ListViewItem
                            lviNone.Text = thisBaseId
                            lviNone.SubItems.Add("other")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add(CStr(numNone))
                            lvData.Items.Add(lviNone)

                        Next

                    End If

                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", "No") = "Yes" Then

                        Dim listList As New List(Of String)
                        GetListIdsFromResultsTable(ResultsTable, "VehicleClass", listList)

                        For Each listItem As String In listList

                            Dim lvi As New ListViewItem
                            lvi.Text = ""
                            lvData.Items.Add(lvi)

                            ' Each vehicle class block needs a fresh pass over the target rows.
                            drLr.Close()
                            drLr = cmLr.ExecuteReader()

                            Do While drLr.Read

                                Dim lviVehicleClass As New ListViewItem
                                lviVehicleClass.Text = listItem
                                lviVehicleClass.SubItems.Add(drLr.Item("IncidentCategoryType"))
                                lviVehicleClass.SubItems.Add(drLr.Item("VehicleArrivalPosition"))

                                ' Add relative/absolute information
                                lviVehicleClass.SubItems.Add(FormatTargetTime(drLr))

                                Dim whereClause As String = "ResponseCategory='" & _
                                                                drLr.Item("IncidentCategoryType") & "' AND TargetPosition=" _
                                                                        & CStr(drLr.Item("VehicleArrivalPosition")) & " AND VehicleClass ='" & listItem & "'"
                                Dim numInTarget As Int32 = Globals.CountRecordsEx(ResultsTable, "ActualResponse", whereClause, _
                                                        meanLocal, stdevLocal, minLocal, maxLocal)
                                medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)

                                lviVehicleClass.SubItems.Add(CStr(numInTarget))

                                Dim numMetTarget As Int32 = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & _
                                                        drLr.Item("IncidentCategoryType") & "' AND TargetPosition=" _
                                                            & CStr(drLr.Item("VehicleArrivalPosition")) & " AND [ActualResponse]<=[TargetTime]" & " AND VehicleClass ='" & listItem & "'")
                                lviVehicleClass.SubItems.Add(CStr(numMetTarget))

                                Dim performance As Double = 0.0
                                If numInTarget = 0 Then
                                    performance = 0.0
                                Else
                                    performance = numMetTarget / numInTarget * 100
                                End If

                                AddStatValues(lviVehicleClass, numInTarget, performance, meanLocal, stdevLocal, 
                                            minLocal, maxLocal, medianLocal)
                                lvData.Items.Add(lviVehicleClass)

                            Loop

                            Dim numNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL AND VehicleClass ='" & listItem & "'")

                            Dim lviNone As New ListViewItem
                            lviNone.Text = listItem
                            lviNone.SubItems.Add("other")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add(CStr(numNone))
                            lvData.Items.Add(lviNone)

                        Next

                    End If

                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", "No") = "Yes" Then

                        'rename vehicleId to include shift and basId
                        If AppliancesMoRs Then renameVehicleIds(ResultsTable)

                        Dim listList As New List(Of String)
                        GetListIdsFromResultsTable(ResultsTable, "VehicleId", listList)

                        For Each listItem As String In listList

                            Dim lvi As New ListViewItem
                            lvi.Text = ""
                            lvData.Items.Add(lvi)

                            Dim numCountedAppliance As Integer = 0
                            Dim numTargetAppliance As Integer = 0
                            Dim sumPerformance As Double = 0
                            Dim numPerformers As Integer = 0

                            ' Each appliance block starts the target rows again, and its totals
                            ' start from zero.
                            drLr.Close()
                            drLr = cmLr.ExecuteReader()

                            Do While drLr.Read

                                Dim lviApp As New ListViewItem
                                lviApp.Text = listItem
                                lviApp.SubItems.Add(drLr.Item("IncidentCategoryType"))
                                lviApp.SubItems.Add(drLr.Item("VehicleArrivalPosition"))

                                ' Add relative/absolute information
                                lviApp.SubItems.Add(FormatTargetTime(drLr))

                                Dim whereClause As String = "ResponseCategory='" & _
                                                                drLr.Item("IncidentCategoryType") & "' AND TargetPosition=" _
                                                                        & CStr(drLr.Item("VehicleArrivalPosition")) & " AND VehicleId ='" & listItem & "'"
                                Dim numInTarget As Int32 = Globals.CountRecordsEx(ResultsTable, "ActualResponse", _
                                                         whereClause, meanLocal, stdevLocal, minLocal, maxLocal)
                                medianLocal = GetMedian(ResultsTable, "ActualResponse", whereClause, numInTarget)

                                ' The totals for the Overall row add up units and units within
                                ' target over every target row, plus the no-target units below.
                                numCountedAppliance += numInTarget
                                lviApp.SubItems.Add(CStr(numInTarget))

                                Dim numMetTarget As Int32 = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory='" & _
                                                        drLr.Item("IncidentCategoryType") & "' AND TargetPosition=" _
                                                            & CStr(drLr.Item("VehicleArrivalPosition")) & " AND [ActualResponse]<=[TargetTime]" & " AND VehicleId ='" & listItem & "'")
                                numTargetAppliance += numMetTarget
                                lviApp.SubItems.Add(CStr(numMetTarget))
                                Dim performance As Double = 0.0
                                If numInTarget = 0 Then
                                    performance = 0.0
                                Else
                                    performance = numMetTarget / numInTarget * 100
                                    sumPerformance += performance
                                    numPerformers += 1
                                End If

                                AddStatValues(lviApp, numInTarget, performance, meanLocal, stdevLocal, minLocal, 
                                            maxLocal, medianLocal)
                                lvData.Items.Add(lviApp)

                            Loop

                            Dim numNone As Integer = Globals.CountRecords(ResultsTable & " WHERE ResponseCategory IS NULL AND VehicleId ='" & listItem & "'")
                            numCountedAppliance += numNone

                            Dim lviNone As New ListViewItem
                            lviNone.Text = listItem
                            lviNone.SubItems.Add("other")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add("")
                            lviNone.SubItems.Add(CStr(numNone))
                            lvData.Items.Add(lviNone)

                            Dim lviOverall As New ListViewItem
                            lviOverall.Text = listItem
                            lviOverall.SubItems.Add("Overall")
                            lviOverall.SubItems.Add("")
                            lviOverall.SubItems.Add("")
                            lviOverall.SubItems.Add(CStr(numCountedAppliance))
                            lviOverall.SubItems.Add(CStr(numTargetAppliance))
                            lviOverall.SubItems.Add("")
                            lvData.Items.Add(lviOverall)

                        Next

                    End If

                    ' The reader stays open until all scopes are done, then the reader and command
                    ' are released before the table is dropped.
                    drLr.Close()
                    cmLr.Dispose()

                    ' Drop the temp table
                    Globals.ExecuteSql("DROP TABLE " & ResultsTable, True, 0)

                    ' Show the normal cursors
                    Cursor.Current = Cursors.Default
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defines a two-entry individual theme on BENCHMARK$: entry 0 matches FAIL and entry 1 matches
    ''' PASS, each drawn as a circle. It is stored under the name the overlay code then inserts.
    ''' </summary>
    Private Sub CreatePassFailTheme()

        sisCreateIndividualTheme(sis, "BENCHMARK$", 2)
        ' Set the title
        sisSetStr(sis, 13, 0, "_title$", "Individual by BENCHMARK")

        ' So this is FAIL
        sisSetStr(sis, 14, 0, "_strValue$", "FAIL")
        sisSetStr(sis, 14, 0, "_brush$", "Red")
        sisSetStr(sis, 14, 0, "_pen$", "Red")
        sisSetStr(sis, 14, 0, "_shape$", "Circle")
        sisSetStr(sis, 14, 0, "_title$", "FAIL")

        ' And this is PASS
        sisSetStr(sis, 14, 1, "_strValue$", "PASS")
        sisSetStr(sis, 14, 1, "_brush$", "Green")
        sisSetStr(sis, 14, 1, "_pen$", "Green")
        sisSetStr(sis, 14, 1, "_shape$", "Circle")
        sisSetStr(sis, 14, 1, "_title$", "PASS")

        ' Save in the tbl$ file
        sisStoreTheme(sis, "CwmAttendanceResponseTargets")

    End Sub

    ''' <summary>
    ''' Copies the overlay schema into a temporary schema and removes the first column whose
    ''' description equals NameToRemove. It then writes the schema back to the overlay; if no column
    ''' matches, it is written back unchanged.
    ''' </summary>
    Private Sub RemoveNameFromSchema(ByVal OverlayNo As Integer, ByVal NameToRemove As String)

        ' Removes the specified attribute name from the overlay's schema
        ' Get the schema for the current overlay
        sisGetOverlaySchema(sis, OverlayNo, "TempSchema")
        sisLoadSchema(sis, "TempSchema")

        ' Schema columns are numbered from 0 to _nColumns& minus 1.
        Dim NumEntries As Int32 = sisGetInt(sis, 11, 0, "_nColumns&")
        Dim DeleteCol As Int32 = -1
        For C As Int32 = 0 To NumEntries - 1
            If sisGetStr(sis, 12, C, "_description$") = NameToRemove Then
                DeleteCol = C
                Exit For
            End If
        Next

        If DeleteCol <> -1 Then sisRemoveSchemaColumn(sis, DeleteCol)

        ' Save any changes to the schema 
        sisStoreSchema(sis, "TempSchema")
        ' Put the new schema back in the overlay
        sisSetOverlaySchema(sis, OverlayNo, "TempSchema")

    End Sub

    ''' <summary>
    ''' GROUP BY gives each BaseId once, in sorted order. The list passed in is cleared and
    ''' refilled, so the caller's list object is reused.
    ''' </summary>
    Private Sub GetBaseIdsFromResultsTable(ByVal ResultsTable As String, ByVal stationList As List(Of String))

        Dim sql As New Text.StringBuilder
        sql.Append("SELECT BaseId FROM ")
        sql.Append(ResultsTable)
        sql.Append(" GROUP BY BaseId ORDER BY BaseId")

        Dim stationAl As New ArrayList

        stationList.Clear()

        Globals.PopulateArrayListFromDatabase(stationAl, sql.ToString)
        For Each stationid As String In stationAl
            stationList.Add(stationid)
        Next

    End Sub

    ''' <summary>
    ''' Fills stationList with the distinct values of FieldName. For VehicleId, the grouping also
    ''' takes in BaseId and VehicleClass and sorts by them, so appliances come out grouped by
    ''' station and then by class.
    ''' </summary>
    Private Sub GetListIdsFromResultsTable(ByVal ResultsTable As String, ByVal FieldName As String, ByVal stationList As List(Of String))

        Dim sql As New Text.StringBuilder
        sql.Append("SELECT ")
        sql.Append(FieldName)
        sql.Append(" FROM ")
        sql.Append(ResultsTable)

        If FieldName.ToUpper = "VEHICLEID" Then
            sql.Append(" GROUP BY ")
            sql.Append("VehicleId, BaseId, VehicleClass")
            sql.Append(" ORDER BY ")
            sql.Append("BaseId, VehicleClass")
        Else
            sql.Append(" GROUP BY ")
            sql.Append(FieldName)
            sql.Append(" ORDER BY ")
            sql.Append(FieldName)
        End If

        Dim stationAl As New ArrayList

        stationList.Clear()

        Globals.PopulateArrayListFromDatabase(stationAl, sql.ToString)
        For Each stationid As String In stationAl
            stationList.Add(stationid)
        Next

    End Sub


    ''' <summary>
    ''' Twelve columns. The export code relies on their positions: Target is column 4 and the time
    ''' statistics start at column 8.
    ''' </summary>
    Private Sub SetUpListView(ByVal lvControl As ListView, ByVal AnalysisTitle As String)

        lvControl.Columns.Clear()

        lvControl.Columns.Add("Scope", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add(AnalysisTitle, 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Position", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Target", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Callouts", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("In Target", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("%", 50, HorizontalAlignment.Right)
        lvControl.Columns.Add("Mean", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("St Dev", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Min", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Max", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Median", 60, HorizontalAlignment.Right)

    End Sub

    ''' <summary>
    ''' Five columns for coalesced results: scope, category, incident count, incidents in target and
    ''' percentage.
    ''' </summary>
    Private Sub SetUpListViewForCoalescedTargets(ByVal lvControl As ListView, ByVal AnalysisTitle As String)

        lvControl.Columns.Clear()

        lvControl.Columns.Add("Scope", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add(AnalysisTitle, 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("Incidents", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("In Target", 60, HorizontalAlignment.Right)
        lvControl.Columns.Add("%", 50, HorizontalAlignment.Right)

    End Sub

#End Region

    Private Sub renameVehicleIds(ByVal resultsTable As String)

        'give me a 'group by' key for processing things by station as well as appliance
        'rename vehicleId to include shift and basId
        Try
            Dim sql As New Text.StringBuilder
            sql.Append("UPDATE ")
            sql.Append(resultsTable)
            sql.Append(" SET ")
            sql.Append(resultsTable)
            ' Builds the new id from the row's own base, class and shift. For example, P1 at base
            ' S01 of class Pump on shift Day becomes P1 (S01 - Pump - Day).
            sql.Append(".VehicleId = [VehicleId] & ' (' & [BaseId] & ' - ' & [VehicleClass] & ' - ' & [ShiftName] & ')'")

            ExecuteSql(sql.ToString, True, 0)
        Catch ex As Exception
            'ignore - may have been done already (i.e. this proc may have been called before) 
        End Try

    End Sub

    ''' <summary>
    ''' Builds a hot-spot grid from the PASS or FAIL points of overlayNo in a new internal overlay.
    ''' It then colours the grid with a relief theme whose band values are spread evenly over the
    ''' grid's range. The colour set is read from hotSpotColourset.json in the folder found next to
    ''' the assembly. If that file is missing, or holds no Value entries, no theme is applied.
    ''' </summary>
    Private Sub CreateKdeOverlay(ByVal overlayNo As Integer, ByVal failuresOnly As Boolean)

        'must ensure the bandwidth is at least 10 metres
        Dim newBandwidth As Double = 0
        Dim newCellSize As Double = 0

        'create an ItemList filter to separate passes and fails
        Dim filterName As String = ""
        Dim overlayTitle As String = ""

        If failuresOnly Then
            filterName = "BenchmarkFailures"
            overlayTitle = "Attendance Analysis Hot Spots FAILURES"
            sis.CreatePropertyFilter(filterName, "BENCHMARK$='FAIL'")
        Else
            filterName = "BenchmarkPasses"
            overlayTitle = "Attendance Analysis Hot Spots PASSES"
            sis.CreatePropertyFilter(filterName, "BENCHMARK$='PASS'")
        End If

        ' Nothing is created when no point matches the filter; the matching items are held in
        ' listItems.
        If sis.ScanOverlay("listItems", overlayNo, filterName, "") > 0 Then

            'get the dimensions of the extent
            Dim minx As Double, miny As Double, minz As Double, maxx As Double, maxy As Double, maxz As Double
            ' The extent is taken from every item of the overlay, not only the matching ones.
            sis.ScanOverlay("listAllItems", overlayNo, "", "")
            Dim extentString As String = sis.GetListExtent("listAllItems")
            sis.EmptyList("listAllItems")

            sis.SplitExtent(minx, miny, minz, maxx, maxy, maxz, extentString)

            ' The longer side of the extent sets both sizes. A 40000 by 25000 extent gives
            ' bandwidth 8, which is raised to the minimum of 10, and cell size 800.
            If maxy - miny > maxx - minx Then
                newBandwidth = (maxy - miny) / 5000
                newCellSize = (maxy - miny) / 50
            Else
                newBandwidth = (maxx - minx) / 5000
                newCellSize = (maxx - minx) / 50
            End If

            If newBandwidth < 10 Then newBandwidth = 10

            ' The overlay count is read before the new overlay is created, and that number is made
            ' the default overlay before the grid is built.
            Dim iovNum As Integer = sis.GetInt(4, 0, "_nOverlay&")
            sis.CreateInternalOverlay(overlayTitle, iovNum)
            sisSetInt(sis, 4, 0, "_nDefaultOverlay&", iovNum)

            Try
                ' A failure is reported, and the list is still emptied below.
                sis.CreateHotSpotGrid("listItems", "", 6, 2, 0, 0, newCellSize, minx, miny, minz, newBandwidth, newBandwidth, 1)
            Catch ex As Exception
                writeExclamation("Hot spot creation failed:" & vbNewLine & ex.Message, MessageBoxIcon.Warning)
            End Try

            sis.EmptyList("listItems")

            ' The theme is applied only when the current item is a grid. If grid creation failed,
            ' the rest is skipped.
            If sis.GetStr(0, 0, "_class$") = "Grid" Then

                Dim minGridVal As Double = sis.GetFlt(0, 0, "_MinGridVal#")
                Dim maxGridVal As Double = sis.GetFlt(0, 0, "_MaxGridVal#")

                Dim resourcesDir As String = Utils.GetShortcutTargetFolder(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".dll")

                'read in the colourset text file, change the value, and write it back to the relief theme and store it
                Dim hotSpotColourSetFileSpec As String = resourcesDir & "\hotSpotColourset.json"
                If System.IO.File.Exists(hotSpotColourSetFileSpec) Then
                    Dim jsonfile As System.IO.StreamReader = System.IO.File.OpenText(hotSpotColourSetFileSpec)
                    Dim colourSetJson As String = jsonfile.ReadToEnd()
                    jsonfile.Close()

                    ' Each match is one Value entry of the colour set, and its number is replaced
                    ' in turn. For example, a grid range of 0 to 10 with five entries gives
                    ' spacing 2 and the values 0, 2, 4, 6 and 8.
                    Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(colourSetJson, """Value"":.*?,""Colour""")
                    If matches.Count = 0 Then
                        topMostMsgBox("Colour-Set contains no colours:" & vbNewLine & hotSpotColourSetFileSpec, MessageBoxButtons.OK, MessageBoxIcon.Warning, gvMsgBoxTitle)
                        Exit Sub
                    End If
                    Dim spacing As Double = (maxGridVal - minGridVal) / matches.Count
                    For i As Integer = 0 To matches.Count - 1
                        Dim newValue = minGridVal + (i * spacing)
                        Dim newString As String = """Value"":" & newValue.ToString & ",""Colour"""
                        colourSetJson = colourSetJson.Replace(matches(i).Value, newString)
                    Next

                    ' The edited colour set becomes a relief theme, stored by name and inserted on
                    ' the new grid overlay.
                    sis.CreateReliefTheme(colourSetJson)
                    sis.StoreTheme("WorkloadModellerHotSpotTheme")
                    sis.InsertOverlayTheme(iovNum, "WorkloadModellerHotSpotTheme", 0)

                    sis.SetStr(5, iovNum, "_pen$", "Blank")
                    sis.SetInt(5, iovNum, "GBitmapAlphaTransparency&", 100)

                    Dim reportInfoText As String = ""
                    ' An empty string, not Nothing, is passed so that WriteResultsTitlePage
                    ' returns its text. With no sheet, it writes nothing else.
                    WriteResultsTitlePage(Nothing, reportInfoText)
                    'An attribute on the view, so the analysis information can be seen in an item browser
                    If reportInfoText <> "" Then
                        sis.SetStr(0, 0, "AnalysisInfo$", reportInfoText)
                    End If

                    'Switch OFF MapTips (Called _bMapTip&) for all columns from the OL's Schema
                    sisGetOverlaySchema(sis, iovNum, "TempSchema")
                    sisLoadSchema(sis, "TempSchema")
                    ' Map tips are switched off for every schema column of the hot-spot overlay.
                    For SchColN As Integer = 0 To sisGetInt(sis, 11, 0, "_nColumns&") - 1
                        sisSetInt(sis, 12, SchColN, "_bMapTip&", 0)
                    Next

                    'Store the changes
                    sisStoreSchema(sis, "TempSchema")
                    'Move the edited Schema into the OL
                    sisSetOverlaySchema(sis, iovNum, "TempSchema")

                Else
                    topMostMsgBox("hotSpotColourset.json not found:" & vbNewLine & hotSpotColourSetFileSpec, MessageBoxButtons.OK, MessageBoxIcon.Warning, gvMsgBoxTitle)
                End If

            End If
        End If
    End Sub


#Region "batchable coalesced life risk and incident targets functions"

    ''' <summary>
    ''' Scores incidents rather than units: one row per incident in a temporary table keyed on
    ''' IncidentNo, with a BENCHMARK of PASS, FAIL or NONE. Units are read in arrival order. The
    ''' first unit inserts the row, and later units may change the benchmark, but once it is FAIL it
    ''' stays FAIL. The summary counts PASS and FAIL per category in category sort order, plus one
    ''' row for NONE.
    ''' </summary>
    Private Sub calculateIncidentAttendanceCoalesced(ByVal lifeOrIncCat As String)

        ' Only process life risk or incident category
        If (lifeOrIncCat.ToUpper <> "LIFE") And (lifeOrIncCat.ToUpper <> "INCIDENT") Then
            Throw New Exception(String.Format("'{0}' = Invalid argument to 'calculateIncidentAttendanceCoalesced'", lifeOrIncCat))
        End If

        'The profile option selects which date is used to determine the incident start.
        'opt 0 -> start = incidents.start
        'opt 1 -> start = earliest assignment of any unit to the incident
        'opt 2 -> start = assignment of the unit itself
        Dim proopt As String = sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "")
        ' startType picks which time each response is measured from.
        Dim startType As Integer = 0
        Select Case proopt.ToLower
            Case "incident"
                startType = 0
            Case "earliest"
                startType = 1
            Case "actual"
                startType = 2
            Case Else
                Throw New Exception(String.Format("'{0}' = invalid start option in 'calculateIncidentAttendanceCoalesced'", proopt))
        End Select

        ' First, we need to create a view including only the records that are selected on the map
        ' And only the fields that are needed by the attendance analysis
        Dim TableToUse As String = Globals.ResultsTableSource
        Dim ApplianceTable As String = "tblAppliances"

        ' If we have already run this test for the current view, then just open the results table
        If UCase(Strings.Left(TableToUse, 6)) = "TBLMO_" Then
            ApplianceTable = Globals.ResultsTableSource
            Mid(ApplianceTable, 5, 1) = "R"
        End If

        Dim responseTargets As New List(Of Globals.ResponseTarget)

        If Globals.LoadResponseTimes(responseTargets, lifeOrIncCat.ToUpper) Then

            Dim NonUKClassMap As New ArrayList
            ' The class mapping is needed only for incident categories.
            If lifeOrIncCat.ToUpper = "INCIDENT" Then
                Globals.LoadIncidentClassMapping(NonUKClassMap)
            End If

            ' The next step is to check all of the records that the user has filtered using the standard SG functionality. 
            ' This view contains only the filtered records
            Dim ViewToUse As String = Globals.CreateFilteredView(sis, TableToUse, True, "")

            ' The next step is to create a results table that holds pass/fail information for each record
            If ViewToUse <> "" Then

                ' Find a unique name for the results table
                Dim ResultsTable As String = "tblCalc" & Globals.GetViewNumber()

                ' IncidentNo is the primary key, so each incident can have only one row.
                If Globals.ExecuteSql(sqlCreateCoalescedResultsTable(ResultsTable), True, 0) Then

                    If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection

                    If gvAccessCn.State = ConnectionState.Closed Then
                        gvAccessCn.ConnectionString = AccessConString
                        gvAccessCn.Open()
                    End If

                    ' Rows come in incident and arrival order, with the three possible start times
                    ' on every row.
                    Dim sql As String = sqlSelectForCoalesced(ViewToUse)

                    Dim cm As New OleDb.OleDbCommand(sql, gvAccessCn)
                    Dim dr As OleDb.OleDbDataReader

                    Try
                        dr = cm.ExecuteReader()
                    Catch ex As Exception
                        MsgBox("Error executing SQL: " & sql & vbNewLine & ex.Message, _
                               MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                        Exit Sub
                    End Try

                    ' Show the wait cursors
                    Cursor.Current = Cursors.WaitCursor

                    Dim incidents As Boolean = lifeOrIncCat.ToUpper = "INCIDENT"
                    Dim thisIncidentNo As Long = -1
                    Dim lastBenchmark As String = ""
                    Dim incidentRunningTotal As Int32 = 0
                    Dim incidentDiscreteAppliance As Integer = 0

                    Do While dr.Read

                        ' Rows for one incident come together, so a change of number starts the
                        ' next incident.
                        Dim incNo As Long = CLng(dr.Item("IncidentNo"))

                        ' Keep track of incident/appliance numbers
                        If incNo <> thisIncidentNo Then
                            'Change of incident
                            incidentDiscreteAppliance = 0 'number units assigned to THIS incident
                            thisIncidentNo = incNo
                            lastBenchmark = ""
                        End If
                        ' Counts are incremented before use, so an incident's first unit is 1.
                        incidentDiscreteAppliance += 1 'units assigned to THIS incident
                        incidentRunningTotal += 1 'running total of units

                        ' The possible start times of the incident and the arrival of this unit
                        Dim startDateTime As Double = CDbl(dr.Item("incident").tooadate)
                        ' All four times are OLE dates in days: the incident start, the earliest
                        ' assignment of any unit, this unit's assignment and this unit's arrival.
                        Dim earliestDateTime As Double = CDbl(dr.Item("earliest").tooadate)
                        Dim actualDateTime As Double = CDbl(dr.Item("actual").tooadate)
                        Dim endDateTimeMilSepNoIncVeh As Double = CDbl(dr.Item("inAttendance").tooadate)

                        'Add a variable for life risk category and one for incident category. One or the other, depending on the incident being considered will be populated for this record. 
                        Dim IncidentTypeOriginal As String = ""
                        Dim lrcFromDb As String = ""
                        Dim eitherIncCatOrLrcAsString As String = ""
                        Dim incidentTargetNotNone As Boolean = False
                        If Not IsDBNull(dr.Item("IncidentTypeOriginal")) Then
                            IncidentTypeOriginal = CStr(dr.Item("IncidentTypeOriginal"))
                        End If
                        If Not IsDBNull(dr.Item("LifeRiskCategory")) Then
                            lrcFromDb = CStr(dr.Item("LifeRiskCategory"))
                        End If
                        Dim responseTargetForThisIncidentAndCurrentUnit As Globals.ResponseTarget = Nothing
                        ' Incident targets are matched on the original incident type, while the
                        ' mapped category is kept for the results row. Life-risk targets are
                        ' matched on the life-risk category.
                        If incidents Then

                            eitherIncCatOrLrcAsString = getIncidentCategory(NonUKClassMap, IncidentTypeOriginal)
                            If Globals.GetResponseTarget(responseTargets, IncidentTypeOriginal, incidentDiscreteAppliance, responseTargetForThisIncidentAndCurrentUnit) Then
                                'Record that we do have an incident with a valid target
                                incidentTargetNotNone = True
                            End If

                        Else

                            eitherIncCatOrLrcAsString = lrcFromDb
                            If Globals.GetResponseTarget(responseTargets, eitherIncCatOrLrcAsString, incidentDiscreteAppliance, responseTargetForThisIncidentAndCurrentUnit) Then
                                'Record that we do have a life risk incident with a valid target
                                incidentTargetNotNone = True
                            End If

                        End If

                        ' Stays NONE when this unit has no target, so it cannot change an
                        ' incident's result.
                        Dim incidentTestResult As String = "NONE"

                        Dim chooseAs As Double = 0.0
                        If startType = 0 Then
                            chooseAs = startDateTime
                        ElseIf startType = 1 Then
                            chooseAs = earliestDateTime
                        Else
                            chooseAs = actualDateTime
                        End If

                        If incidentTargetNotNone = True Then

                            ' Get the response time for THIS unit. For example, chooseAs 0.5000 and
                            ' arrival 0.5050 give 0.005 days * 1440 = 7.2 minutes. The test below
                            ' uses <=, so a unit exactly on its target passes. A relative target
                            ' whose preceding arrival can't be found keeps this time.
                            Dim responseTime As Double = (endDateTimeMilSepNoIncVeh - chooseAs) * 24 * 60
                            If responseTargetForThisIncidentAndCurrentUnit.IsRelative Then
                                Dim dtPreviousAbsTime As DateTime = Nothing
                                If Globals.GetInAttendanceDateTime(ViewToUse, incNo, responseTargetForThisIncidentAndCurrentUnit.PrecedingAbsolutePosition, dtPreviousAbsTime) Then
                                    responseTime = CDbl((dr.Item("InAttendance").tooadate - dtPreviousAbsTime.ToOADate()) * 24 * 60)
                                End If
                            End If

                            'NB this is where the benchmarks are assessed. 
                            If responseTime <= responseTargetForThisIncidentAndCurrentUnit.Target Then
                                incidentTestResult = "PASS"
                            Else
                                incidentTestResult = "FAIL"
                            End If

                        Else
                            incidentTestResult = "NONE"
                        End If

                        ' Example: units scoring PASS, FAIL, PASS leave FAIL. NONE then PASS
                        ' leaves PASS. PASS then NONE leaves PASS, because NONE never overwrites a
                        ' result.
                        If incidentDiscreteAppliance = 1 Then 'add the information about the incident. 
                            lastBenchmark = incidentTestResult
                            ' The row stores chooseAs as its assigned time, together with the
                            ' first unit's category. Later units only update BENCHMARK.
                            Globals.ExecuteSql(sqlInsertIntoCoalescedResultsTable(ResultsTable, incNo, eitherIncCatOrLrcAsString, chooseAs, incidentTestResult, IncidentTypeOriginal, lrcFromDb), True, 0)
                        Else
                            If lastBenchmark <> "FAIL" Then
                                If incidentTestResult <> "NONE" Then
                                    If incidentTestResult <> lastBenchmark Then
                                        'update the benchmark status in the results table. 
                                        Globals.ExecuteSql(String.Format("UPDATE {0} SET BENCHMARK = '{1}' WHERE IncidentNo={2};", ResultsTable, incidentTestResult, incNo), True, 0)
                                        lastBenchmark = incidentTestResult
                                    End If
                                End If
                            End If
                        End If

                    Loop

                    dr.Close()

                    'Must dispose the command to close the connection so that Excel can open the database when it is trying to write the output excel file
                    cm.Dispose()

                    'Check if we've been asked to create an overlay giving the pass/fail results for individual incidents
                    If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "No") = "Yes" Then

                        ' The overlay reads the results table, so it runs before the table is
                        ' dropped.
                        CreatePassFailOverlayCoalesced(ResultsTable)

                    End If

                    ' Delete temp view
                    Globals.ExecuteSql("DROP VIEW " & ViewToUse, True, 0)

                    ' Set up the listview
                    SetUpListViewForCoalescedTargets(lvData, "Category")

                    ' Categories that have response times, in SortOrder. Life risk uses its own
                    ' category and response-time tables.
                    Dim sqltext As String = "SELECT tblIncidentCategories.IncidentCategoryType FROM tblIncidentCategories INNER JOIN tblIncidentResponseTimes ON tblIncidentCategories.IncidentCategoryPk = tblIncidentResponseTimes.IncidentCategoryPk GROUP BY tblIncidentCategories.IncidentCategoryType, tblIncidentCategories.SortOrder ORDER BY tblIncidentCategories.SortOrder"
                    If lifeOrIncCat.ToUpper = "LIFE" Then
                        sqltext = "SELECT tblLifeRiskCategories.Category FROM tblLifeRiskCategories INNER JOIN tblLifeRiskResponseTimes ON tblLifeRiskCategories.Category = tblLifeRiskResponseTimes.Category GROUP BY tblLifeRiskCategories.Category, tblLifeRiskCategories.SortOrder ORDER BY tblLifeRiskCategories.SortOrder"
                    End If

                    Dim alrcs As List(Of String) = Globals.PopulateListFromDatabase(sqltext, False)
                    For Each ilrc In alrcs
                        ' Counts incidents, not units, because the table has one row per incident.
                        Dim stbrcpass As Integer = Globals.CountRecords(String.Format("{0} WHERE ResponseCategory='{1}' AND BENCHMARK='{2}'", ResultsTable, ilrc, "PASS"))
                        Dim stbrcfail As Integer = Globals.CountRecords(String.Format("{0} WHERE ResponseCategory='{1}' AND BENCHMARK='{2}'", ResultsTable, ilrc, "FAIL"))

                        Dim lvi0 As New ListViewItem
                        lvi0.Text = "Brigade"
                        lvi0.SubItems.Add(ilrc)
                        lvi0.SubItems.Add(CStr(stbrcpass + stbrcfail))
                        lvi0.SubItems.Add(CStr(stbrcpass))
                        Dim brcperf As Double = 0.0
                        ' Percentage of scored incidents that passed: 30 PASS and 10 FAIL give
                        ' 75.0. NONE incidents are left out of the denominator.
                        If stbrcpass + stbrcfail > 0 Then brcperf = CDbl(stbrcpass) / CDbl(stbrcpass + stbrcfail) * 100
                        lvi0.SubItems.Add(String.Format("{0:0.0}", brcperf))
                        lvData.Items.Add(lvi0)
                    Next

                    ' NONE is counted over all categories, including incidents whose category has
                    ' no target.
                    Dim numbrcnone As Integer = Globals.CountRecords(String.Format("{0} WHERE BENCHMARK='{1}'", ResultsTable, "NONE"))
                    Dim lvibnone As New ListViewItem
                    lvibnone.Text = "Brigade"
                    'may not be a life risk category
                    If lifeOrIncCat.ToUpper = "LIFE" Then
                        lvibnone.SubItems.Add(gvNotALifeRiskText)
                    Else
                        lvibnone.SubItems.Add("no target")
                    End If
                    lvibnone.SubItems.Add(CStr(numbrcnone))
                    lvData.Items.Add(lvibnone)

                    'Drop the temp table
                    Globals.ExecuteSql("DROP TABLE " & ResultsTable, True, 0)

                    ' Show the normal cursors
                    Cursor.Current = Cursors.Default

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds to each row of the data subset the incident start from tblIncidents and the earliest
    ''' assignment among that incident's rows, from a grouped subquery. Rows are ordered so each
    ''' incident's units come together in arrival order.
    ''' </summary>
    Private Function sqlSelectForCoalesced(ByVal dataSubset As String) As String

        Dim sql As New Text.StringBuilder

        sql.AppendFormat("SELECT {0}.IncidentNo, tblIncidents.Start AS incident, TEMP.minOfAssigned AS earliest, {0}.Assigned AS actual, {0}.InAttendance, {0}.LifeRiskCategory, {0}.IncidentTypeOriginal ", dataSubset)
        sql.AppendFormat(" FROM ({0} INNER JOIN ", dataSubset)
        sql.AppendFormat("(SELECT IncidentNo, Min(assigned) AS minOfAssigned FROM {0} GROUP BY IncidentNo) TEMP", dataSubset)
        sql.AppendFormat(" ON {0}.IncidentNo = TEMP.IncidentNo) INNER JOIN tblIncidents ON {0}.IncidentNo = tblIncidents.IncidentNo", dataSubset)
        sql.AppendFormat(" ORDER BY {0}.IncidentNo, {0}.InAttendance", dataSubset)

        Return sql.ToString
       
    End Function

    Private Function sqlCreateCoalescedResultsTable(ByVal TableName As String) As String

        ' All times are stored as dates. The constraint name comes from the table name, so each
        ' temporary table gets its own key name.
        Return String.Format("CREATE TABLE {0} (IncidentNo LONG, ResponseCategory TEXT(255), Assigned DATE, AssignedDate DATE, AssignedTime DATE, AssignedDayOfWeek TEXT(255), BENCHMARK TEXT(255), IncidentTypeOriginal TEXT(255), LifeRiskCategory TEXT(255), CONSTRAINT {0}_pkey PRIMARY KEY(IncidentNo) ) ", TableName)

    End Function

    ''' <summary>
    ''' Builds the INSERT for an incident's first unit. Optional text columns appear in both the
    ''' column list and the values only when they are non-blank, which keeps the two lists aligned.
    ''' Single quotes are doubled. The assigned time is split into full date-time, date, time of day
    ''' and weekday name.
    ''' </summary>
    Private Function sqlInsertIntoCoalescedResultsTable(ByVal TableName As String, ByVal IncidentNo As Long, ByVal ResponseCategory As String, _
                                                        ByVal assigned As Double, ByVal testResult As String, _
                                                        ByVal IncidentTypeOriginal As String, ByVal LifeRiskCategory As String) As String

        Dim sql As New Text.StringBuilder("INSERT INTO ")
        sql.Append(TableName)

        If String.IsNullOrWhiteSpace(ResponseCategory) Then
            sql.Append(" (IncidentNo, Assigned, AssignedDate, AssignedTime, AssignedDayOfWeek, BENCHMARK")
        Else
            sql.Append(" (IncidentNo, ResponseCategory, Assigned, AssignedDate, AssignedTime, AssignedDayOfWeek, BENCHMARK")
        End If
        If Not String.IsNullOrWhiteSpace(IncidentTypeOriginal) Then
            sql.Append(", IncidentTypeOriginal")
        End If
        If Not String.IsNullOrWhiteSpace(LifeRiskCategory) Then
            sql.Append(", LifeRiskCategory")
        End If

        sql.Append(") VALUES (")
        sql.AppendFormat("{0},", IncidentNo)
        If Not String.IsNullOrWhiteSpace(ResponseCategory) Then
            sql.AppendFormat("'{0}',", ResponseCategory.Replace("'", "''"))
        End If
        ' Example: an assigned value with fraction 0.75 gives a time of 18:00:00, its floor gives
        ' midnight of the same day, and the weekday is counted from Sunday.
        sql.AppendFormat("'{0}','{1}','{2:HH:mm:ss}','{3}','{4}'", _
                         CStr(DateTime.FromOADate(assigned)), _
                         DateTime.FromOADate(Math.Floor(assigned)), _
                         DateTime.FromOADate(assigned - Math.Floor(assigned)), _
                         WeekdayName(Weekday(DateTime.FromOADate(assigned), FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday), _
                         testResult)
        If Not String.IsNullOrWhiteSpace(IncidentTypeOriginal) Then
            sql.AppendFormat(", '{0}'", IncidentTypeOriginal.Replace("'", "''"))
        End If
        If Not String.IsNullOrWhiteSpace(LifeRiskCategory) Then
            sql.AppendFormat(", '{0}'", LifeRiskCategory.Replace("'", "''"))
        End If
        sql.Append(")")

        Return sql.ToString

    End Function

#End Region

    Private Sub CreatePassFailOverlayCoalesced(ByVal CalcTable As String)
        'For coalesced targets the benchmark is already held in the results table. 
        'Here's where we create a new temporary view from the results table including this information. 

        ' Create a dummy view that includes the IncidentNo, Easting, Northing, Benchmark, 
        ' Assigned, LifeRiskCategory, IncidentTypeOriginal info
        Dim CalcView As String = "AttendanceBenchmarkView"

        ' Make the SQL that will be used to create the view
        Dim Sqlstr As New System.Text.StringBuilder

        Sqlstr.AppendFormat("SELECT {0}.IncidentNo, {0}.ResponseCategory, tblIncidents.Easting, tblIncidents.Northing, {0}.Assigned, {0}.AssignedDate, {0}.AssignedTime, {0}.AssignedDayOfWeek, {0}.BENCHMARK, {0}.IncidentTypeOriginal AS IncidentTypeOriginal, {0}.LifeRiskCategory", CalcTable)
        Sqlstr.AppendFormat(" FROM {0} INNER JOIN tblIncidents ON {0}.IncidentNo = tblIncidents.IncidentNo", CalcTable)
        ' Only incidents with a category and a PASS or FAIL result are mapped. BENCHMARK is
        ' already text here, so no conversion step is needed.
        Sqlstr.AppendFormat(" WHERE (({0}.ResponseCategory Is Not Null) AND ({0}.BENCHMARK='PASS' Or {0}.BENCHMARK='FAIL'))", CalcTable)

        ' Create the view
        Globals.CreateViewOfQuery(CalcView, Sqlstr.ToString)

        ' Load the overlay
        Dim iOverlayNumber As Integer = Globals.LoadViewPointsOverlay(sis, CalcView, "Attendance Analysis Results", False)
        ' Convert the overlay to internal
        Globals.ConvertOverlayToInternal(sis, iOverlayNumber, "Attendance Analysis Results")
        ' Then delete the view
        Globals.ExecuteSql("DROP VIEW " & CalcView, False, 0)

        ' Then create a theme with pass in green / fail in red
        CreatePassFailTheme()

        ' Set the size of the points
        If Math.Abs(Globals.gvViewGPointScale) > 0.001 Then
            ' Same point-size rule as the per-unit overlay: a scale within 0.001 of zero is
            ' replaced by -0.5.
            sisSetFlt(sis, 5, iOverlayNumber, "GPointScaleOverride#", Globals.gvViewGPointScale)
        Else
            sisSetFlt(sis, 5, iOverlayNumber, "GPointScaleOverride#", -0.5)
        End If

        ' Insert the theme
        sisInsertOverlayTheme(sis, iOverlayNumber, "CwmAttendanceResponseTargets", 0)

        If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKde$", "No") = "Yes" Then
            CreateKdeOverlay(iOverlayNumber, False)
        End If

        If sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKdeFail$", "No") = "Yes" Then
            CreateKdeOverlay(iOverlayNumber, True)
        End If

    End Sub

    Private Function makeSqlForSpiderHistoric(ByVal viewName As String) As String
        'Get all the base and incident coordinates from historical data for the spider visualisation. 

        Dim sql As New System.Text.StringBuilder
        ' Historic variant that takes bases from tblApplianceBaseAssociation. It returns the same
        ' coordinate columns as makeSqlForSpider, ordered by BaseId.
        sql.Append("SELECT tblApplianceBaseAssociation.BaseId, tblIncidents.Easting AS IncidentX, tblIncidents.Northing AS IncidentY, tblBases.Easting AS BaseX, tblBases.Northing AS BaseY")
        sql.AppendFormat(" FROM (({0} INNER JOIN tblIncidents ON {0}.IncidentNo = tblIncidents.IncidentNo) INNER JOIN tblApplianceBaseAssociation ON {0}.VehicleId = tblApplianceBaseAssociation.VehicleId) INNER JOIN tblBases ON tblApplianceBaseAssociation.BaseId = tblBases.BaseId", viewName)
        'the idea is to iterate through and change the colour of the "stationid" pen everytime we reach a new station gound
        sql.Append(" ORDER BY tblApplianceBaseAssociation.BaseId")
       
        Return sql.ToString

    End Function

    Private Function makeSqlForSpider(ByVal viewName As String, ByVal resourcesTable As String) As String
        'Get all the base and incident coordinates from the attendance time analysis for the spider visualisation.
        Dim sql As New System.Text.StringBuilder
        ' resourcesTable supplies the BaseId for each VehicleId of the view; the incident and base
        ' coordinates come from tblIncidents and tblBases. Rows whose vehicle has no base row drop
        ' out of the inner joins.
        sql.AppendFormat("SELECT {0}.BaseId, tblIncidents.Easting AS IncidentX, tblIncidents.Northing AS IncidentY, tblBases.Easting AS BaseX, tblBases.Northing AS BaseY, {0}.VehicleId AS VehicleId", resourcesTable)
        sql.AppendFormat(" FROM (({1} INNER JOIN tblIncidents ON {1}.IncidentNo = tblIncidents.IncidentNo) INNER JOIN {0} ON {1}.VehicleId = {0}.VehicleId) INNER JOIN tblBases ON {0}.BaseId = tblBases.BaseId", resourcesTable, viewName)
        'the idea is to iterate through and change the colour of the "stationid" pen everytime we reach a new station gound
        sql.AppendFormat(" ORDER BY {0}.BaseId", resourcesTable)
        Return sql.ToString

    End Function


    ''' <summary>
    ''' Makes one theme entry per station drawn, matched by index to the pens from
    ''' createNcolourPens, so station i gets pen i. When no station was drawn, no theme is created.
    ''' </summary>
    Private Sub createStationTheme(ByVal stationIds As List(Of String), ByVal overlay As Integer, ByVal stationProperty As String)

        If stationIds.Count > 0 Then
            'get a list of colours
            Dim colourList As List(Of String) = createNcolourPens(stationIds.Count)

            sis.CreateIndividualTheme(stationProperty, stationIds.Count)
            sisSetStr(sis, 13, 0, "_title$", "Station Id")

            For i As Integer = 0 To stationIds.Count - 1
                sisSetStr(sis, 14, i, "_strValue$", stationIds(i))
                sisSetStr(sis, 14, i, "_brush$", "Blank")
                sisSetStr(sis, 14, i, "_pen$", colourList(i))
                sisSetStr(sis, 14, i, "_shape$", "")
                sisSetStr(sis, 14, i, "_title$", stationIds(i))
            Next

            sis.StoreTheme("WorkloadModeller.Spider.Station")
            sis.InsertOverlayTheme(overlay, "WorkloadModeller.Spider.Station", 0)
        End If

    End Sub

    ''' <summary>
    ''' Returns n pen definitions. It cycles through six channel patterns and moves to the next
    ''' entry of binaryStates after every sixth pen. The 15 entries cover 90 pens; from pen 85 on,
    ''' every pen uses the last entry, so the pens repeat in sixes.
    ''' </summary>
    Private Function createNcolourPens(ByVal n As Integer) As List(Of String)
        Dim colours As New List(Of String)
        Dim binaryStates As Integer() = {&HFF, &H80, &HC0, &H40, &H60, &H20, &H30, &H10, &H18, &H8, &HC, &H4, &H6, &H2, &H3}
        Dim binaryIndex As Integer = 0
        Dim binaryVal As Integer = binaryStates(binaryIndex)

        Dim c As Integer = 0
        Dim ltc As Integer = 1 'letterCycle 1->r, 2->g, 3->b, 4->... 
        While c < n
            Select Case ltc
                Case 1 'red
                    colours.Add(String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[0,0,{0},0]}}}}}}", binaryVal))
                Case 2 'green
                    colours.Add(String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[0,{0},0,0]}}}}}}", binaryVal))
                Case 3 'blue
                    colours.Add(String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},0,0,0]}}}}}}", binaryVal))
                Case 4 'turquoise
                    colours.Add(String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[0,{0},{0},0]}}}}}}", binaryVal))
                Case 5 'purple
                    colours.Add(String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},0,{0},0]}}}}}}", binaryVal))
                Case 6 'yellow
                    colours.Add(String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{0},0,0]}}}}}}", binaryVal))
            End Select
            ' The intensity changes only after all six patterns have used the current one.
            If ltc = 6 Then
                binaryIndex += 1
                If binaryIndex < 15 Then
                    binaryVal = binaryStates(binaryIndex)
                End If
            End If
            c += 1
            ltc += 1
            If ltc > 6 Then
                ltc = 1
            End If
        End While
        Return colours
    End Function

    ''' <summary>
    ''' Colours the spider lines in six length bands. Lengths are read through an overlay cursor and
    ''' sorted. The break points are taken at multiples of a fifth of the count of lengths outside
    ''' the longest one per cent, and the last band holds that longest one per cent.
    ''' </summary>
    Private Sub createLengthTheme(ByVal overlay As Integer)

        sis.OpenOverlayCursor("Lengths", overlay, "_length#", -1)
        ' Values that do not convert to a number are skipped, so an empty cursor gives an empty
        ' list and no theme.
        Dim lengths As String() = sis.GetCursorValues("Lengths", 0, 0, ",", "").Split(","c)

        Dim lengthList As New List(Of Double)
        For Each item In lengths
            Try
                lengthList.Add(CDbl(item))
            Catch ex As Exception

            End Try

        Next

        If lengthList.Count > 0 Then

            lengthList.Sort()

            ' Example: 1000 lengths give top 10, cutOff 990 and qty 198, so the breaks fall at
            ' sorted indices 198, 396, 594, 792 and 990.
            Dim top As Integer = lengthList.Count \ 100
            Dim cutOff As Integer = lengthList.Count - top
            Dim qty As Integer = cutOff \ 5 'integer (fifths, quintiles) for each range
            ' Keeps index qty times 5 inside the list. With 5 lengths, qty is 1 and 5 >= 5, so qty
            ' drops to 0 and every break is the shortest length.
            If qty * 5 >= lengthList.Count Then qty = (lengthList.Count - 1) \ 5

            Try
                ' A range theme with six entries; entry 0 starts at zero.
                sis.CreateRangeTheme("_length#", 6)
                sisSetStr(sis, 13, 0, "_title$", "Length")
                sis.SetFlt(14, 0, "_value#", 0)
                sis.SetFlt(14, 1, "_value#", lengthList(qty))
                sis.SetFlt(14, 2, "_value#", lengthList(qty * 2))
                sis.SetFlt(14, 3, "_value#", lengthList(qty * 3))
                sis.SetFlt(14, 4, "_value#", lengthList(qty * 4))
                sis.SetFlt(14, 5, "_value#", lengthList(qty * 5))
                '
                sisSetStr(sis, 14, 0, "_pen$", String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{1},{2},0]}}}}}}", &HEF, &HF8, &HE7))
                sisSetStr(sis, 14, 1, "_pen$", String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{1},{2},0]}}}}}}", &HBA, &HE4, &HBA))
                sisSetStr(sis, 14, 2, "_pen$", String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{1},{2},0]}}}}}}", &H7B, &HCB, &HC3))
                sisSetStr(sis, 14, 3, "_pen$", String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{1},{2},0]}}}}}}", &H43, &HA6, &HC9))
                sisSetStr(sis, 14, 4, "_pen$", String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{1},{2},0]}}}}}}", &H7, &H6A, &HAC))
                sisSetStr(sis, 14, 5, "_pen$", String.Format("{{""Pen"":{{""Colour"":{{""RGBA"":[{0},{1},{2},0]}}}}}}", &HFF, &H0, &H0))
                '
                sisSetStr(sis, 14, 0, "_brush$", "Blank")
                sisSetStr(sis, 14, 0, "_shape$", "")
                sisSetStr(sis, 14, 0, "_title$", String.Format("0 - {0:0}m", lengthList(qty)))
                sisSetStr(sis, 14, 1, "_brush$", "Blank")
                sisSetStr(sis, 14, 1, "_shape$", "")
                sisSetStr(sis, 14, 1, "_title$", String.Format("{0:0}m - {1:0}m", lengthList(qty), lengthList(qty * 2)))
                sisSetStr(sis, 14, 2, "_brush$", "Blank")
                sisSetStr(sis, 14, 2, "_shape$", "")
                sisSetStr(sis, 14, 2, "_title$", String.Format("{0:0}m - {1:0}m", lengthList(qty * 2), lengthList(qty * 3)))
                sisSetStr(sis, 14, 3, "_brush$", "Blank")
                sisSetStr(sis, 14, 3, "_shape$", "")
                sisSetStr(sis, 14, 3, "_title$", String.Format("{0:0}m - {1:0}m", lengthList(qty * 3), lengthList(qty * 4)))
                sisSetStr(sis, 14, 4, "_brush$", "Blank")
                sisSetStr(sis, 14, 4, "_shape$", "")
                sisSetStr(sis, 14, 4, "_title$", String.Format("{0:0}m - {1:0}m", lengthList(qty * 4), lengthList(qty * 5)))
                sisSetStr(sis, 14, 5, "_brush$", "Blank")
                sisSetStr(sis, 14, 5, "_shape$", "")
                sisSetStr(sis, 14, 5, "_title$", String.Format("> {0:0}m (longest 1%)", lengthList(qty * 5)))

                sis.StoreTheme("WorkloadModeller.Spider.Length")
                ' Inserted at position 1, after the station theme at position 0.
                sis.InsertOverlayTheme(overlay, "WorkloadModeller.Spider.Length", 1)
                sis.EnableOverlayTheme(overlay, 1, 0)

                ' The format string uses argument {1}, so the filter selects lines at least as
                ' long as the fifth break. Those lines get _level& 5.
                sis.CreatePropertyFilter("lengthFilter", String.Format("_length#>={1}", lengthList(qty), lengthList(qty * 5)))
                sis.ScanOverlay("setLevel", overlay, "lengthFilter", "")
                ' Set the _level& for those in the current filter list
                If sisGetListSize(sis, "setLevel") > 0 Then
                    sis.SetListInt("setLevel", "_level&", 5)
                    sis.EmptyList("setLevel")
                End If

            Catch ex As Exception
                topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning, gvMsgBoxTitle)
            End Try
        End If
       
       
    End Sub
#Region "deployment rules"
    ''' <summary>
    ''' Fills four columns from _content, one row for each non-blank line.
    ''' </summary>
    Private Sub showDeploymentRulesNonCoverage()

        lvData.Columns.Clear()
        lvData.Columns.Add("Incident", 60, HorizontalAlignment.Left)
        lvData.Columns.Add("Property", 60, HorizontalAlignment.Left)
        lvData.Columns.Add("Time", 60, HorizontalAlignment.Left)
        lvData.Columns.Add("Count", 60, HorizontalAlignment.Right)

        ' Add each line of the content to the list
        Dim linesList As String() = _content.Split(vbNewLine)
        For Each currentLine As String In linesList
            ' Any line feeds left on a line after the split are removed before the line is tested
            ' for blankness.
            currentLine = currentLine.Replace(vbLf, "") 'strip off line feeds

            ' Add the line if it is not empty
            If Not String.IsNullOrWhiteSpace(currentLine) Then
                Dim ListItem As New ListViewItem
                ListItem.UseItemStyleForSubItems = False 'allows diff formatting of values. 

                'Split the line
                Dim eachVal As String() = currentLine.Split(vbTab)
                ' Each line needs at least four tab-separated fields (incident, property, time and
                ' count); with fewer, the indexing throws.
                ListItem.Text = eachVal(0)
                'set fore color of incident property and time to gray for ones with no value
                If String.IsNullOrWhiteSpace(eachVal(1)) Then
                    ' The incident text is grey when a property is given. Likewise, the property
                    ' text below is grey when a time is given.
                    ListItem.ForeColor = Drawing.Color.Black
                Else
                    ListItem.ForeColor = Drawing.Color.Gray
                End If
                ListItem.SubItems.Add(eachVal(1))

                If String.IsNullOrWhiteSpace(eachVal(2)) Then
                    ListItem.SubItems(1).ForeColor = Drawing.Color.Black
                Else
                    ListItem.SubItems(1).ForeColor = Drawing.Color.Gray
                End If

                ListItem.SubItems.Add(eachVal(2))
                ListItem.SubItems.Add(eachVal(3))
                lvData.Items.Add(ListItem)
            End If

        Next

        'Size the columns = listview control has data. 
        ' first size to the contents
        lvData.Columns(0).Width = -1
        lvData.Columns(1).Width = -1
        lvData.Columns(2).Width = -1
        'qty column autosize to fill remaining width. 
        lvData.Columns(3).Width = -2

        'readjust columns 0 and 1
        Dim listViewWidth As Integer = lvData.Width - SystemInformation.VerticalScrollBarWidth
        ' Width -1 sizes a column to its longest entry, and -2 makes the last column fill the
        ' rest. If the total still exceeds the visible width less the scroll bar, the first two
        ' columns are set to a third each.
        If lvData.Columns(0).Width + lvData.Columns(1).Width + lvData.Columns(2).Width + lvData.Columns(3).Width > listViewWidth Then
            lvData.Columns(0).Width = listViewWidth \ 3
            lvData.Columns(1).Width = listViewWidth \ 3
        End If

    End Sub

   

    ''' <summary>
    ''' Copies lvData into the sheet like WriteResultsSheet, but keeps grey text as grey font. Cells
    ''' that fail to write are skipped, and all columns are auto-fitted at the end.
    ''' </summary>
    Private Sub WriteDeploymentRulesCoverageSheet(ByVal exws As Excel.Worksheet)

        exws.Name = "Non coverage"

        ' Add table headers
        Dim CurRow As Integer = 1

        For Col As Integer = 1 To lvData.Columns.Count

            exws.Cells(CurRow, Col) = lvData.Columns.Item(Col - 1).Text

        Next

        'Then add the values

        For Each lvi As ListViewItem In lvData.Items

            CurRow = CurRow + 1
            Dim nsubitems As Integer = lvi.SubItems.Count

            For Col As Integer = 1 To nsubitems
                Try
                    Dim subItem = lvi.SubItems.Item(Col - 1)
                    exws.Cells(CurRow, Col) = subItem.Text
                    ' Only grey is carried over. The black text set in the form stays in the
                    ' sheet's default font colour.
                    If subItem.ForeColor.Name = "Gray" Then
                        exws.range(exws.cells(CurRow, Col), exws.cells(CurRow, Col)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Gray)
                    End If
                Catch ex As Exception
                End Try
            Next
        Next

        exws.Columns.AutoFit()

    End Sub
#End Region

    ''' <summary>
    ''' Example: a relative target of 5 gives R5, and an absolute one gives 5.
    ''' </summary>
    Private Function FormatTargetTime(ByVal dr As OleDb.OleDbDataReader) As String
        'prepend "R" if TargetType = relative. 
        Dim ft As New Text.StringBuilder
        If Not IsDBNull(dr.Item("TargetType")) Then
            Dim tt As String = CStr(dr.Item("TargetType"))
            If tt.ToUpper = "RELATIVE" Then ft.Append("R")
        End If
        ft.Append(dr.Item("ResponseTime"))
        Return ft.ToString
    End Function

    ''' <summary>
    ''' Adds the percentage and the five time statistics only when at least one unit was scored, so
    ''' empty rows stop after the count columns. Standard deviation is left blank for a single unit.
    ''' A performance of 75 shows as 75.0.
    ''' </summary>
    Private Sub AddStatValues(ByVal lvi As ListViewItem, ByVal PopSize As Integer, _
                              ByVal Performance As Double, ByVal Average As Double, ByVal StDev As Double, _
                              ByVal MinVal As Double, ByVal MaxVal As Double, ByVal Median As Double)

        If PopSize > 0 Then
            lvi.SubItems.Add(Format(Performance, "#0.0"))
            lvi.SubItems.Add(FormatTime(Average))
            If PopSize > 1 Then
                lvi.SubItems.Add(FormatTime(StDev))
            Else
                lvi.SubItems.Add("")
            End If
            lvi.SubItems.Add(FormatTime(MinVal))
            lvi.SubItems.Add(FormatTime(MaxVal))
            lvi.SubItems.Add(FormatTime(Median))
        End If

    End Sub

    Private Function FormatTime(ByVal DecimalMinutes As Double) As String

        ' 7.5 minutes gives 07:30, and 75.25 minutes gives 01:15:15.
        Dim ts As TimeSpan = TimeSpan.FromMinutes(DecimalMinutes)
        If ts.Hours > 0 Then
            FormatTime = String.Format("{0:00}:{1:00}:{2:00}", ts.Hours, ts.Minutes, ts.Seconds)
        Else
            FormatTime = String.Format("{0:00}:{1:00}", ts.Minutes, ts.Seconds)
        End If

    End Function

    ''' <summary>
    ''' Finds the median with two nested TOP queries, ordered by the column and then by
    ''' Disambiguator to break ties. The inner query keeps the LoopSize smallest values, and the
    ''' outer query takes the NumToGet largest of those. For 5 values, LoopSize is 3 and NumToGet is
    ''' 1, which gives the third smallest. For 4 values, LoopSize is 3 and NumToGet is 2, which
    ''' gives the third and second smallest, and those are averaged.
    ''' </summary>
    Private Function GetMedian(ByVal TableName As String, ByVal ColumnName As String, ByVal WhereClause As String, ByVal PopSize As Integer) As Double

        GetMedian = 0.0

        Dim UniqueField As String = "Disambiguator"

        ' If the popsize is zero then just exit
        If PopSize > 0 Then

            Dim EvenCount As Boolean = (PopSize Mod 2 = 0)
            Dim LoopSize As Integer = (PopSize + 1) \ 2
            Dim NumToGet As Integer = 1
            If EvenCount Then
                NumToGet = 2
                LoopSize += 1
            End If

            Dim Sql As String = String.Format("SELECT TOP {3} {1}, {5} FROM ( SELECT TOP {4}  {1}, {5} FROM {0} WHERE {2} ORDER BY {1} ASC, {5} ASC ) ORDER BY {1} DESC, {5} DESC", TableName, ColumnName, WhereClause, NumToGet, LoopSize, UniqueField)

            ' Only include the where clause if there is one
            Dim SqlStringIncludeWhere As New Text.StringBuilder

            ' The WHERE part is added only when a clause is given.
            SqlStringIncludeWhere.AppendFormat("SELECT TOP {3} {1}, {5} FROM ( SELECT TOP {4}  {1}, {5} FROM {0} ", TableName, ColumnName, WhereClause, NumToGet, LoopSize, UniqueField)
            If Not String.IsNullOrWhiteSpace(WhereClause) Then
                SqlStringIncludeWhere.AppendFormat(" WHERE {2} ", TableName, ColumnName, WhereClause, NumToGet, LoopSize)
            End If
            SqlStringIncludeWhere.AppendFormat(" ORDER BY {1} ASC, {5} ASC ) ORDER BY {1} DESC, {5} DESC", TableName, ColumnName, WhereClause, NumToGet, LoopSize, UniqueField)
            
            If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection

            If gvAccessCn.State = ConnectionState.Closed Then
                gvAccessCn.ConnectionString = AccessConString
                gvAccessCn.Open()
            End If

            Dim cMed As OleDb.OleDbCommand = Nothing
            Dim dr As OleDb.OleDbDataReader = Nothing
            Try
                cMed = New OleDb.OleDbCommand(SqlStringIncludeWhere.ToString, gvAccessCn)
                dr = cMed.ExecuteReader()
                dr.Read()
                ' With an even count, the first two rows read are the two middle values.
                If EvenCount Then
                    ' If an even (rather than odd) number of records then average (mean) the two values
                    Dim lastVal As Double = CDbl(dr.Item(0))
                    dr.Read()
                    Dim secondVal As Double = CDbl(dr.Item(0))

                    GetMedian = (lastVal + secondVal) / 2
                Else
                    ' Odd number, so just get the last value
                    GetMedian = CDbl(dr.Item(0))
                End If
            Catch ex As Exception
                'Typically caused by a null Disambiguator column
            Finally
                ' Reader and command are released even when the read fails, in which case the
                ' result stays 0.
                If Not IsNothing(dr) Then dr.Close()
                If Not IsNothing(cMed) Then cMed.Dispose()
            End Try
        End If

    End Function

End Class
