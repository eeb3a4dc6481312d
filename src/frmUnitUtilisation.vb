' Builds unit utilisation workbooks in Excel from callout records read over the shared OleDb
' connection, in one of three layouts picked with radio buttons: weekday time-slot statistics with
' line charts, hourly per-station maximum grids, or a drawn timeline of a single day. The Load
' handler restores every setting from profile strings through the sis field and, in Batch run
' mode, runs the analysis and closes at once. Otherwise cmdCalculate_Click validates the inputs,
' asks for an output file and calls doUnitUtilisation. doUnitUtilisation starts Excel, hands the
' new workbook to UnitUtilisation, UnitUtilisationByStation or UnitUtilisationDayChart, then
' saves, closes and releases Excel. Each analysis materialises its source rows into a temporary
' table and drops it at the end, and the station composite sheet reads back worksheets 2 to 8, so
' the day sheets must be created in that order first.
Imports Microsoft.Office.Interop
Imports Talbenor.SIS.GisLink.Library

Public Class frmUnitUtilisation

    ''' <summary>
    ''' Alignment choices for setShapeText: left and vertically centred for lane labels and usage
    ''' totals, left and top for legend text, centred and top for the hour labels under the grid.
    ''' </summary>
    Private Enum textJustification
        LeftCentre = 0
        LeftTop = 1
        CentreTop = 2
    End Enum
    
    ''' <summary>
    ''' Set once by the constructor and passed to every profile, overlay and filter call in the
    ''' form; WriteTitlePage takes its own parameter of the same type, but its callers pass this
    ''' field.
    ''' </summary>
    Private sis As MapModeller

	''' <summary>
	''' Stores the desktop object only; all control population happens in the Load handler, which
	''' needs this field already set.
	''' </summary>
	Public Sub New(ByVal sisDesktop As MapModeller)
	
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

        sis = sisDesktop

	End Sub

    ''' <summary>
    ''' Restores the last settings from profile keys, adapts the form to the run mode, and in Batch
    ''' mode also performs the analysis and closes the form. Setting Checked and SelectedIndex here
    ''' can raise the change handlers below, which write the same values back to the profile.
    ''' </summary>
    Private Sub frmAnalyse_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'check whether a database is open
        If Not Globals.DatabaseOpen(Me.sis) Then
            MsgBox(Globals.gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, Globals.gvMsgBoxTitle)
            ' Close does not end this handler, so Exit Sub is needed to stop the rest of Load from
            ' running when no database is open.
            Me.Close()
            Exit Sub
        End If

        'populate form controls with profile information
        Dim modelName As String = ""

        ' In BatchSetup the button saves to a batch instead of calculating, and the model comes
        ' from the last one used; comparing workbooks is not offered in any batch mode.
        If Globals.gvRunMode = Globals.RunMode.BatchSetup Then
            Me.cmdCalculate.Text = "Save to batch"
            Me.Text = "Add Unit Utilisation to batch"
            modelName = sisGetProfileStr(Me.sis, "WorkloadModeller::Modelling::LastModel$", "") 'check last model
            Me.ButtonCompare.Enabled = False
        ElseIf Globals.gvRunMode = Globals.RunMode.BatchEdit Or Globals.gvRunMode = Globals.RunMode.Batch Then
            ' For an existing batch entry the model and the output file come from the batch keys,
            ' so the Batch branch at the end of this handler can run without any prompt.
            Me.cmdCalculate.Text = "Save to batch"
            Me.Text = "Edit Unit Utilisation in batch"
            modelName = sisGetProfileStr(Me.sis, "WorkloadModeller::Modelling::Batch::ModelName$", "")
            Me.LabelExcelFileName.Text = sisGetProfileStr(Me.sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")
            Me.ButtonCompare.Enabled = False
        ElseIf Globals.gvRunMode = Globals.RunMode.User Then
            modelName = sisGetProfileStr(Me.sis, "WorkloadModeller::Modelling::LastModel$", "") 'check last model
        End If

        ' Defaults to WEEKDAY; a stored code other than the three known ones leaves every radio
        ' button unchecked, so the RadioButtonCalculation handler does not run and enableControls
        ' is not applied.
        Dim calcCode As String = sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::Calculation$", "WEEKDAY").ToUpper
        Select Case calcCode.ToUpper
            Case "WEEKDAY"
                RadioButtonWeekdayGraphs.Checked = True
            Case "STATION"
                RadioButtonStationCharts.Checked = True
            Case "DAYCHART"
                RadioButtonDayChart.Checked = True
        End Select

        ' Index positions must match the order of the cbGranularity items, which getGranularity
        ' and cbGranularity_SelectedValueChanged decode from their first four characters: index 0
        ' is 1 minute up to index 6 for 1 hour. Any unknown stored value falls back to 1 hour.
        Dim strGran As String = sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::Granularity$", "60")
        Select Case strGran
            Case "1"
                Me.cbGranularity.SelectedIndex = 0
            Case "5"
                Me.cbGranularity.SelectedIndex = 1
            Case "10"
                Me.cbGranularity.SelectedIndex = 2
            Case "15"
                Me.cbGranularity.SelectedIndex = 3
            Case "20"
                Me.cbGranularity.SelectedIndex = 4
            Case "30"
                Me.cbGranularity.SelectedIndex = 5
            Case "60"
                Me.cbGranularity.SelectedIndex = 6
            Case Else
                Me.cbGranularity.SelectedIndex = 6
        End Select

        ' Any stored value other than DURATION, in any letter case, selects the instant
        ' calculation.
        Dim Calc As String = sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::GraphCalculation$", "Duration").ToUpper
        If Calc = "DURATION" Then
            Me.rbCalcDuration.Checked = True
        Else
            Me.rbCalcInstant.Checked = True
        End If

        ' The model chosen above, either the last model used or the batch model, is handed over
        ' together with the combo box to be filled.
        PopulateIaaTableList(Me.sis, Me.cbTable, modelName)

        ' The stored margin defaults to 0 and goes through NumberString before display; later
        ' edits are checked by the Leave handler below.
        Me.txtSafetyMargin.Text = NumberString(sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::SafetyMargin$", "0"), True, False)
        Me.chkCreateOverlays.Checked = (sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::CreateOverlay$", "No").ToUpper = "YES")

        Me.CheckBoxVehicleInfo.Checked = (sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::VehicleInfo$", "No").ToUpper = "YES")

        Dim strDayOfInterest As String = sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::DayOfInterest$", "")
        ' The stored date is written by DateTimePickerDayChart_Leave through
        ' AccessDateFromDateString; when none has been stored the picker keeps its own initial
        ' value.
        If Not (strDayOfInterest = "") Then Me.DateTimePickerDayChart.Value = DateFromAccessDate(strDayOfInterest)

        'show the selected day as a long date in the text box
        Me.DateTimePickerDayChart.Format = DateTimePickerFormat.Long

        Me.CheckBoxNotMobilised.Checked = (sisGetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::IncludeNotMobilised$", "No").ToUpper = "YES")

        ' Batch mode has no user interaction: the output path must already be in the label from
        ' the batch profile, an existing file is deleted first, and the form closes whether or not
        ' the run happened.
        If Globals.gvRunMode = Globals.RunMode.Batch Then
            If Me.LabelExcelFileName.Text = "" Then
                writeExclamation("No output file specified", MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                Dim clearToRun As Boolean = True
                ' A file that cannot be deleted is reported and the run is skipped, so an existing
                ' workbook is never written over here.
                If System.IO.File.Exists(Me.LabelExcelFileName.Text) Then
                    Try
                        System.IO.File.Delete(Me.LabelExcelFileName.Text)
                    Catch ex As Exception
                        writeExclamation(ex.Message, MessageBoxIcon.Exclamation)
                        clearToRun = False
                    End Try
                End If
                If clearToRun Then
                    ' Same mapping as cmdCalculate_Click: "Historic data" in any letter case reads
                    ' tblIncidentApplianceAssociation with no resource table, and any other entry
                    ' X reads tblMO_X with a matching resource table.
                    Dim TableName As String = Me.cbTable.SelectedItem.ToString
                    Dim Resources As String = ""
                    If UCase(TableName) = "HISTORIC DATA" Then
                        TableName = "tblIncidentApplianceAssociation"
                    Else
                        TableName = "tblMO_" + TableName
                        Resources = TableName
                        ' Overwrites the fifth character, so "tblMO_Area1" becomes "tblMR_Area1";
                        ' this is the resource table later joined for base ids and vehicle
                        ' classes.
                        Mid(Resources, 5, 1) = "R"
                    End If
                    doUnitUtilisation(TableName, Resources)
                End If
            End If
            Me.Close()
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Accepts an empty box as zero and any text that parses to zero or more; the text is stored
    ''' exactly as typed, so an empty box is stored as an empty string rather than "0".
    ''' </summary>
    Private Sub txtSafetyMargin_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSafetyMargin.Leave

        Dim newValue As Double
        Dim IsValid As Boolean = True

        Try
            newValue = CDbl(Me.txtSafetyMargin.Text)
        Catch ex As Exception
            If Me.txtSafetyMargin.Text = "" Then
                newValue = 0
            Else
                IsValid = False
            End If
        End Try
        If IsValid Then
            ' Negative margins are rejected here; cmdCalculate_Click only checks that the text
            ' parses, and getSafetyMargin turns a negative value into -1.
            If newValue < 0 Then IsValid = False
        End If

        If IsValid Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::SafetyMargin$", Me.txtSafetyMargin.Text)
        Else
            ' An invalid value is only reported: the text stays in the box and the previous
            ' profile value is kept.
            MsgBox("Safety Margin value not valid", MsgBoxStyle.Exclamation, Globals.gvMsgBoxTitle)
        End If

    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so a switch raises it twice; each call reads rbCalcInstant
    ''' rather than the sender, so once both calls have run the stored value matches the final
    ''' state.
    ''' </summary>
    Private Sub rbCalcDuration_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCalcInstant.CheckedChanged, rbCalcDuration.CheckedChanged

        Dim ProfileString As String = "Duration"
        If Me.rbCalcInstant.Checked Then ProfileString = "Instant"

        sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::GraphCalculation$", ProfileString)

    End Sub
    ''' <summary>
    ''' Stored as Yes or No; the Load handler compares the upper-cased value with YES.
    ''' </summary>
    Private Sub chkCreateOverlays_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCreateOverlays.CheckedChanged

        If Me.chkCreateOverlays.Checked Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::CreateOverlay$", "Yes")
        Else
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::CreateOverlay$", "No")
        End If

    End Sub
    
	''' <summary>
	''' Decodes the selected label from its first four upper-cased characters, as getGranularity
	''' does, into minutes: "10 minutes" gives "10 M" and stores "10". An unmatched label keeps the
	''' default "60".
	''' </summary>
	Private Sub cbGranularity_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbGranularity.SelectedValueChanged

        Dim strGran As String = "60"
        Dim sel As String = UCase(Strings.Left(Me.cbGranularity.SelectedItem.ToString, 4))
        Select Case sel
            Case "1 MI"
                strGran = "1"
            Case "5 MI"
                strGran = "5"
            Case "10 M"
                strGran = "10"
            Case "15 M"
                strGran = "15"
            Case "20 M"
                strGran = "20"
            Case "30 M"
                strGran = "30"
            Case "1 HO"
                strGran = "60"
        End Select

        sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::Granularity$", strGran)

	End Sub

    ''' <summary>
    ''' Turns the output workbook path into a suffix for the table name built in doUnitUtilisation:
    ''' the file name without folder and extension, with every non-word character made an underscore
    ''' and leading or trailing underscores removed.
    ''' </summary>
    Private Function GetViewNameFromFileName(ByVal FileName As String) As String

        'strip path and extension from FileName to give a view name
        GetViewNameFromFileName = ""

        ' Case-insensitive; NAME captures everything after the last backslash up to a final
        ' ".xls". Example: "C:\Out\Unit util-2.xls" gives "Unit util-2", which the steps below
        ' turn into "Unit_util_2". A path ending in ".xlsx" or without a backslash does not match,
        ' leaving the name empty.
        Dim pat As String = "(?i).*\\(?<NAME>.+)\.xls$"

        Dim r As New System.Text.RegularExpressions.Regex(pat)
        Dim m As System.Text.RegularExpressions.Match = r.Match(FileName)
        If m.Success Then
            GetViewNameFromFileName = m.Groups("NAME").Value
        End If

        'replace all non-word characters with _
        GetViewNameFromFileName = System.Text.RegularExpressions.Regex.Replace(GetViewNameFromFileName, "\W", "_")
        'string repeated _ with one _
        GetViewNameFromFileName = System.Text.RegularExpressions.Regex.Replace(GetViewNameFromFileName, "__", "_")
        'remove leading _ (occuring as one or more)
        If System.Text.RegularExpressions.Regex.IsMatch(GetViewNameFromFileName, "^_+\w*") Then
            GetViewNameFromFileName = System.Text.RegularExpressions.Regex.Replace(GetViewNameFromFileName, "^_+", "")
        End If
        'remove trailing _ (occuring as one or more)
        If System.Text.RegularExpressions.Regex.IsMatch(GetViewNameFromFileName, "\w*_+$") Then
            GetViewNameFromFileName = System.Text.RegularExpressions.Regex.Replace(GetViewNameFromFileName, "_+$", "")
        End If

        ' An empty result, such as from a path that did not match, becomes "View" plus the current
        ' time, e.g. "View142530" at 14:25:30, so the table name is never just "uu".
        If GetViewNameFromFileName = "" Then
            GetViewNameFromFileName = "View" & Format(Now(), "HHmmss")
        End If

    End Function

    ''' <summary>
    ''' Weekday analysis: for each weekday and each time slot of the chosen granularity it counts
    ''' distinct vehicles in use on every matching calendar date, and writes mean, standard
    ''' deviation, bands, maximum and minimum to a day sheet. A composite sheet of formulas over the
    ''' seven days and one line chart per sheet follow. With CreateOverlay the callouts of every
    ''' slot are also copied into one overlay, tagged with their slot.
    ''' </summary>
    Private Sub UnitUtilisation(ByVal TableName As String, ByVal GranularityInMinutes As Integer, ByVal StartAndEndSame As Boolean, _
                                ByVal ExWb As Microsoft.Office.Interop.Excel.Workbook, ByVal SafetyMargin As Double, ByVal CreateOverlay As Boolean)

        'given a start time and end time, this function generates a seven-day extract of the callouts
        'that occurred, then does a one hour analysis of unit utilisation (by looking at how many times
        'each unit appears in the callout extract)

        Dim TempOverlay As Integer = -1 'serves as a record of temporary overlays created for theming

        ' Multiplier for the upper band: a margin of 10 gives 1.1, so a mean of 2 with SD 0.5
        ' gives (2 + 1) times 1.1 = 3.30 in column 4.
        Dim FiveDaySafetyMargin As Double = 1 + SafetyMargin / 100
        ' Slots per day by integer division: 60 gives 24, 15 gives 96, 1 gives 1440.
        ' GranularityInMinutes must be above 0; cmdCalculate_Click refuses 0 before reaching here.
        Dim NumberOfQueries As Integer = 1440 \ GranularityInMinutes
        Dim BreakAfter As Integer = 20
        Dim BreakCount As Integer = 0

        ' Every slot query reads this materialised copy of TableName; it is dropped at the end and
        ' on the under-resourcing abort below.
        Dim MaterialisedView As String = MaterialiseView(TableName, "")

        'Create a form to show our progress
        Dim PrgForm As New frmProcessing

        'Set the position on the form (optional)
        PrgForm.StartPosition = FormStartPosition.CenterScreen

        'Set the form caption (optional)
        PrgForm.Text = "Calculating unit utilisation..."

        'Display the form
        PrgForm.Show()

        PrgForm.prgBar.Minimum = 1
        ' Plans one progress step per 20 slots across the seven day sheets: 24 slots a day give 24
        ' times 7 \ 20 + 1 = 9 as the maximum; the check in the loop skips steps beyond it.
        PrgForm.prgBar.Maximum = ((NumberOfQueries * 7) \ BreakAfter) + 1
        PrgForm.prgBar.Value = 1

        Dim ExWsArray(8) As Microsoft.Office.Interop.Excel.Worksheet
        Dim CumulativeChart As Microsoft.Office.Interop.Excel.Worksheet = Nothing

        ' Added first, so the Title sheet becomes the first worksheet and the day sheets are
        ' chained after it; WriteUuTitlePage then records the settings of this run on it.
        ExWsArray(0) = CType(ExWb.Worksheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
        ExWsArray(0).Name = "Title"

        WriteUuTitlePage(ExWsArray(0), GranularityInMinutes, StartAndEndSame, SafetyMargin, CType(Me.cbTable.SelectedItem, String))

        ' A new workbook's default sheets are removed; if one of the names is absent the exception
        ' ends the deletions silently and any remaining default sheets stay.
        Try
            'remove unwanted worksheets
            ExWb.Worksheets("Sheet1").delete()
            ExWb.Worksheets("Sheet2").delete()
            ExWb.Worksheets("Sheet3").delete()
        Catch ex As Exception

        End Try

        ' With overlays on, the _bRedraw& value is set to 0 until the end, and an internal overlay
        ' is created under the number read from _nOverlay&; each slot's callouts are later copied
        ' into it.
        If CreateOverlay Then
            sisSetInt(Me.sis, 4, 0, "_bRedraw&", 0)
            TempOverlay = sisGetInt(Me.sis, 4, 0, "_nOverlay&")
            sisCreateInternalOverlay(Me.sis, "UU data for theming", CShort(TempOverlay))
        End If

        Dim ws As Microsoft.Office.Interop.Excel.Worksheet

        ' Indexes 0 and 8 repeat Saturday and Sunday so that RowCount - 1 and RowCount + 1 give
        ' the previous and next day without wrapping: before Sunday (1) comes index 0, Saturday;
        ' after Saturday (7) comes index 8, Sunday. Indexes 1 to 7 run Sunday to Saturday, the
        ' same numbering Weekday gives in GetDaysCount.
        Dim DayNames() As String = {"Saturday", "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"}

        ' After the call DaysCount(0) holds the length of the date range in days and DaysCount(1)
        ' to DaysCount(7) how many Sundays to Saturdays it contains; these are the sample sizes
        ' for the statistics.
        Dim DaysCount(7) As Integer
        GetDaysCount(DaysCount)

        Dim NumCalloutsQueries As Long = 0 'this is incremented by one every time we query IncidentApplianceAssociation

        ' The shared connection is created on first use and opened only when closed; the same
        ' steps recur in UnitUtilisationByStation and GetListOfBasesSupplyingAppliances.
        If Not (Globals.gvAccessCn Is Nothing) Then
        Else
            Globals.gvAccessCn = New System.Data.OleDb.OleDbConnection
        End If
        If (Globals.gvAccessCn.State = ConnectionState.Closed) Then
            Globals.gvAccessCn.ConnectionString = AccessConString
            Globals.gvAccessCn.Open()
        End If

        ' Running count of slots across all days, written to each copied overlay item as
        ' TimeSlotNumber&; Sunday 00:00 gets 1.
        Dim ViewNumber As Integer = 0

        ' Rows 1 to 7 are the weekdays Sunday to Saturday and row 8 is the composite sheet, which
        ' holds only formulas.
        For RowCount As Integer = 1 To 8

            ' Each new sheet goes straight after the previous data sheet, so the workbook ends up
            ' as Title, Sunday to Saturday, Composite, then the chart sheets, which are always
            ' placed after the last chart.
            ExWsArray(RowCount) = CType(ExWb.Worksheets.Add(After:=ExWsArray(RowCount - 1)), Microsoft.Office.Interop.Excel.Worksheet)
            If RowCount < 8 Then
                ExWsArray(RowCount).Name = DayNames(RowCount)
                PrgForm.lblProg.Text = DayNames(RowCount)
            Else
                ExWsArray(RowCount).Name = "Composite"
                PrgForm.lblProg.Text = "Composite"
            End If

            System.Windows.Forms.Application.DoEvents()

            ExWsArray(RowCount).Cells(1, 1) = "Time"
            ExWsArray(RowCount).Cells(1, 2) = "Average"
            ExWsArray(RowCount).Cells(1, 3) = "Standard Deviation"
            ' The column 4 heading mentions SM only when a positive margin is in use, matching the
            ' values written further down.
            If SafetyMargin > 0 Then
                ExWsArray(RowCount).Cells(1, 4) = "Av + 2SD + SM"
            Else
                ExWsArray(RowCount).Cells(1, 4) = "Av + 2SD"
            End If
            ExWsArray(RowCount).Cells(1, 5) = "Av - 2SD"
            ExWsArray(RowCount).Cells(1, 6) = "Maximum"
            ExWsArray(RowCount).Cells(1, 7) = "Minimum"

            ' One spreadsheet row per slot, starting at row 2 below the headings.
            For IncrementCount As Integer = 0 To NumberOfQueries - 1
                ' Slot start as a fraction of a day: with 15-minute slots, IncrementCount 4 gives
                ' 60 / 1440 = 0.0417, i.e. 01:00.
                Dim DayTimeAsOle As Double = (IncrementCount * GranularityInMinutes) / 1440
                If RowCount < 8 Then

                    'clear the VehicleCounts array
                    Dim VehicleCounts(DaysCount(RowCount)) As Integer
                    ' The array has DaysCount + 1 elements, one per calendar date of this weekday
                    ' in the range plus a spare; a weekday absent from the range gives a single
                    ' element and no loop passes.
                    For i As Integer = 0 To DaysCount(RowCount) - 1
                        VehicleCounts(i) = 0
                    Next i

                    ' Starts at -1 so the first row read always moves it to 0, since any real date
                    ' is more than 3 days away from PreviousAssociation 0.
                    Dim VehicleArrayCounter As Integer = -1
                    Dim PreviousAssociation As Long = 0

                    Dim StartAsString As String = Format(Date.FromOADate(DayTimeAsOle), "HH:mm:ss")
                    ' The slot ends one second before the next starts: for 60-minute slots
                    ' starting 00:00 this is 00:59:59. In instant mode the end equals the start,
                    ' so the slot is a single moment.
                    Dim EndAsString As String = Format(Date.FromOADate(DayTimeAsOle + (GranularityInMinutes / 1440) - (1 / 86400)), "HH:mm:ss")
                    If StartAndEndSame Then EndAsString = StartAsString

                    ' Name for the temporary view made only when overlays are requested;
                    ' GetViewNumber is still called for every slot.
                    Dim ViewName As String = "uuView" & GetViewNumber()

                    Dim sWhere As New System.Text.StringBuilder
                    ' Only vehicle and assignment date are needed for counting; DISTINCT removes
                    ' repeated rows of the same vehicle assignment.
                    Dim sSQL As String = "SELECT DISTINCT VehicleId, AssignedDate FROM " & MaterialisedView
                    Dim ViewSQL As New System.Text.StringBuilder
                    ViewSQL.Append("SELECT ")
                    ViewSQL.Append(MaterialisedView)
                    ViewSQL.Append(".*, tblIncidents.Easting, tblIncidents.Northing FROM ")
                    ViewSQL.Append(MaterialisedView)
                    ViewSQL.Append(" INNER JOIN tblIncidents ON ")
                    ViewSQL.Append(MaterialisedView)
                    ViewSQL.Append(".IncidentNo = tblIncidents.IncidentNo ")

                    ' Five alternatives decide whether a callout overlaps the slot on this
                    ' weekday: assigned inside it, released inside it, assigned at or before its
                    ' start and released after its end on the same day, assigned on the previous
                    ' weekday and released today after the slot, or assigned today before the slot
                    ' and released on the next weekday.
                    sWhere.Append(" WHERE ((AssignedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount))
                    sWhere.Append("') AND (AssignedTime>=#")
                    sWhere.Append(StartAsString)
                    sWhere.Append("# And AssignedTime<=#")
                    sWhere.Append(EndAsString)
                    sWhere.Append("#))")
                    sWhere.Append(" OR ((ReleasedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount))
                    sWhere.Append("') AND (ReleasedTime>=#")
                    sWhere.Append(StartAsString)
                    sWhere.Append("# And ReleasedTime<=#")
                    sWhere.Append(EndAsString)
                    sWhere.Append("#))")
                    ' Covers callouts spanning the whole slot within one day; neither end falls
                    ' inside the slot, so the first two tests miss them.
                    sWhere.Append(" OR ((AssignedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount))
                    sWhere.Append("') AND (AssignedTime<=#")
                    sWhere.Append(StartAsString)
                    sWhere.Append("#) AND (ReleasedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount))
                    sWhere.Append("') AND (ReleasedTime>#")
                    sWhere.Append(EndAsString)
                    sWhere.Append("#))")
                    ' AssignedTime<=23:59:59 accepts any time, so this matches every callout that
                    ' started on the previous weekday and ends today after the slot.
                    sWhere.Append(" OR ((AssignedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount - 1))
                    sWhere.Append("') AND (AssignedTime<=#23:59:59#) AND (ReleasedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount))
                    sWhere.Append("') AND (ReleasedTime>#")
                    sWhere.Append(EndAsString)
                    sWhere.Append("#))")
                    ' ReleasedTime>=00:00:00 likewise accepts any time, so every callout assigned
                    ' today before the slot and released on the following weekday counts.
                    sWhere.Append(" OR ((AssignedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount))
                    sWhere.Append("') AND (AssignedTime<#")
                    sWhere.Append(StartAsString)
                    sWhere.Append("#) AND (ReleasedDayOfWeek='")
                    sWhere.Append(DayNames(RowCount + 1))
                    sWhere.Append("') AND (ReleasedTime>=#0:0:0#))")
                    ' Ordering by date keeps all rows of one calendar date together, which the
                    ' grouping in the read loop below depends on.
                    sWhere.Append(" ORDER BY AssignedDate")

                    ' Overlay path: the slot's callouts joined to incident coordinates become a
                    ' view, are loaded as a temporary points overlay, copied into the overlay
                    ' created earlier and tagged with day and start time; the temporary overlay
                    ' and the view table are removed again before counting.
                    If CreateOverlay Then
                        CreateViewOfQuery(ViewName, ViewSQL.ToString & sWhere.ToString)
                        Dim ViewOverlay As Integer = LoadViewPointsOverlay(Me.sis, ViewName, "Temporary", False)
                        sisCreateListFromOverlay(Me.sis, ViewOverlay, "ItemsToCopy")
                        sisSetInt(Me.sis, 4, 0, "_nDefaultOverlay&", TempOverlay)
                        sisCopyListItems(Me.sis, "ItemsToCopy")
                        sisSetListStr(Me.sis, "ItemsToCopy", "TimeSlot$", DayNames(RowCount) & " - " & StartAsString)
                        sisSetListStr(Me.sis, "ItemsToCopy", "TimeSlotDay$", DayNames(RowCount))
                        sisSetListStr(Me.sis, "ItemsToCopy", "TimeSlotTime$", StartAsString)
                        ViewNumber = ViewNumber + 1
                        sisSetListInt(Me.sis, "ItemsToCopy", "TimeSlotNumber&", ViewNumber)
                        sisEmptyList(Me.sis, "ItemsToCopy")
                        sisRemoveOverlay(Me.sis, ViewOverlay)
                        Globals.ExecuteSql("DROP TABLE " & ViewName, False, 0)
                    End If

                    Dim reader As System.Data.OleDb.OleDbDataReader
                    Dim AccessCmd As System.Data.OleDb.OleDbCommand

                    Try
                        ' The same WHERE text used for the view is joined to the counting SELECT,
                        ' so the overlay and the counts see the same callouts.
                        AccessCmd = New System.Data.OleDb.OleDbCommand(sSQL & sWhere.ToString, Globals.gvAccessCn)
                        reader = AccessCmd.ExecuteReader()
                        NumCalloutsQueries += 1
                    Catch ex As Exception
                        MsgBox("Error executing SQL: " & sWhere.ToString & vbCrLf & ex.Message, MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                        ' A failed query ends the whole analysis here; sheets already written stay
                        ' in the workbook, which the caller still saves.
                        Exit Sub
                    End Try

                    Dim AppliancesProcessed As Integer = 0
                    Dim ArrAssociationDates As New ArrayList

                    ' Rows arrive in assignment date order; each run of rows whose dates lie
                    ' within 3 days of the run's first date is treated as one calendar date and
                    ' fills one VehicleCounts element.
                    Do While reader.Read
                        Dim vehicleId As String = reader(0)
                        Dim assignedDateTime As Date = reader(1)

                        AppliancesProcessed = AppliancesProcessed + 1 'so we can test whether any incidents have been handled or not

                        ' Assigning the OLE date to a Long rounds it to a whole day number, so
                        ' times within a day mostly share a value: 45000.3 and 45000.4 both give
                        ' 45000 and land in the same element.
                        Dim ThisAssociation As Long = assignedDateTime.ToOADate
                        ' A new element starts only when the rounded date differs by more than 3
                        ' from the current run's first date; the list of vehicles already counted
                        ' is cleared then, so each vehicle counts once per element.
                        If Math.Abs(ThisAssociation - PreviousAssociation) > 3 Then
                            'different unit dispatched at a different time - a new array element has to be filled
                            VehicleArrayCounter = VehicleArrayCounter + 1
                            PreviousAssociation = ThisAssociation
                            'new total callout so clear the association dates
                            ArrAssociationDates.Clear()
                        End If

                        'get the position in the VehicleCounts array for the base
                        'add 1 to that element, so can calculate average at end
                        If Not Globals.IsInArrayList(ArrAssociationDates, vehicleId) Then
                            ' More distinct date runs than DaysCount allows push the index past
                            ' the array; the exception is reported as under resourcing, then the
                            ' progress form, reader, _bRedraw& value and materialised table are
                            ' cleaned up and the analysis stops.
                            Try
                                VehicleCounts(VehicleArrayCounter) += 1
                            Catch ex As Exception
                                Dim strMessage As New System.Text.StringBuilder
                                strMessage.Append("WARNING!")
                                strMessage.Append(vbCrLf)
                                strMessage.Append("Under resourcing in the model has resulted in responses to callouts being severely delayed")
                                strMessage.Append(vbCrLf)
                                strMessage.Append("The analysis cannot be completed")
                                MsgBox(strMessage.ToString, MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                                PrgForm.Close()
                                PrgForm = Nothing
                                reader.Close()
                                sisSetInt(Me.sis, 4, 0, "_bRedraw&", -1)
                                Globals.ExecuteSql("DROP TABLE " & MaterialisedView, False, 0)
                                Exit Sub
                            End Try
                            ArrAssociationDates.Add(vehicleId)
                        End If
                    Loop
                    reader.Close()

                    'for the hour being analysed, calculate the average, avergae+2sd and average-2sd
                    Dim AverageValue As Double
                    Dim SdValue As Double
                    Dim EMinValue As Integer
                    Dim EMaxValue As Integer

                    ' Mean and sample SD over DaysCount(RowCount) elements, so dates without any
                    ' callout in the slot count as zeros; maximum and minimum come from the same
                    ' elements.
                    CalcSdMMM(VehicleCounts, DaysCount(RowCount), AverageValue, SdValue, EMinValue, EMaxValue)

                    ' Row IncrementCount + 2 keeps row 1 for headings; each slot is labelled with
                    ' its start time as HH:mm.
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 1) = Format(Date.FromOADate(DayTimeAsOle), "HH:mm")
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 2) = Format(AverageValue, "##.00")
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 3) = Format(SdValue, "##.00")
                    If SafetyMargin > 0 Then
                        ' The upper band is mean plus 2 SD, scaled by the margin multiplier only
                        ' when a margin above 0 is set. The lower band never gets the margin.
                        ExWsArray(RowCount).Cells(IncrementCount + 2, 4) = Format((AverageValue + (2 * SdValue)) * FiveDaySafetyMargin, "##.00")
                    Else
                        ExWsArray(RowCount).Cells(IncrementCount + 2, 4) = Format(AverageValue + (2 * SdValue), "##.00")
                    End If
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 5) = Format(AverageValue - (2 * SdValue), "##.00")
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 6) = EMaxValue
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 7) = EMinValue

                Else
                    'write average formulae to spreadsheet
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 1) = Format(Date.FromOADate(DayTimeAsOle), "HH:mm")
                    ' Composite cells hold formulas over the same cell on the Sunday to Saturday
                    ' sheets, built by MakeRangeSum: averages for columns 2 to 5, MAX for column 6
                    ' and MIN for column 7.
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 2) = MakeRangeSum("AVERAGE", IncrementCount + 2, 2)
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 3) = MakeRangeSum("AVERAGE", IncrementCount + 2, 3)
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 4) = MakeRangeSum("AVERAGE", IncrementCount + 2, 4)
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 5) = MakeRangeSum("AVERAGE", IncrementCount + 2, 5)
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 6) = MakeRangeSum("MAX", IncrementCount + 2, 6)
                    ExWsArray(RowCount).Cells(IncrementCount + 2, 7) = MakeRangeSum("MIN", IncrementCount + 2, 7)
                End If
                ' BreakCount runs on across the slots of all sheets, composite included, and is
                ' reset every 20; that is the only point inside the slot loop where Cancel is
                ' checked.
                BreakCount = BreakCount + 1
                If BreakCount = BreakAfter Then
                    If PrgForm.prgBar.Value < PrgForm.prgBar.Maximum Then
                        PrgForm.prgBar.Value = PrgForm.prgBar.Value + 1
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    BreakCount = 0
                    System.Windows.Forms.Application.DoEvents()
                    If PrgForm.CancelClicked Then Exit For
                End If
            Next IncrementCount
            ' Leaving the slot loop on Cancel also leaves the sheet loop, so no chart is made for
            ' the interrupted sheet and the later sheets are not created.
            If PrgForm.CancelClicked Then Exit For

            'Initially I created the chart at the very end of the spreadsheet, but if you added sheets
            'after that sheet we'd lose the position of the chart, since it's relative to the final
            'column on that sheet.  I worked around this by making every chart sheet we create the final
            'sheet of the workbook.

            'if we are at the beginning, put it after the worksheet we just created...

            If IsNothing(CumulativeChart) Then
                ' The first chart goes right after the sheet just filled; each later chart follows
                ' the previous chart, which keeps all chart sheets at the end in creation order.
                ws = CType(ExWb.Worksheets.Add(after:=ExWsArray(RowCount)), Microsoft.Office.Interop.Excel.Worksheet)
            Else
                ws = CType(ExWb.Worksheets.Add(after:=CumulativeChart), Microsoft.Office.Interop.Excel.Worksheet)
            End If
            CumulativeChart = ws

            If RowCount < 8 Then
                ws.Name = DayNames(RowCount) & " Chart"
            Else
                ws.Name = "Composite Chart"
            End If

            ' The chart object sits at 50, 50 with a size of 800 by 400 on its own sheet.
            Dim ActiveChart As Microsoft.Office.Interop.Excel.Chart = CType(ws.ChartObjects, Microsoft.Office.Interop.Excel.ChartObjects).Add(50, 50, 800, 400).Chart
            With ActiveChart
                Dim Source As Microsoft.Office.Interop.Excel.Range
                ' Three column blocks of the data sheet: A to B (time and mean), D (upper band)
                ' and F (maximum). With 24 slots this is "$A$1:$B$25,$D$1:$D$25,$F$1:$F$25".
                Dim strSourceData As String = "$A$1:$B$" & (NumberOfQueries + 1) & ",$D$1:$D$" & (NumberOfQueries + 1) & ",$F$1:$F$" & (NumberOfQueries + 1)
                Try
                    Source = ExWsArray(RowCount).Range(strSourceData)
                    .SetSourceData(Source)
                    .PlotBy = Microsoft.Office.Interop.Excel.XlRowCol.xlColumns
                    .ApplyDataLabels(Microsoft.Office.Interop.Excel.XlDataLabelsType.xlDataLabelsShowNone)
                    .HasLegend = True
                    .Legend.Position = Microsoft.Office.Interop.Excel.XlLegendPosition.xlLegendPositionRight
                    .ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlLine
                    .HasTitle = True
                    If RowCount < 8 Then
                        .ChartTitle.Text = "Unit Utilisation: " & DayNames(RowCount)
                    Else
                        .ChartTitle.Text = "Unit Utilisation: Composite"
                    End If
                    WriteChartAxesTitles(ActiveChart, "Time", "Units")
                Catch ex As Exception
                    ' A chart error is reported and the loop goes on with the next sheet.
                    MsgBox("Error creating chart:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                End Try
            End With
        Next RowCount

        ' Fills the bar before closing, whatever step count was reached.
        PrgForm.prgBar.Value = PrgForm.prgBar.Maximum
        System.Windows.Forms.Application.DoEvents()
        'Close it when finished
        PrgForm.Close()
        PrgForm = Nothing

        ' Sets the _bRedraw& value back to -1; this happens even when no overlay was requested.
        sisSetInt(Me.sis, 4, 0, "_bRedraw&", -1)

        ' Removes the materialised copy made at the start.
        Globals.ExecuteSql("DROP TABLE " & MaterialisedView, False, 0)

    End Sub

    ''' <summary>
    ''' Station analysis: for each weekday and hour it finds, per base, the largest number of
    ''' distinct vehicles in use on any single date, writes it into a base-by-hour grid coloured by
    ''' that count, and can comment each cell with the callsigns and vehicle classes seen. The
    ''' composite sheet holds the maximum over the seven day sheets and their merged comments.
    ''' </summary>
    Private Sub UnitUtilisationByStation(ByVal TableName As String, ByVal RSTable As String, ByVal ExWb As Microsoft.Office.Interop.Excel.Workbook, ByVal includeVehicleInfo As Boolean)

        Dim al As New ArrayList
        Dim alNames As New ArrayList

        'get the base ids (al) and names (alNames) to be output as appliances
        GetListOfBasesSupplyingAppliances(TableName, RSTable, al, alNames)

        'loop through 24 hours calculating max use of each appliance in the arraylist
        Dim BreakAfter As Integer = 24
        Dim BreakCount As Integer = 0

        ' Cache for getApplianceClass: vehicle ids and their classes at matching positions, kept
        ' for the whole run so each vehicle is queried at most once when found.
        Dim CallSignClass As New List(Of String)
        Dim CallSignClassList As New List(Of String)

        ' Every hourly query reads this materialised copy of TableName, which is dropped at the
        ' end.
        Dim MaterialisedView As String = MaterialiseView(TableName, "")

        'Create a form to show our progress
        Dim PrgForm As New frmProcessing

        'Set the position on the form (optional)
        PrgForm.StartPosition = FormStartPosition.CenterScreen

        'Set the form caption (optional)
        PrgForm.Text = "Calculating unit utilisation..."

        'Display the form
        PrgForm.Show()

        ' Two progress steps per sheet, at hours 0 and 12, over eight sheets give the maximum of
        ' 16.
        PrgForm.prgBar.Minimum = 0
        PrgForm.prgBar.Maximum = 16
        PrgForm.prgBar.Value = 0
        System.Windows.Forms.Application.DoEvents()

        Dim ExWsArray(8) As Microsoft.Office.Interop.Excel.Worksheet

        ' The Title sheet is first; once the default sheets are removed, the day sheets become
        ' worksheets 2 to 8 and Composite 9, the positions CalcRangeMax and CompositeComment read.
        ExWsArray(0) = CType(ExWb.Worksheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
        ExWsArray(0).Name = "Title"

        ' The selected table name is passed as modelName, so it appears on the Title sheet; no
        ' date of interest is given.
        WriteTitlePage(Me.sis, ExWsArray(0), "Unit Utilisation Analysis By Station", CType(Me.cbTable.SelectedItem, String))

        Try
            'remove unwanted worksheets
            ExWb.Worksheets("Sheet1").delete()
            ExWb.Worksheets("Sheet2").delete()
            ExWb.Worksheets("Sheet3").delete()
        Catch ex As Exception

        End Try

        Dim i As Integer

        Dim DayNames() As String = {"Saturday", "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"}

        Dim DaysCount(7) As Integer
        GetDaysCount(DaysCount)

        Dim NumCalloutsQueries As Long = 0 'this is incremented by one every time we query IncidentApplianceAssociation

        If Not (Globals.gvAccessCn Is Nothing) Then
        Else
            Globals.gvAccessCn = New System.Data.OleDb.OleDbConnection
        End If
        If (Globals.gvAccessCn.State = ConnectionState.Closed) Then
            Globals.gvAccessCn.ConnectionString = AccessConString
            Globals.gvAccessCn.Open()
        End If

        Dim RowCount As Integer

        For RowCount = 1 To 8

            ' The base list does not change between sheets; every sheet has one column per base
            ' from column 2, in the order returned by GetListOfBasesSupplyingAppliances.
            Dim NumAptsImported As Integer = al.Count

            Dim SummaryArray(NumAptsImported) As Integer

            ExWsArray(RowCount) = CType(ExWb.Worksheets.Add(after:=ExWsArray(RowCount - 1)), Microsoft.Office.Interop.Excel.Worksheet)
            If RowCount < 8 Then
                ExWsArray(RowCount).Name = DayNames(RowCount)
                PrgForm.lblProg.Text = DayNames(RowCount)
            Else
                ExWsArray(RowCount).Name = "Composite"
                PrgForm.lblProg.Text = "Composite"
            End If

            System.Windows.Forms.Application.DoEvents()

            Dim DaysCountDone As Integer = 0

            'output row titles
            Dim RowOffset As Integer = 1
            ' With OutputStationNames an extra first row of base names, rotated upward, is
            ' written; alNames holds only the non-null names, so it can be shorter than al.
            If ExcelFormatting.OutputStationNames Then
                Dim ColNum As Integer = 2
                For Each BaseName As String In alNames
                    ExWsArray(RowCount).Cells(RowOffset, ColNum) = BaseName
                    ExWsArray(RowCount).Cells(RowOffset, ColNum).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    ExWsArray(RowCount).Cells(RowOffset, ColNum).orientation = Excel.XlOrientation.xlUpward
                    ColNum = ColNum + 1
                Next
                RowOffset = RowOffset + 1
            End If
            ' The header row holds "Hour" and the base ids shaded with ChartColourIndexHeading; it
            ' is row 1, or row 2 when the names row is present.
            ExWsArray(RowCount).Cells(RowOffset, 1) = "Hour"
            Dim ColNum2 As Integer = 2
            For Each BaseID As String In al
                ExWsArray(RowCount).Cells(RowOffset, ColNum2) = BaseID
                ExWsArray(RowCount).Cells(RowOffset, ColNum2).interior.colorindex = ExcelFormatting.ChartColourIndexHeading
                If ExcelFormatting.RotateStationIds Then
                    ExWsArray(RowCount).Cells(RowOffset, ColNum2).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    ExWsArray(RowCount).Cells(RowOffset, ColNum2).orientation = Excel.XlOrientation.xlUpward
                Else
                    ExWsArray(RowCount).Cells(RowOffset, ColNum2).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                End If
                ColNum2 = ColNum2 + 1
            Next
            RowOffset = RowOffset + 1

            ' Hour h goes to row h + RowOffset: hour 0 is row 2, or row 3 with the names row.
            For HourCount As Integer = 0 To 23
                If (HourCount = 0) Or (HourCount = 12) Then
                    If (PrgForm.prgBar.Value < PrgForm.prgBar.Maximum) Then
                        PrgForm.prgBar.Value = PrgForm.prgBar.Value + 1
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
                ' Slots here are always one hour and always duration-based; the form's granularity
                ' and instant choice do not apply.
                Dim DayTimeAsOle As Double = HourCount / 24
                If RowCount < 8 Then

                    'clear the vehicle counts array
                    Dim VehicleCounts(DaysCount(RowCount), NumAptsImported) As Integer
                    ' Rows are calendar dates of this weekday plus a spare and columns are bases
                    ' plus a spare; every element is zeroed before the hour's query.
                    For l As Integer = 0 To DaysCount(RowCount) - 1
                        For m As Integer = 0 To NumAptsImported - 1
                            VehicleCounts(l, m) = 0
                        Next m
                    Next l

                    Dim VehicleArrayCounter As Integer = -1
                    Dim PreviousAssociation As Long = 0

                    Dim StartAsString As String = Format(Date.FromOADate(DayTimeAsOle), "HH:mm:ss")
                    ' The hour ends one second before the next starts, e.g. 13:59:59 for hour 13.
                    Dim EndAsString As String = Format(Date.FromOADate(DayTimeAsOle + (60 / 1440) - (1 / 86400)), "HH:mm:ss")

                    Dim sSQL As New System.Text.StringBuilder
                    sSQL.Append("SELECT DISTINCT ")
                    sSQL.Append(MaterialisedView)
                    sSQL.Append(".VehicleId, ")
                    sSQL.Append(MaterialisedView)
                    sSQL.Append(".AssignedDate, ")
                    ' Without a resource table the base comes from tblBases through
                    ' tblApplianceBaseAssociation; with one, its BaseId is read directly from the
                    ' resource table joined on VehicleId.
                    If RSTable = "" Then
                        sSQL.Append("tblBases")
                    Else
                        sSQL.Append(RSTable)
                    End If
                    sSQL.Append(".BaseId FROM (")
                    sSQL.Append(MaterialisedView)
                    sSQL.Append(" INNER JOIN ")
                    If RSTable = "" Then
                        sSQL.Append("tblApplianceBaseAssociation ON ")
                        sSQL.Append(MaterialisedView)
                        sSQL.Append(".VehicleId = tblApplianceBaseAssociation.VehicleId) INNER JOIN tblBases ON tblApplianceBaseAssociation.BaseId = tblBases.BaseId")
                    Else
                        sSQL.Append(RSTable)
                        sSQL.Append(" ON ")
                        sSQL.Append(MaterialisedView)
                        sSQL.Append(".VehicleId = ")
                        sSQL.Append(RSTable)
                        sSQL.Append(".VehicleId)")
                    End If
                    ' Same five overlap conditions as in UnitUtilisation, applied to the one-hour
                    ' bounds.
                    sSQL.Append(" WHERE ((AssignedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount))
                    sSQL.Append("') AND (AssignedTime>=#")
                    sSQL.Append(StartAsString)
                    sSQL.Append("# And AssignedTime<=#")
                    sSQL.Append(EndAsString)
                    sSQL.Append("#))")
                    sSQL.Append(" OR ((ReleasedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount))
                    sSQL.Append("') AND (ReleasedTime>=#")
                    sSQL.Append(StartAsString)
                    sSQL.Append("# And ReleasedTime<=#")
                    sSQL.Append(EndAsString)
                    sSQL.Append("#))")
                    sSQL.Append(" OR ((AssignedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount))
                    sSQL.Append("') AND (AssignedTime<=#")
                    sSQL.Append(StartAsString)
                    sSQL.Append("#) AND (ReleasedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount))
                    sSQL.Append("') AND (ReleasedTime>#")
                    sSQL.Append(EndAsString)
                    sSQL.Append("#))")
                    sSQL.Append(" OR ((AssignedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount - 1))
                    sSQL.Append("') AND (AssignedTime<=#23:59:59#) AND (ReleasedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount))
                    sSQL.Append("') AND (ReleasedTime>#")
                    sSQL.Append(EndAsString)
                    sSQL.Append("#))")
                    sSQL.Append(" OR ((AssignedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount))
                    sSQL.Append("') AND (AssignedTime<#")
                    sSQL.Append(StartAsString)
                    sSQL.Append("#) AND (ReleasedDayOfWeek='")
                    sSQL.Append(DayNames(RowCount + 1))
                    sSQL.Append("') AND (ReleasedTime>=#0:0:0#))")
                    ' Ordering by date, then base, keeps each date's rows together for the run
                    ' detection below.
                    sSQL.Append(" ORDER BY AssignedDate, ")
                    If RSTable = "" Then
                        sSQL.Append("tblBases")
                    Else
                        sSQL.Append(RSTable)
                    End If
                    sSQL.Append(".BaseId")

                    Dim reader As System.Data.OleDb.OleDbDataReader
                    Dim AccessCmd As System.Data.OleDb.OleDbCommand

                    Try
                        AccessCmd = New System.Data.OleDb.OleDbCommand(sSQL.ToString, Globals.gvAccessCn)
                        reader = AccessCmd.ExecuteReader()
                        NumCalloutsQueries = NumCalloutsQueries + 1
                    Catch ex As Exception
                        MsgBox("Error executing SQL: " & sSQL.ToString & vbCrLf & ex.Message, MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
                        Exit Sub
                    End Try

                    Dim CallsignsThisHour As New List(Of String)
                    Dim AppliancesProcessed As Integer = 0
                    Dim ArrAssociationDates As New ArrayList

                    Do While reader.Read
                        Dim vehicleId As String = reader(0)
                        Dim assignedDateTime As Date = reader(1)
                        Dim BaseId As String = reader(2)

                        AppliancesProcessed = AppliancesProcessed + 1 'so we can test whether any incidents have been handled or not

                        Dim ThisAssociation As Long = assignedDateTime.ToOADate
                        ' Same date-run grouping as in UnitUtilisation: a new date row starts when
                        ' the rounded assignment date is more than 3 away from the run's first
                        ' date, and the per-date list of counted keys is cleared.
                        If Math.Abs(ThisAssociation - PreviousAssociation) > 3 Then
                            'different unit dispatched at a different time - a new array element has to be filled
                            VehicleArrayCounter = VehicleArrayCounter + 1
                            PreviousAssociation = ThisAssociation
                            'new total callout so clear the association dates
                            ArrAssociationDates.Clear()
                        End If

                        ' The key is vehicle id plus base id, so a vehicle counts once per base
                        ' per date; GetIndexOfStringInArrayList finds the base's column and gives
                        ' -1 when the base is not in al.
                        If Not Globals.IsInArrayList(ArrAssociationDates, (vehicleId & BaseId)) Then 'so that each appliance is only counted once
                            'get the position in the VehicleCounts array for the base
                            Dim IndexOfBase As Integer = GetIndexOfStringInArrayList(al, BaseId)
                            'add 1 to that element, so can calculate average at end
                            VehicleCounts(VehicleArrayCounter, IndexOfBase) += 1

                            ArrAssociationDates.Add(vehicleId & BaseId)

                            ' "base, tab, vehicle" entries are collected once each across every
                            ' date for this hour, for the optional cell comments.
                            Dim CallsignClassData As String = String.Format("{0}{1}{2}", BaseId, vbTab, vehicleId)
                            If Not CallsignsThisHour.Contains(CallsignClassData) Then
                                CallsignsThisHour.Add(CallsignClassData)
                            End If

                        End If

                    Loop
                    reader.Close()
                    AccessCmd.Dispose()

                    ' The hour number goes into column 1 before the per-base values.
                    ExWsArray(RowCount).Cells(HourCount + RowOffset, 1) = HourCount

                    For NumBasesCounter As Integer = 0 To NumAptsImported - 1

                        'find highest number of appliances in the station being looked at for this hour
                        Dim MaxVal As Integer = 0

                        ' Maximum over the dates of this weekday; it stays 0 when no date had a
                        ' callout or DaysCount is 0.
                        For ViewCounter As Integer = 0 To DaysCount(RowCount) - 1
                            If VehicleCounts(ViewCounter, NumBasesCounter) > MaxVal Then
                                MaxVal = VehicleCounts(ViewCounter, NumBasesCounter)
                            End If
                        Next ViewCounter

                        ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2) = MaxVal

                        'change the colour of the appliance
                        Select Case MaxVal
                            ' Counts 1, 2 and 3 each get their own fill colour and anything higher
                            ' one more; 0 stays unfilled. The composite branch below applies the
                            ' same scheme.
                            Case 1
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndex1

                            Case 2
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndex2

                            Case 3
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndex3

                            Case 0
                                'do nothing

                            Case Else
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndexHigher

                        End Select

                        ' The comment lists, one per line, "callsign (class)" for every vehicle
                        ' seen at this base in this hour on any date; the class comes from
                        ' getApplianceClass and is "Unknown" when not found.
                        If includeVehicleInfo Then
                            Dim comment As New System.Text.StringBuilder
                            For Each s As String In CallsignsThisHour
                                ' Splitting on the tab gives the base id in element 0 and the
                                ' vehicle id in element 1, as built earlier in the read loop.
                                Dim ss() As String = s.Split({vbTab}, StringSplitOptions.None)
                                If ss(0) = al(NumBasesCounter) Then
                                    If comment.Length > 0 Then
                                        comment.Append(vbCrLf)
                                    End If
                                    Dim strClass As String = getApplianceClass(ss(1), RSTable, CallSignClass, CallSignClassList)
                                    comment.AppendFormat("{0} ({1})", ss(1), strClass)
                                End If
                            Next
                            If comment.Length > 0 Then
                                ' AddComment is called on a single-cell range; no comment is added
                                ' when no vehicle matched the base.
                                ExWsArray(RowCount).Range(ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2), ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2)).AddComment(comment.ToString)
                            End If
                        End If
                    Next

                Else

                    ' Composite rows read values already written on the day sheets, so this branch
                    ' relies on sheets 1 to 7 having finished with the same row and column layout.
                    ExWsArray(RowCount).Cells(HourCount + RowOffset, 1) = HourCount

                    For NumBasesCounter As Integer = 0 To NumAptsImported - 1

                        ' Example: a cell holding 1, 3, 0, 2, 0, 1, 0 across the seven day sheets
                        ' gets 3 and the third colour.
                        Dim maxval As Integer = CalcRangeMax(ExWb, HourCount + RowOffset, NumBasesCounter + 2)
                        ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2) = maxval

                        If includeVehicleInfo Then
                            ' Merges the day sheets' comments for the same cell, each vehicle
                            ' entry once; a blank result adds no comment.
                            Dim comment As String = CompositeComment(ExWb, HourCount + RowOffset, NumBasesCounter + 2)
                            If Not String.IsNullOrWhiteSpace(comment) Then
                                ExWsArray(RowCount).Range(ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2), ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2)).AddComment(comment)
                            End If
                        End If

                        'change the colour of the appliance
                        Select Case maxval
                            Case 0
                                'do nothing
                            Case 1
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndex1
                            Case 2
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndex2
                            Case 3
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndex3
                            Case Else
                                ExWsArray(RowCount).Cells(HourCount + RowOffset, NumBasesCounter + 2).interior.colorindex = ExcelFormatting.ChartColourIndexHigher
                        End Select

                    Next

                End If

            Next

            ' Widths are fitted from column A through the last base column, whose reference
            ' ExcelColRef gives for NumAptsImported + 1.
            Dim aa As String = ExcelColRef(NumAptsImported + 1)

            ExWsArray(RowCount).Range("A1", aa & "1").EntireColumn.AutoFit()

            ' Cancel is checked once per sheet, after its 24 hours are complete, so a started
            ' sheet is always finished.
            If PrgForm.CancelClicked Then Exit For

        Next RowCount

        PrgForm.prgBar.Value = PrgForm.prgBar.Maximum
        System.Windows.Forms.Application.DoEvents()
        'Close it when finished
        PrgForm.Close()
        PrgForm = Nothing

        ' Removes the materialised copy made at the start.
        Globals.ExecuteSql("DROP TABLE " & MaterialisedView, False, 0)

    End Sub

    ''' <summary>
    ''' Title page for the weekday analysis: heading, granularity wording, calculation mode, margin,
    ''' run date and time, the table, then the active filters from WriteFiltersToExcel; column A is
    ''' fitted down to the row that call returns.
    ''' </summary>
    Private Sub WriteUuTitlePage(ByVal ExWs As Microsoft.Office.Interop.Excel.Worksheet, ByVal Gran As Integer, _
                                 ByVal StartAndEndSame As Boolean, ByVal SafetyMargin As Double, Optional ByVal modelName As String = "")

        Dim iFlatArrayTotal As Integer = 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Unit Utilisation Analysis"

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Granularity:"
        Dim strGran As String = ""
        ' 60 reads "1 hour", 1 reads "1 minute" and any other value "N minutes", e.g. "15
        ' minutes"; the same text is reused in the duration description.
        Select Case Gran
            Case 60
                strGran = "1 hour"
            Case 1
                strGran = "1 minute"
            Case Else
                strGran = Gran & " minutes"
        End Select
        ExWs.Cells(iFlatArrayTotal, 2) = strGran

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Calculation:"
        ' Instant mode describes the value at one moment; duration mode describes the whole slot
        ' starting at the given time.
        If StartAndEndSame Then
            ExWs.Cells(iFlatArrayTotal, 2) = "Instant-based, e.g. the values for 00:00 reflect appliance usage at the precise moment of 00:00"
        Else
            ExWs.Cells(iFlatArrayTotal, 2) = "Duration-based, e.g. the values for 00:00 reflect appliance usage for the " & strGran & " starting at 00:00"
        End If

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Safety Margin:"
        If SafetyMargin > 0 Then
            ExWs.Cells(iFlatArrayTotal, 2) = "A safety margin of " & Format(SafetyMargin, "##.00") & "% has been added to the 'AV + 2SD' column"
        Else
            ExWs.Cells(iFlatArrayTotal, 2) = "No safety margin has been applied"
        End If

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Date:"
        ExWs.Cells(iFlatArrayTotal, 2) = FormatDateTime(Now(), DateFormat.LongDate)
        ExWs.Cells(iFlatArrayTotal, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Time:"
        ExWs.Cells(iFlatArrayTotal, 2) = FormatDateTime(Now(), DateFormat.LongTime)
        ExWs.Cells(iFlatArrayTotal, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

        ' The table row is two rows below Time, at row 8, and the filters start at row 10, or at
        ' row 8 when no table is named. A name starting with HISTORIC is shown as "Historic data",
        ' any other as its tblMO_ table.
        If modelName <> "" Then
            iFlatArrayTotal = iFlatArrayTotal + 2
            ExWs.Cells(iFlatArrayTotal, 1) = "Table:"
            If modelName.ToUpper.StartsWith("HISTORIC") Then
                ExWs.Cells(iFlatArrayTotal, 2) = "Historic data"
            Else
                ExWs.Cells(iFlatArrayTotal, 2) = "tblMO_" & modelName
            End If
        End If

        iFlatArrayTotal = iFlatArrayTotal + 2

        iFlatArrayTotal = Globals.WriteFiltersToExcel(sis, ExWs, iFlatArrayTotal, Nothing, Date.MinValue)
        ExWs.Range("A2", "A" & iFlatArrayTotal).EntireColumn.AutoFit()

    End Sub

    ''' <summary>
    ''' Fills the sample sizes: element 0 with the number of days from the range start to its end,
    ''' elements 1 to 7 with how many of those days fall on Sunday to Saturday. The range comes from
    ''' GetDateRange, replaced by a filter date when its Apply switch is exactly "Yes" and a date is
    ''' stored.
    ''' </summary>
    Private Sub GetDaysCount(ByRef DaysCount() As Integer)

        Dim DateFrom As Date
        Dim DateTo As Date

        For MyCount As Integer = 0 To 7
            DaysCount(MyCount) = 0
        Next MyCount

        GetDateRange(DateFrom, DateTo)

        If sisGetProfileStr(Me.sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No") = "Yes" And sisGetProfileStr(Me.sis, "WorkloadModeller::Filters::FilterDateOnAfter$", "") <> "" Then
            DateFrom = DateFromAccessDate(sisGetProfileStr(Me.sis, "WorkloadModeller::Filters::FilterDateOnAfter$", ""))
        End If
        If sisGetProfileStr(Me.sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No") = "Yes" And sisGetProfileStr(Me.sis, "WorkloadModeller::Filters::FilterDateBefore$", "") <> "" Then
            DateTo = DateFromAccessDate(sisGetProfileStr(Me.sis, "WorkloadModeller::Filters::FilterDateBefore$", ""))
        End If

        ' DateDiff counts whole days and excludes the end date: the 1st to the 15th gives 14, and
        ' when the 1st is a Monday every weekday gets 2.
        DaysCount(0) = DateDiff(DateInterval.Day, DateFrom, DateTo)

        For MyCount As Integer = 0 To (DaysCount(0) - 1)

            ' Weekday with Sunday first returns 1 for Sunday up to 7 for Saturday, the same
            ' positions as DayNames in the analyses.
            Dim DayIndex As Integer = Weekday(DateAdd(DateInterval.Day, MyCount, DateFrom), FirstDayOfWeek.Sunday)

            DaysCount(DayIndex) = DaysCount(DayIndex) + 1
        Next
    End Sub

    ''' <summary>
    ''' Builds a formula applying ExcelFunction to one cell on each of the seven day sheets, which
    ''' must be named exactly Sunday to Saturday. For "MAX", row 5 and a column reference C it
    ''' returns
    ''' "=MAX(Sunday!C5,Monday!C5,Tuesday!C5,Wednesday!C5,Thursday!C5,Friday!C5,Saturday!C5)".
    ''' </summary>
    Private Function MakeRangeSum(ByVal ExcelFunction As String, ByVal row As Long, ByVal col As Integer) As String
        Dim ColRef As String = Globals.ExcelColRef(col)
        Dim RowRef As String = CType(row, String)
        Dim sb As New System.Text.StringBuilder
        sb.Append("=")
        sb.Append(ExcelFunction)
        sb.Append("(")
        sb.Append("Sunday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(",Monday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(",Tuesday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(",Wednesday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(",Thursday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(",Friday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(",Saturday!")
        sb.Append(ColRef)
        sb.Append(RowRef)
        sb.Append(")")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Computes mean, sample standard deviation, minimum and maximum of the first NumValues
    ''' elements: one pass for the sum and extremes, a second for the squared differences from the
    ''' mean.
    ''' </summary>
    Private Sub CalcSdMMM(ByVal IndividualValues() As Integer, ByVal NumValues As Integer, ByRef MeanValue As Double, ByRef StandardDeviation As Double, ByRef MinValue As Integer, ByRef MaxValue As Integer)

        Dim i As Integer

        MeanValue = 0

        ' With no values the mean is 0 and the SD, minimum and maximum keep whatever the caller
        ' passed in.
        If NumValues = 0 Then
            'just return
        Else
            'calculate the mean value
            MinValue = IndividualValues(0)
            ' The extremes start from the first element rather than 0, so they are right for any
            ' set of values.
            MaxValue = IndividualValues(0)
            For i = 0 To NumValues - 1
                MeanValue += IndividualValues(i)
                If (IndividualValues(i) > MaxValue) Then MaxValue = IndividualValues(i)
                If (IndividualValues(i) < MinValue) Then MinValue = IndividualValues(i)
            Next i
            MeanValue = MeanValue / NumValues

            'calculate the standard deviation
            Dim TotalDiffsSquared As Double = 0 'variable to hold the total of the squared differences
            For i = 0 To NumValues - 1
                TotalDiffsSquared += ((IndividualValues(i) - MeanValue) ^ 2)
            Next i
            ' This is the sample standard deviation, dividing by n - 1. Worked example: for values
            ' 2 and 4 the mean is 3 and the SD is sqrt((1 + 1) / 1) = 1.41. With one value the
            ' SD is given as 0.
            If NumValues > 1 Then
                StandardDeviation = (TotalDiffsSquared / (NumValues - 1)) ^ 0.5
            Else
                StandardDeviation = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the cell at row and col on worksheets 2 to 8, the Sunday to Saturday sheets in the
    ''' layout built by UnitUtilisationByStation, and returns the largest as an Integer. Starting at
    ''' 0 means empty or non-positive cells give 0.
    ''' </summary>
    Private Function CalcRangeMax(ByVal ExWb As Microsoft.Office.Interop.Excel.Workbook, ByVal row As Long, ByVal col As Integer) As Integer

        'this does the same task as "MakeRangeSum" but instead of adding ranges it gets the highest value (the 'max' function in Excel)

        Dim i As Integer

        'do day by day compare, starting with sunday
        CalcRangeMax = 0
        For i = 2 To 8
            ' Empty cells convert to 0.
            Dim itemval As Integer = ExWb.Worksheets(i).cells(row, col).value
            If itemval > CalcRangeMax Then CalcRangeMax = itemval
        Next
    End Function

    ''' <summary>
    ''' Linear search returning the zero-based position of the first equal entry, or -1 when it is
    ''' absent or the list is empty.
    ''' </summary>
    Private Function GetIndexOfStringInArrayList(ByVal al As ArrayList, ByVal strEntry As String) As Integer
        Dim Counter As Integer = 0
        For Each ArrEntry As String In al
            If ArrEntry = strEntry Then
                'return index of element
                Return Counter
            Else
                Counter += 1
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Fills al with the ids of bases that have at least one vehicle appearing in CalloutsTable and
    ''' alNames with their names, each base once through GROUP BY. The order follows
    ''' tblBases.SelectionOrder when gvCompatHasBasesSelOrder is set, otherwise the base id.
    ''' </summary>
    Private Sub GetListOfBasesSupplyingAppliances(ByVal CalloutsTable As String, ByVal ResourceInfoTable As String, ByVal al As ArrayList, ByVal alNames As ArrayList)

        Dim SQL As New System.Text.StringBuilder

        ' The route through tblApplianceBaseAssociation is used when there is no resource table,
        ' or when CalloutsTable is itself tblApplianceBaseAssociation.
        If ResourceInfoTable = "" Or CalloutsTable = "tblApplianceBaseAssociation" Then
            SQL.Append("SELECT tblBases.BaseId, tblBases.BaseName FROM (")
            SQL.Append(CalloutsTable)
            SQL.Append(" INNER JOIN tblApplianceBaseAssociation ON ")
            SQL.Append(CalloutsTable)
            SQL.Append(".VehicleId = tblApplianceBaseAssociation.VehicleId) INNER JOIN tblBases ON tblApplianceBaseAssociation.BaseId = tblBases.BaseId GROUP BY tblBases.BaseId, tblBases.BaseName")
            ' SelectionOrder is added to the GROUP BY so that it can be used in the ORDER BY.
            If gvCompatHasBasesSelOrder Then
                SQL.Append(",tblBases.SelectionOrder ORDER BY tblBases.SelectionOrder")
            Else
                SQL.Append(" ORDER BY tblBases.BaseId")
            End If
        Else
            'use the resource info table
            SQL.Append("SELECT ")
            SQL.Append(ResourceInfoTable)
            SQL.Append(".BaseId, tblBases.BaseName")
            SQL.Append(" FROM (")
            SQL.Append(CalloutsTable)
            SQL.Append(" INNER JOIN ")
            SQL.Append(ResourceInfoTable)
            SQL.Append(" ON ")
            SQL.Append(CalloutsTable)
            SQL.Append(".VehicleId = ")
            SQL.Append(ResourceInfoTable)
            SQL.Append(".VehicleId) INNER JOIN tblBases ON ")
            SQL.Append(ResourceInfoTable)
            SQL.Append(".BaseId = tblBases.BaseId")
            SQL.Append(" GROUP BY ")
            SQL.Append(ResourceInfoTable)
            SQL.Append(".BaseId, tblBases.BaseName")
            If gvCompatHasBasesSelOrder Then
                SQL.Append(",tblBases.SelectionOrder ORDER BY tblBases.SelectionOrder")
            Else
                SQL.Append(" ORDER BY ")
                SQL.Append(ResourceInfoTable)
                SQL.Append(".BaseId")
            End If
        End If

        If Not (Globals.gvAccessCn Is Nothing) Then
        Else
            Globals.gvAccessCn = New System.Data.OleDb.OleDbConnection
        End If
        If (Globals.gvAccessCn.State = ConnectionState.Closed) Then
            Globals.gvAccessCn.ConnectionString = AccessConString
            Globals.gvAccessCn.Open()
        End If

        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim reader As System.Data.OleDb.OleDbDataReader

        Try    ' Execute the command 
            cmd = New System.Data.OleDb.OleDbCommand(SQL.ToString, Globals.gvAccessCn)
            reader = cmd.ExecuteReader()
        Catch ex As Exception
            ' On a query error al is left as it was and the message is the only sign of failure.
            MsgBox("Error getting list of bases from tblBases" & vbCrLf & ex.Message, MsgBoxStyle.Critical, Globals.gvMsgBoxTitle)
            Exit Sub
        End Try

        ' Only al is cleared; alNames is appended to, and the shown callers pass fresh lists.
        al.Clear()
        Do While reader.Read
            al.Add(reader(0))
            ' Null names are skipped, so alNames can have fewer entries than al.
            If Not IsDBNull(reader(1)) Then
                alNames.Add(reader(1))
            End If
        Loop

        reader.Close()
        cmd.Dispose()

    End Sub

    ''' <summary>
    ''' Title page used by the station and day-chart analyses: title, run date and time, an optional
    ''' table row, then the filters. dateOfInterest is passed through to WriteFiltersToExcel;
    ''' callers without a day get the default midnight value.
    ''' </summary>
    Private Sub WriteTitlePage(ByVal sis As MapModeller, ByVal ExWs As Microsoft.Office.Interop.Excel.Worksheet, ByVal Title As String, _
                               Optional ByVal modelName As String = "", Optional ByVal dateOfInterest As Date = #12:00:00 AM#)

        Dim iFlatArrayTotal As Integer = 1
        ExWs.Cells(iFlatArrayTotal, 1) = Title

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Date:"
        ExWs.Cells(iFlatArrayTotal, 2) = FormatDateTime(Now(), DateFormat.LongDate)
        ExWs.Cells(iFlatArrayTotal, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

        iFlatArrayTotal = iFlatArrayTotal + 1
        ExWs.Cells(iFlatArrayTotal, 1) = "Time:"
        ExWs.Cells(iFlatArrayTotal, 2) = FormatDateTime(Now(), DateFormat.LongTime)
        ExWs.Cells(iFlatArrayTotal, 2).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

        If modelName <> "" Then
            iFlatArrayTotal = iFlatArrayTotal + 2
            ExWs.Cells(iFlatArrayTotal, 1) = "Table:"
            If modelName.ToUpper.StartsWith("HISTORIC") Then
                ExWs.Cells(iFlatArrayTotal, 2) = "Historic data"
            Else
                ExWs.Cells(iFlatArrayTotal, 2) = "tblMO_" & modelName
            End If
        End If

        iFlatArrayTotal = iFlatArrayTotal + 2

        iFlatArrayTotal = Globals.WriteFiltersToExcel(sis, ExWs, iFlatArrayTotal, Nothing, dateOfInterest)
        ExWs.Range("A2", "A" & iFlatArrayTotal).EntireColumn.AutoFit()

    End Sub

    ''' <summary>
    ''' Opens the workbook comparison dialog modally; the Load handler disables the button in every
    ''' batch mode.
    ''' </summary>
    Private Sub ButtonCompare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCompare.Click
        Dim obj As New FormCompareWorkbooks(sis, Nothing)
        obj.StartPosition = FormStartPosition.CenterParent
        obj.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns the vehicle class name for applianceId, using the two parallel lists as a cache kept
    ''' by the caller. Lookups query the resource table, or tblAppliances when none is given. Only a
    ''' single-row result is cached; no row or several rows give "Unknown" and the next call queries
    ''' again.
    ''' </summary>
    Private Function getApplianceClass(ByVal applianceId As String, ByVal rsTable As String, _
                                       ByVal appList As List(Of String), ByVal appClassList As List(Of String)) As String

        getApplianceClass = "Unknown"

        If appList.Contains(applianceId) Then
            getApplianceClass = appClassList(appList.IndexOf(applianceId))
            Exit Function
        End If

        Dim usableRSTable As String = rsTable
        If usableRSTable = "" Then usableRSTable = "tblAppliances"

        ' Quotes in the id are doubled so it stays inside the SQL string literal; a null id is
        ' treated as empty.
        Dim sql As String = String.Format("SELECT tblVehicleClasses.VehicleClass FROM {0} INNER JOIN tblVehicleClasses ON {0}.VehicleClass = tblVehicleClasses.VehicleClassPk WHERE {0}.VehicleId='{1}'", _
                                          usableRSTable, If(applianceId, "").Replace("'", "''"))
        Dim data As List(Of String) = Globals.PopulateListFromDatabase(sql, False)
        If data.Count = 1 Then
            appList.Add(applianceId)
            appClassList.Add(data(0))
            getApplianceClass = data(0)
        End If

    End Function

    ''' <summary>
    ''' Merges the comments of the cell at row and col on worksheets 2 to 8 into one text, each
    ''' "callsign (class)" entry once, in the order first seen from Sunday to Saturday, separated by
    ''' line breaks. Returns an empty string when no day sheet has a comment there.
    ''' </summary>
    Private Function CompositeComment(ByVal ExWb As Microsoft.Office.Interop.Excel.Workbook, ByVal row As Long, ByVal col As Integer) As String
        ' need to get all comments from each day for the same row and column
        Dim sb As New System.Text.StringBuilder
        Dim lsVehicles As New List(Of String)

        For i As Integer = 2 To 8
            Dim amalgamated As String = ""
            ' A missing comment or unreadable comment text is ignored, so that day contributes
            ' nothing.
            Try
                If Not IsNothing(ExWb.Worksheets(i).Range(ExWb.Worksheets(i).Cells(row, col), ExWb.Worksheets(i).Cells(row, col)).comment) Then
                    amalgamated = ExWb.Worksheets(i).Range(ExWb.Worksheets(i).Cells(row, col), ExWb.Worksheets(i).Cells(row, col)).comment.text.ToString
                End If
            Catch ex As Exception
            End Try
            'if amalgamated <> "", process data
            If amalgamated <> "" Then
                ' Each match is a run of non-space characters, one whitespace and the shortest
                ' bracketed part, the form written by UnitUtilisationByStation: a comment "E12
                ' (Pump)" and "E14 (Unknown)" on two lines gives two matches.
                Dim matchesCollection As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(amalgamated, "\S+\s\(.*?\)")
                For Each m As System.Text.RegularExpressions.Match In matchesCollection
                    Dim matchval As String = m.Value
                    If Not lsVehicles.Contains(matchval) Then
                        If sb.Length > 0 Then
                            sb.Append(vbCrLf)
                        End If
                        sb.Append(matchval)
                        lsVehicles.Add(matchval)
                    End If
                Next
            End If
        Next

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Stored as Yes or No and read back by the Load handler.
    ''' </summary>
    Private Sub CheckBoxVehicleInfo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxVehicleInfo.CheckedChanged

        If Me.CheckBoxVehicleInfo.Checked Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::VehicleInfo$", "Yes")
        Else
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::VehicleInfo$", "No")
        End If

    End Sub

    ''' <summary>
    ''' Validates the selection, maps the table to its database names, prompts for the workbook,
    ''' then either runs now in User mode or closes the dialog with OK for the batch caller.
    ''' </summary>
    Private Sub cmdCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalculate.Click
        ' A missing selection is treated as empty and refused.
        Dim TableName As String = If(Me.cbTable.SelectedItem Is Nothing, "", Me.cbTable.SelectedItem.ToString)
        If TableName = "" Then
            MsgBox("Please select table to analyse", MsgBoxStyle.Exclamation, Globals.gvMsgBoxTitle)
            Exit Sub
        End If

        Dim Resources As String = ""
        If UCase(TableName) = "HISTORIC DATA" Then
            TableName = "tblIncidentApplianceAssociation"
        Else
            TableName = "tblMO_" + TableName
            Resources = TableName
            Mid(Resources, 5, 1) = "R"
        End If

        Dim strMessage As String = ""
        If RadioButtonWeekdayGraphs.Checked Then
            ' Check we have all the necessary data: gran and margin
            If getGranularity() = 0 Then
                MsgBox("Please select granularity", MsgBoxStyle.Exclamation, Globals.gvMsgBoxTitle)
                Exit Sub
            Else
                ' Only whether the text parses is tested; the parsed value is discarded and
                ' getSafetyMargin parses the text again at run time.
                Try
                    Dim margin As Double = CDbl(Me.txtSafetyMargin.Text)
                Catch ex As Exception
                    MsgBox("Safety Margin is not valid", MsgBoxStyle.Exclamation, Globals.gvMsgBoxTitle)
                    Exit Sub
                End Try
            End If
            strMessage = "Unit Utilisation file"
        ElseIf RadioButtonStationCharts.Checked Then
            strMessage = "Unit Utilisation By Station file"
        Else
            strMessage = "Unit Utilisation Day Chart"
        End If

        ' The prompt is given the label that doUnitUtilisation later reads as the output path; a
        ' False result ends the click with nothing done.
        If Globals.promptForExcelFile(sis, strMessage, Me.LabelExcelFileName) Then
            ' In User mode an existing file at the path is deleted before the run, and if it
            ' cannot be deleted nothing runs; in the batch modes only OK is returned.
            If Globals.gvRunMode = Globals.RunMode.User Then
                'if file already exists, try to delete it
                If System.IO.File.Exists(Me.LabelExcelFileName.Text) Then
                    Try
                        System.IO.File.Delete(Me.LabelExcelFileName.Text)
                    Catch ex As Exception
                        writeExclamation("Unable to delete existing file" & vbCrLf & ex.Message, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End Try
                End If
                ' Do the calculation here
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' The wait cursor is shown only around the run itself.
                doUnitUtilisation(TableName, Resources)
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a new Excel instance and workbook, runs the analysis chosen by the radio buttons into
    ''' it, saves it under the label's path and quits Excel. The weekday path also leaves a database
    ''' table named "uu" plus the file-derived name holding the filtered incidents and reports its
    ''' name.
    ''' </summary>
    Private Sub doUnitUtilisation(ByVal TableName As String, ByVal Resources As String)

        Dim xl As Microsoft.Office.Interop.Excel.Application = CType(CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        Dim ExWb As Microsoft.Office.Interop.Excel.Workbook = xl.Workbooks.Add
        If Me.RadioButtonWeekdayGraphs.Checked Then
            ' CreateFilteredView returns a view of TableName with the current filters, or an empty
            ' string, in which case the unfiltered table is analysed.
            Dim ViewName As String = CreateFilteredView(Me.sis, TableName, True, "")
            If Me.chkCreateOverlays.Checked Then
                sisSetInt(Me.sis, 4, 0, "_bRedraw&", 0)
            End If
            If ViewName = "" Then
                UnitUtilisation(TableName, getGranularity(), Me.rbCalcInstant.Checked, ExWb, getSafetyMargin(), Me.chkCreateOverlays.Checked)
            Else
                UnitUtilisation(ViewName, getGranularity(), Me.rbCalcInstant.Checked, ExWb, getSafetyMargin(), Me.chkCreateOverlays.Checked)
                ' The temporary view is dropped only when DeleteTempView is set.
                If Globals.DeleteTempView Then
                    Globals.ExecuteSql("DROP VIEW " & ViewName, True, 0)
                End If
            End If
            If Me.chkCreateOverlays.Checked Then
                sisSetInt(Me.sis, 4, 0, "_bRedraw&", -1)
            End If

            ' Example: "C:\Out\Week 1.xls" gives table "uuWeek_1". Any table of that name is
            ' dropped first, the filtered rows are then copied into it with SELECT INTO, and the
            ' second filtered view is dropped.
            Dim TempTable As String = "uu" & GetViewNameFromFileName(Me.LabelExcelFileName.Text)
            Dim FilteredTable As String = CreateFilteredView(Me.sis, TableName, False, "")
            Dim Sql As New System.Text.StringBuilder
            Dim FilteredTableDel As New System.Text.StringBuilder
            Dim FilteredViewDel As New System.Text.StringBuilder
            Sql.Append("DROP TABLE ")
            Sql.Append(TempTable)
            Globals.ExecuteSql(Sql.ToString, False, 0)
            FilteredTableDel.Append("SELECT * INTO ")
            FilteredTableDel.Append(TempTable)
            FilteredTableDel.Append(" FROM ")
            FilteredTableDel.Append(FilteredTable)
            Globals.ExecuteSql(FilteredTableDel.ToString, True, 0)
            FilteredViewDel.Append("DROP VIEW ")
            FilteredViewDel.Append(FilteredTable)
            Globals.ExecuteSql(FilteredViewDel.ToString, False, 0)
            writeExclamation("Database table " & TempTable & " holds incidents for " & Me.LabelExcelFileName.Text, MessageBoxIcon.Information)
        ElseIf Me.RadioButtonStationCharts.Checked Then
            ' Same view handling as the weekday path, but no overlay and no incident table are
            ' produced.
            Dim ViewName As String = Globals.CreateFilteredView(Me.sis, TableName, True, "")
            If ViewName = "" Then
                UnitUtilisationByStation(TableName, Resources, ExWb, Me.CheckBoxVehicleInfo.Checked)
            Else
                UnitUtilisationByStation(ViewName, Resources, ExWb, Me.CheckBoxVehicleInfo.Checked)
                If Globals.DeleteTempView Then
                    Globals.ExecuteSql("DROP VIEW " & ViewName, True, 0)
                End If
            End If
            writeExclamation("Analysis complete", MessageBoxIcon.Information)
        ElseIf Me.RadioButtonDayChart.Checked Then
            ' The day chart does its own filtering and shows its own completion message.
            UnitUtilisationDayChart(TableName, Resources, ExWb, Me.CheckBoxNotMobilised.Checked)
        Else
            topMostMsgBox("Unrecognised option", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End If

        Try
            ' The extension decides the format: a name ending in ".xlsx" (case-sensitive) is saved
            ' as an Open XML workbook, anything else in the older xlExcel5 format; the extension
            ' used is remembered in the profile.
            If Me.LabelExcelFileName.Text.EndsWith(".xlsx") Then
                ExWb.SaveAs(Me.LabelExcelFileName.Text, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)
                sisSetProfileStr(Me.sis, "WorkloadModeller::Excel::Extension$", "xlsx")
            Else
                ExWb.SaveAs(Me.LabelExcelFileName.Text, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel5)
                sisSetProfileStr(Me.sis, "WorkloadModeller::Excel::Extension$", "xls")
            End If
        Catch ex As Exception
            writeExclamation("Error saving Excel file:" & vbCrLf & ex.Message, MessageBoxIcon.Exclamation)
        End Try

        ' The workbook is closed, Excel quit and the COM object released even when saving failed.
        ExWb.Close()
        xl.Quit()
        If System.Runtime.InteropServices.Marshal.IsComObject(xl) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xl)

    End Sub

    ''' <summary>
    ''' Minutes per slot decoded from the first four upper-cased characters of the combo box label;
    ''' 0 when the weekday option is not selected or the label is not recognised.
    ''' </summary>
    Private Function getGranularity() As Integer
        getGranularity = 0
        If Me.RadioButtonWeekdayGraphs.Checked Then
            Dim sel As String = UCase(Strings.Left(Me.cbGranularity.SelectedItem.ToString, 4))
            Select Case sel
                Case "1 MI"
                    getGranularity = 1
                Case "5 MI"
                    getGranularity = 5
                Case "10 M"
                    getGranularity = 10
                Case "15 M"
                    getGranularity = 15
                Case "20 M"
                    getGranularity = 20
                Case "30 M"
                    getGranularity = 30
                Case "1 HO"
                    getGranularity = 60
                Case Else
                    getGranularity = 0
            End Select
        End If
    End Function
    ''' <summary>
    ''' Returns the parsed margin when the weekday option is selected and the text is a number of
    ''' zero or more; otherwise -1, which UnitUtilisation treats as no margin because it applies one
    ''' only above 0.
    ''' </summary>
    Private Function getSafetyMargin() As Double
        getSafetyMargin = -1
        If Me.RadioButtonWeekdayGraphs.Checked Then
            Dim Margin As Double = 0
            If Double.TryParse(Me.txtSafetyMargin.Text, Margin) Then
                If Margin >= 0 Then
                    getSafetyMargin = Margin
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Persists the chosen analysis and enables the matching controls; the first checked button in
    ''' this order decides.
    ''' </summary>
    Private Sub RadioButtonCalculation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonWeekdayGraphs.CheckedChanged, RadioButtonStationCharts.CheckedChanged, RadioButtonDayChart.CheckedChanged
        If Me.RadioButtonWeekdayGraphs.Checked Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::Calculation$", "WEEKDAY")
            enableControls("WEEKDAY")
        ElseIf Me.RadioButtonStationCharts.Checked Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::Calculation$", "STATION")
            enableControls("STATION")
        ElseIf Me.RadioButtonDayChart.Checked Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::Calculation$", "DAYCHART")
            enableControls("DAYCHART")
        End If
    End Sub

    ''' <summary>
    ''' Exactly one of the weekday panel, the vehicle-info check box and the day picker is enabled
    ''' for each analysis type; an unknown type only shows a message.
    ''' </summary>
    Private Sub enableControls(ByVal calculationType As String)
        Select Case calculationType.ToUpper
            Case "WEEKDAY"
                Me.PanelWeekday.Enabled = True
                Me.CheckBoxVehicleInfo.Enabled = False
                Me.DateTimePickerDayChart.Enabled = False
            Case "STATION"
                Me.PanelWeekday.Enabled = False
                Me.CheckBoxVehicleInfo.Enabled = True
                Me.DateTimePickerDayChart.Enabled = False
            Case "DAYCHART"
                Me.PanelWeekday.Enabled = False
                Me.CheckBoxVehicleInfo.Enabled = False
                Me.DateTimePickerDayChart.Enabled = True
            Case Else
                topMostMsgBox(String.Format("Unrecognised type: '{0}'", calculationType), MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End Select
    End Sub

    ''' <summary>
    ''' Remembers the current table as LastModel, which the Load handler reads back in User and
    ''' BatchSetup modes, and shows its tooltip; no selection stores an empty string.
    ''' </summary>
    Private Sub cbTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbTable.SelectedIndexChanged
        ' Remember the last table used
        If (Me.cbTable.SelectedIndex = -1) Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
            Me.ToolTip1.SetToolTip(cbTable, "")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", Me.cbTable.SelectedItem.ToString)
            Me.ToolTip1.SetToolTip(cbTable, Globals.getModelToolTip(Me.cbTable.SelectedItem.ToString))
        End If
    End Sub

#Region "DayChart"
    ''' <summary>
    ''' Day chart: selects every callout of the chosen resources that overlaps the picked day,
    ''' writes them to a Data sheet clipped to that day, then draws a timeline with one lane per
    ''' vehicle grouped by station, coloured by incident category, with optional shift bars, usage
    ''' totals and a legend. Both date filters are switched off for the selection.
    ''' </summary>
    Private Sub UnitUtilisationDayChart(ByVal TableName As String, ByVal RSTable As String, ByVal ExWb As Microsoft.Office.Interop.Excel.Workbook, ByVal IncludeNotMobilised As Boolean)
        Dim DataPresent As Boolean = True

        ' Create a form to show our progress
        Dim PrgForm As New frmProcessing

        ' Set the position on the form (optional)
        PrgForm.StartPosition = FormStartPosition.CenterScreen

        ' Set the form caption (optional)
        PrgForm.Text = "Calculating unit utilisation..."

        ' Display the form
        PrgForm.Show()

        PrgForm.prgBar.Minimum = 0
        PrgForm.prgBar.Maximum = 100
        PrgForm.prgBar.Value = 1
        Application.DoEvents()

        ' Load the incident categories and their colours
        ExcelFormatting.LoadIncidentCategoryRGB()

        ' Created before the date-filter switches are set to No below; SetFilters is called on it
        ' near the end, after every filtered view has been built.
        Dim filterObj As New Filters(sis)

        ' Get the selected date
        '     make a sql phrase of tblIncidents.Assigned >= #date1# AND tblIncidents.Released< #date1+1#
        Dim SQLDate As String = AccessDateFromDateString(Me.DateTimePickerDayChart.Text)
        ' The date is read from the picker text, so it is that day at midnight; the following day
        ' gives the exclusive upper bound.
        Dim dateOfInterest As Date = Date.Parse(Me.DateTimePickerDayChart.Text)
        Dim SQLDatePlusOne As String = AccessDateFromDateString(dateOfInterest.AddDays(1).ToLongDateString)

        ' Make sure the filter dates are not used (otherwide an additional date check is added to the sql)
        sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No")
        sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No")

        Dim strModel As String = "HISTORIC"
        Dim strframm As String = ""
        ' Example: "tblMO_Area1" gives model "Area1" and shift table "tblMR_Area1"; historic data
        ' keeps "HISTORIC" and no shift table, so no shifts are drawn.
        If TableName.StartsWith("tblMO_") Then
            strModel = TableName.Substring(6, TableName.Length - 6)
            strframm = "tblMR_" & strModel
        End If

        ' Create a view to hold all resources mobilised on the day in question
        Dim monbView As String = CreateFilteredView(sis, TableName, True, "")

        ' Create the filtered data for the days selected
        Dim sSQL As New System.Text.StringBuilder
        ' Historic data has no resource table, so bases come from tblApplianceBaseAssociation and
        ' vehicle classes through tblAppliances.
        Dim RStbl As String = RSTable
        If RStbl = "" Then
            RStbl = "tblApplianceBaseAssociation"
        End If
        ' Each filtered row gains its base id, incident category type and vehicle class name.
        sSQL.AppendFormat("SELECT {0}.*, {1}.BaseId AS BaseId, tblIncidentCategories.IncidentCategoryType, tblVehicleClasses.VehicleClass AS VehicleClass ", monbView, RStbl)
        sSQL.Append("FROM ")
        ' The historic route has one more join, so one more opening bracket balances the bracket
        ' closed before tblAppliances.
        If RStbl = "tblApplianceBaseAssociation" Then
            sSQL.Append("((")
        Else
            sSQL.Append("(")
        End If
        sSQL.AppendFormat("(( {0} INNER JOIN {1} ON {0}.VehicleId = {1}.VehicleId ) ", monbView, RStbl)
        sSQL.AppendFormat("INNER JOIN tblIncidentTypeOriginal ON {0}.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) ", monbView)
        sSQL.Append("LEFT JOIN tblIncidentCategories ON tblIncidentTypeOriginal.IncidentCategory = tblIncidentCategories.IncidentCategoryPk")
        If RStbl = "tblApplianceBaseAssociation" Then
            sSQL.AppendFormat(" ) INNER JOIN tblAppliances ON {0}.VehicleId = tblAppliances.VehicleId) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk", monbView)
        Else
            sSQL.AppendFormat(" ) INNER JOIN tblVehicleClasses ON {0}.VehicleClass = tblVehicleClasses.VehicleClassPk", RStbl)
        End If
        ' A callout is kept if it starts on the day, ends on the day, or starts before and ends
        ' after it. Example for the 3rd: assigned on the 2nd at 23:00 and released on the 3rd at
        ' 01:00 passes the second test.
        sSQL.AppendFormat(" WHERE ( ({0}.Assigned >= {1} And {0}.Assigned < {2})", monbView, SQLDate, SQLDatePlusOne)
        sSQL.AppendFormat("   OR    ({0}.Released >= {1} And {0}.Released < {2})", monbView, SQLDate, SQLDatePlusOne)
        sSQL.AppendFormat("   OR    ({0}.Assigned < {1} And {0}.Released >= {2})", monbView, SQLDate, SQLDatePlusOne)
        sSQL.Append(" )")

        ' The query is saved as a numbered view, materialised with the listed columns, and the
        ' view is then dropped.
        Dim daytblName As String = "uuDay" & GetViewNumber()


        CreateViewOfQuery(daytblName, sSQL.ToString)

        ' Make the filtered data to use for chart
        Dim MaterialisedView As String = MaterialiseView(daytblName, "BaseId, VehicleId, Assigned, Released")

        ' Remove the view we created in the tblIncidentApplianceAssociation
        Globals.ExecuteSql("DROP VIEW " & daytblName, True, 0)

        ' Remove the filtered view
        If Globals.DeleteTempView Then
            ' The filtered view is dropped only when DeleteTempView is set.
            Globals.ExecuteSql("DROP VIEW " & monbView, True, 0)
        End If

        ' Output the titles
        Dim ExWsTitle As Microsoft.Office.Interop.Excel.Worksheet

        ' The Title sheet is added first; the Data sheet is later placed right after it.
        ExWsTitle = CType(ExWb.Worksheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
        ExWsTitle.Name = "Title"

        WriteTitlePage(Me.sis, ExWsTitle, "Unit Utilisation Analysis Day Chart", strModel, dateOfInterest)

        Try
            'remove unwanted worksheets
            ExWb.Worksheets("Sheet1").delete()
            ExWb.Worksheets("Sheet2").delete()
            ExWb.Worksheets("Sheet3").delete()
        Catch ex As Exception

        End Try
        PrgForm.prgBar.Value = 10
        System.Windows.Forms.Application.DoEvents()

        ' Output the data
        'day, veh_id, assigned, released, incident_type_original, incident_category_pk, incident_no
        If Globals.CountRecords(MaterialisedView) > 0 Then
            ' The Data rows written here are the input createDayChart reads back by position.
            Dim ExWsData As Microsoft.Office.Interop.Excel.Worksheet = CType(ExWb.Worksheets.Add(After:=ExWb.Worksheets(1)), Microsoft.Office.Interop.Excel.Worksheet)
            ExWsData.Name = "Data"
            Try
                Dim baseDayOleDate As Double = dateOfInterest.ToOADate
                Dim ExCurRow As Integer = 2


                writeDayDataHeader(ExWsData, baseDayOleDate)
                Dim maxStationNameLength As Integer = 0
                Dim maxVehicleIdLength As Integer = 0
                Dim applianceList As New List(Of String)
                Dim incidentCategoryList As New List(Of String)
                Dim unCategorisedIncidents As Boolean = False

                Dim AccCmd As New System.Data.OleDb.OleDbCommand
                AccCmd.Connection = gvAccessCn
                ' With IncludeNotMobilised the rows start from every vehicle of the resource
                ' table, or every appliance with a base for historic data, and left-join the day's
                ' callouts, so vehicles without callouts still get a row with empty callout
                ' fields; otherwise only vehicles with callouts appear.
                If IncludeNotMobilised Then
                    If RSTable = "" Then
                        AccCmd.CommandText = String.Format("SELECT {1}.VehicleId, {2}.BaseId, {0}.Assigned, {0}.Released, {0}.IncidentTypeOriginal, {0}.IncidentCategoryType, {0}.IncidentNo, {0}.VehicleClass, {1}.VehicleClass AS IntVehicleClass " & _
                                                           "FROM ({1} INNER JOIN {2} ON {1}.VehicleId = {2}.VehicleId) LEFT JOIN {0} ON {2}.VehicleId = {0}.VehicleId " & _
                                                           "ORDER BY {2}.BaseId, {1}.VehicleId, {0}.Assigned", MaterialisedView, "tblAppliances", "tblApplianceBaseAssociation")
                    Else
                        AccCmd.CommandText = String.Format("SELECT {1}.VehicleId, {1}.BaseId, {0}.Assigned, {0}.Released, {0}.IncidentTypeOriginal, {0}.IncidentCategoryType, {0}.IncidentNo, {0}.VehicleClass, {1}.VehicleClass as IntVehicleClass " & _
                                                           "FROM {1} LEFT JOIN {0} ON {1}.VehicleId = {0}.VehicleId " & _
                                                           "ORDER BY {1}.BaseId, {1}.VehicleId, {0}.Assigned", MaterialisedView, RStbl)
                    End If
                Else
                    AccCmd.CommandText = String.Format("SELECT VehicleId, BaseId, Assigned, Released, IncidentTypeOriginal, IncidentCategoryType, IncidentNo, VehicleClass " & _
                        "FROM {0} " & _
                        "ORDER BY BaseId, VehicleId, Assigned", MaterialisedView)
                End If

                Dim dbReader As System.Data.OleDb.OleDbDataReader = AccCmd.ExecuteReader
                ' The ordering by base, vehicle and assignment is what createDayChart relies on to
                ' start a new lane whenever the vehicle changes.
                If dbReader.HasRows Then

                    While dbReader.Read
                        Dim baseId As String = dbReader.Item("BaseId").ToString
                        ' The longest base and vehicle ids size the label columns of the chart, at
                        ' 8 points per character.
                        If baseId.Length > maxStationNameLength Then
                            maxStationNameLength = baseId.Length
                        End If

                        Dim vehId As String = dbReader.Item("VehicleId").ToString
                        If vehId.Length > maxVehicleIdLength Then
                            maxVehicleIdLength = vehId.Length
                        End If
                        ' The distinct vehicle count becomes the number of lanes.
                        If Not applianceList.Contains(vehId) Then
                            applianceList.Add(vehId)
                        End If

                        ' Null times keep the default date; outputVehicleCallout moves such an
                        ' assignment to the day start and leaves such a release as it is.
                        Dim assignedDT As Date = Nothing
                        If Not IsDBNull(dbReader.Item("Assigned")) Then
                            assignedDT = CType(dbReader.Item("Assigned"), Date)
                        End If

                        Dim releasedDT As Date = Nothing
                        If Not IsDBNull(dbReader.Item("Released")) Then
                            releasedDT = CType(dbReader.Item("Released"), Date)
                        End If

                        ' Each category is collected once; a null category, or one for which
                        ' IncidentCategoryDefined is false, sets the flag that adds the "No
                        ' category" legend row.
                        Dim category As String = ""
                        If Not IsDBNull(dbReader.Item("IncidentCategoryType")) Then
                            category = dbReader.Item("IncidentCategoryType").ToString
                            If Not incidentCategoryList.Contains(category) Then
                                incidentCategoryList.Add(category)
                                If Not ExcelFormatting.IncidentCategoryDefined(category) Then
                                    unCategorisedIncidents = True
                                End If
                            End If
                        Else
                            unCategorisedIncidents = True
                        End If

                        Dim VehicleClass As String = ""
                        If Not IsDBNull(dbReader.Item("VehicleClass")) Then
                            VehicleClass = CType(dbReader.Item("VehicleClass"), String)
                        Else
                            ' When the row has no class name it is looked up from IntVehicleClass;
                            ' that column exists only in the IncludeNotMobilised queries, and any
                            ' exception during the lookup is ignored.
                            Dim VCValue As Double
                            Dim VehicleResponds As Boolean
                            Try
                                If Not IsDBNull(dbReader.Item("IntVehicleClass")) Then
                                    VehicleResponds = Globals.GetVehicleClassDetails(dbReader.Item("IntVehicleClass").ToString, VehicleClass, VCValue, VCValue, VehicleResponds, VCValue)
                                End If

                            Catch ex As Exception
                            End Try
                        End If

                        ' -1 marks a row without a callout; writeDayDataRow then leaves the
                        ' incident columns blank and createDayChart labels the lane in italics.
                        Dim IncidentNo As Long = -1
                        If Not IsDBNull(dbReader.Item("IncidentNo")) Then
                            IncidentNo = CType(dbReader.Item("IncidentNo"), Long)
                        End If
                        Dim IncidentCode As String = ""
                        If Not IsDBNull(dbReader.Item("IncidentTypeOriginal")) Then
                            IncidentCode = CType(dbReader.Item("IncidentTypeOriginal"), String)
                        End If
                        outputVehicleCallout(ExWsData, ExCurRow, baseDayOleDate, vehId, baseId, IncidentCode, _
                                             category, assignedDT, releasedDT, IncidentNo, VehicleClass)
                    End While
                End If
                dbReader.Close()
                AccCmd.Dispose()

                PrgForm.prgBar.Value = 20
                System.Windows.Forms.Application.DoEvents()
                If Not PrgForm.CancelClicked Then
                    ' Skipped when Cancel was pressed; rows were written from row 2 and each
                    ' advanced the row by one, so ExCurRow - 2 is the number of data rows.
                    createDayChart(PrgForm, ExWb, ExWsData, _
                                   dateOfInterest, _
                                   ExCurRow - 2, _
                                   maxStationNameLength, _
                                   maxVehicleIdLength, applianceList.Count, strframm, incidentCategoryList, unCategorisedIncidents)
                End If

            Catch ex As Exception
                topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            End Try
            ' Columns are fitted even when drawing the chart failed.
            ExWsData.Columns.AutoFit()
        Else
            DataPresent = False
        End If
        'drop temporary monb view
        Dim sql As String = "DROP TABLE " & MaterialisedView
        ' The materialised table is dropped whether or not any rows existed.
        Globals.ExecuteSql(sql, False, 0)

        filterObj.SetFilters()

        PrgForm.prgBar.Value = PrgForm.prgBar.Maximum
        Application.DoEvents()

        ' Close it when finished
        Dim bCancel As Boolean = PrgForm.CancelClicked
        PrgForm.Close()
        PrgForm = Nothing

        ' The Cancel state, captured before the progress form was closed, decides the final
        ' message ahead of the data check.
        If bCancel Then
            writeExclamation("Cancelled", MessageBoxIcon.Warning)
        Else
            If DataPresent Then
                writeExclamation("Analysis complete", MessageBoxIcon.Information)
            Else
                writeExclamation("No callouts on selected day", MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clips a callout to the day of interest before writing it: an assignment before the day
    ''' starts at 00:00:00, a release at or after the next midnight ends at 23:59:59. Example for
    ''' the 3rd: from the 2nd at 22:00 to the 4th at 02:00 is written as 00:00:00 to 23:59:59.
    ''' </summary>
    Private Sub outputVehicleCallout(ByVal exws As Microsoft.Office.Interop.Excel.Worksheet, _
                                    ByRef rowNo As Integer, ByVal dayOfInterest As Double, _
                                    ByVal vehicleId As String, ByVal baseId As String, _
                                    ByVal incidentCode As String, ByVal incidentCategory As String, _
                                    ByVal assignedTime As DateTime, ByVal releasedTime As DateTime, _
                                    ByVal incidentNo As Long, _
                                    ByVal vehicleClass As String)

        Dim initialDayOnAssigned As Date = assignedTime
        If assignedTime.ToOADate < dayOfInterest Then
            initialDayOnAssigned = Date.FromOADate(dayOfInterest)
        End If

        Dim finalDayOnReleased As Date = releasedTime
        If releasedTime.ToOADate >= (dayOfInterest + 1) Then
            finalDayOnReleased = Date.FromOADate(dayOfInterest + 1).AddSeconds(-1)
        End If

        writeDayDataRow(exws, rowNo, baseId, vehicleId, initialDayOnAssigned, finalDayOnReleased, incidentCode, incidentCategory, incidentNo, vehicleClass)

    End Sub

    ''' <summary>
    ''' Headings for the Data sheet; createDayChart reads columns 1 to 9 by position, not by
    ''' heading.
    ''' </summary>
    Private Sub writeDayDataHeader(ByVal exws As Microsoft.Office.Interop.Excel.Worksheet, ByVal dayOfInterest As Double)
        exws.Cells(1, 1) = "Station"
        exws.Cells(1, 2) = "Callsign"
        exws.Cells(1, 3) = "IncidentNo"
        exws.Cells(1, 4) = "Start"
        exws.Cells(1, 5) = "Elapsed"
        exws.Cells(1, 6) = "End"
        exws.Cells(1, 7) = "Code"
        exws.Cells(1, 8) = "Category"
        exws.Cells(1, 9) = "Vehicle Class"
    End Sub

    ''' <summary>
    ''' Writes one Data row and advances rowno. Start and End are written as HH:mm:ss text and read
    ''' back by createDayChart through Value2 as day fractions, so 06:00:00 becomes 0.25 and sets
    ''' the block position.
    ''' </summary>
    Private Sub writeDayDataRow(ByVal exws As Microsoft.Office.Interop.Excel.Worksheet, ByRef rowno As Integer, ByVal baseId As String, _
                                ByVal vehicleId As String, ByVal assigned As Date, ByVal released As Date, _
                                ByVal incCode As String, ByVal incCat As String, ByVal incidentNo As Long, _
                                ByVal vehicleClass As String)
        exws.Cells(rowno, 1) = baseId
        exws.Cells(rowno, 2) = vehicleId
        If incidentNo > 0 Then
            exws.Cells(rowno, 3) = incidentNo
            exws.Cells(rowno, 4) = String.Format("{0:HH:mm:ss}", assigned)
            ' TimeSpan text of the clipped duration, e.g. "01:30:00".
            exws.Cells(rowno, 5) = (released - assigned).ToString
            exws.Cells(rowno, 6) = String.Format("{0:HH:mm:ss}", released)
            exws.Cells(rowno, 7) = incCode
            exws.Cells(rowno, 8) = incCat
        End If
        exws.Cells(rowno, 9) = vehicleClass
        ' Class is written for every row, including vehicles without a callout.
        rowno = rowno + 1
    End Sub

    Private Sub writeDayVehicleList(ByVal exws As Microsoft.Office.Interop.Excel.Worksheet, ByRef rowno As Integer, ByVal vehicleIds As List(Of String))
        rowno = rowno + 1
        For Each vehId As String In vehicleIds
            exws.Cells(rowno, 1) = vehId
            exws.Cells(rowno, 2) = 0
            rowno = rowno + 1
        Next
    End Sub

    ''' <summary>
    ''' Stores the picked day in the profile; the Load handler restores it.
    ''' </summary>
    Private Sub DateTimePickerDayChart_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePickerDayChart.Leave
        sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::DayOfInterest$", AccessDateFromDateString(Me.DateTimePickerDayChart.Text))
    End Sub

    ''' <summary>
    ''' Draws the day timeline as shapes on one chart: title box, then for each vehicle a lane with
    ''' station and vehicle labels, coloured blocks per callout and optional shift bars, then the
    ''' hour grid, per-vehicle usage totals and the legend. The Data rows must be sorted by station,
    ''' then vehicle, as UnitUtilisationDayChart queries them.
    ''' </summary>
    Private Sub createDayChart(ByVal oForm As frmProcessing, ByVal exwb As Microsoft.Office.Interop.Excel.Workbook, ByVal exwsData As Microsoft.Office.Interop.Excel.Worksheet, ByVal dayOfInterest As Date, _
                               ByVal numDataRows As Integer, ByVal numStationChars As Integer, ByVal numVehicleIdChars As Integer, ByVal numAppliances As Integer, _
                               ByVal mrTable As String, ByVal listOfIncidentCategories As List(Of String), ByVal hasUncategorisedIncidents As Boolean)

        Try
            ' Progress rises by 5 every numDataRows \ 14 rows from 20 and stops at 90, about 14
            ' steps; with fewer than 14 rows every row is a step.
            Dim rowsProgressSteps As Integer = numDataRows \ 14
            If rowsProgressSteps < 1 Then rowsProgressSteps = 1
            ' Shifts are drawn only for modelled tables that have a shift table, and only when
            ' loadShifts succeeds.
            Dim includeShifts As Boolean = Not String.IsNullOrWhiteSpace(mrTable)
            Dim aShifts As ClassShifts = Nothing
            If includeShifts Then
                aShifts = New ClassShifts
                If Not aShifts.loadShifts Then
                    includeShifts = False
                End If
            End If

            ' The weekday name of the day, e.g. "Tuesday", used in the title and for the shift
            ' slot lookup.
            Dim strDay As String = WeekdayName(Weekday(dayOfInterest, FirstDayOfWeek.Sunday), , FirstDayOfWeek.Sunday)
            Dim exwsChart As Excel._Worksheet = _
                CType(exwb.Worksheets.Add(, exwb.Worksheets(exwb.Worksheets.Count), , ), Excel.Worksheet)
            ' The chart sheet is named after the day as day number, short month and year.
            exwsChart.Name = String.Format("{0:d MMM yyyy}", dayOfInterest)

            ' Calculate the height and width of the chart
            Dim titleheight As Integer = 30
            Dim headingheight As Integer = 8
            Dim hgridheight As Integer = 3
            Dim shiftheight As Integer = 2
            Dim applianceheight As Integer = 1
            Dim interappliancespacerheight As Integer = 2
            Dim footerheight As Integer = 20
            Dim bottomborderheight As Integer = 8
            ' Lanes are 13 points apart (8 label height, 3 grid, 2 shift): 10 vehicles give 30 +
            ' 130 + 1 + 2 + 20 = 183 points; the legend starts at this height.
            Dim totalheight As Integer = titleheight + (numAppliances * (headingheight + hgridheight + shiftheight)) + applianceheight + interappliancespacerheight + footerheight

            Dim baseheight As Integer = totalheight
            Dim rowAnnotationHeight As Integer = 20
            ' One 20-point row for the legend title and each category, plus one each for "No
            ' category" and "On Shift" when shown: 3 categories with shifts add 100.
            Dim legendHeight As Integer = ((listOfIncidentCategories.Count + 1) * rowAnnotationHeight)
            If hasUncategorisedIncidents Then legendHeight += rowAnnotationHeight
            If includeShifts Then legendHeight += rowAnnotationHeight
            totalheight += legendHeight

            Dim firstTextColWidth As Integer = bottomborderheight
            Dim heightColWidth As Integer = firstTextColWidth + (numStationChars * bottomborderheight) + bottomborderheight
            ' Label columns take 8 points per character: station ids of 4 and vehicle ids of 5
            ' characters put the vehicle label column at 48 and the timeline start at 96.
            Dim totalwidth As Integer = heightColWidth + bottomborderheight + (numVehicleIdChars * bottomborderheight)

            Dim remainingHourWidth As Integer = 60
            ' The timeline covers the whole 24 hours in this width, leaving 60 points at the right
            ' for the usage totals; block positions multiply day fractions by it.
            Dim hourwidth As Integer = CType(((ExcelFormatting.ChartWidth - totalwidth) - remainingHourWidth), Integer)
            Dim ActiveChart As Excel.Chart = _
                CType(exwsChart.ChartObjects, Excel.ChartObjects).Add(10, 10, ExcelFormatting.ChartWidth, totalheight).Chart

            ' Add the title
            ActiveChart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, 0, 0, CSng(ExcelFormatting.ChartWidth), 20).TextFrame.Characters().Text = "Unit Utilisation - " & strDay & String.Format(" {0:d MMM yyyy}", dayOfInterest)

            ' Output the appliances and their assignment duration
            addStationSeparator(ActiveChart, firstTextColWidth, titleheight + (numAppliances * (headingheight + hgridheight + shiftheight)), ExcelFormatting.ChartWidth - bottomborderheight)
            Dim currentStation As Integer = 0
            Dim CurStationName As String = ""
            Dim CurVehicleId As String = ""
            ' Per-lane total callout time in days and the lane's vehicle id, indexed by lane
            ' number.
            Dim vehicleUsage(numAppliances) As Double
            Dim vehicleNames(numAppliances) As String
            Dim topOfApplianceRow As Integer = 0

            Dim CurRowFirstTextCol As String
            Dim CurVehicleIdTextCol As String
            Dim CurRowHourArrowCol As String
            Dim CurRowGanttStartCol As Double
            Dim CurRowGanttEndCol As Double
            Dim CurRowTextCol As Long
            Dim CurRowIncidentCode As String

            ' Data rows run from 2 to numDataRows + 1.
            For row As Integer = 2 To numDataRows + 1
                CurRowFirstTextCol = _
                    CStr(exwsData.Cells(row, 1).value2)
                CurVehicleIdTextCol = _
                    CStr(exwsData.Cells(row, 2).value2)
                ' Value2 of the Start and End cells gives day fractions; empty cells on rows
                ' without a callout give 0, so those rows add no time and draw a zero-width block.
                CurRowGanttStartCol = _
                    CDbl(exwsData.Cells(row, 4).value2)
                CurRowGanttEndCol = _
                    CDbl(exwsData.Cells(row, 6).value2)
                CurRowHourArrowCol = _
                    CStr(exwsData.Cells(row, 8).value2)
                CurRowTextCol = _
                    CLng(exwsData.Cells(row, 3).value2)
                CurRowIncidentCode = _
                    CStr(exwsData.Cells(row, 7).value2)
                Dim CurrentApplianceClass As String = CStr(exwsData.Cells(row, 9).value2)

                ' A change of vehicle id starts a new lane below the previous one; with the sorted
                ' rows each vehicle gets one lane.
                If CurVehicleIdTextCol <> CurVehicleId Then
                    ' Start a new appliance
                    CurVehicleId = CurVehicleIdTextCol
                    ' Example: the third lane, index 2, has its top at 30 + 2 times 13 = 56.
                    topOfApplianceRow = titleheight + (currentStation * (headingheight + hgridheight + shiftheight))
                    ' Add rectangle to contain the text
                    Dim rect As Excel.Shape = ActiveChart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, heightColWidth, topOfApplianceRow, totalwidth - heightColWidth - bottomborderheight, headingheight)
                    ' Add text to shape, in italics when the appliance was not mobilised
                    setShapeText(rect, textJustification.LeftCentre, CurVehicleIdTextCol, CurRowTextCol = 0)
                    ' Give it a name
                    setShapeName(rect, String.Format("Appliance: {0} ({1})", CurVehicleIdTextCol, CurrentApplianceClass))
                    ' Add the shift
                    If includeShifts Then
                        addApplianceShift(ActiveChart, aShifts, mrTable, CurVehicleIdTextCol, strDay, totalwidth, topOfApplianceRow + headingheight, hourwidth, hgridheight)
                    End If
                    vehicleNames(currentStation) = CurVehicleIdTextCol
                    currentStation += 1
                End If
                ' The station label is drawn on the lane of its first vehicle, with a separator
                ' line at that lane's top edge.
                If CurRowFirstTextCol <> CurStationName Then
                    ' Start a new station
                    Dim rect As Excel.Shape = ActiveChart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, firstTextColWidth, topOfApplianceRow, heightColWidth - firstTextColWidth - bottomborderheight, headingheight)
                    setShapeText(rect, textJustification.LeftCentre, CurRowFirstTextCol, False)
                    setShapeName(rect, String.Format("Station: {0}", CurRowFirstTextCol))
                    CurStationName = CurRowFirstTextCol

                    ' Add the station separator
                    addStationSeparator(ActiveChart, firstTextColWidth, topOfApplianceRow, ExcelFormatting.ChartWidth - bottomborderheight)

                End If
                ' Add up the usage time
                vehicleUsage(currentStation - 1) += (CurRowGanttEndCol - CurRowGanttStartCol)

                ' Draw the block for the time in the incident now
                Dim blockShape As Excel.Shape = ActiveChart.Shapes.AddShape( _
                                Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                                totalwidth + (CurRowGanttStartCol * hourwidth), _
                                topOfApplianceRow, _
                                (hourwidth * (CurRowGanttEndCol - CurRowGanttStartCol)), _
                                headingheight)
                ' The block starts at timeline start plus start fraction times the width; a 06:00
                ' to 09:00 callout starts a quarter across and is an eighth wide, filled and
                ' outlined in its category's colour.
                blockShape.Fill.ForeColor.RGB = RGB(ExcelFormatting.IncidentCategoryR(CurRowHourArrowCol), _
                                ExcelFormatting.IncidentCategoryG(CurRowHourArrowCol), _
                                ExcelFormatting.IncidentCategoryB(CurRowHourArrowCol))
                blockShape.Line.ForeColor.RGB = RGB(ExcelFormatting.IncidentCategoryR(CurRowHourArrowCol), _
                                ExcelFormatting.IncidentCategoryG(CurRowHourArrowCol), _
                                ExcelFormatting.IncidentCategoryB(CurRowHourArrowCol))
                setShapeName(blockShape, String.Format("Appliance {0} attending {1} ({2})", CurVehicleIdTextCol, CurRowTextCol, CurRowIncidentCode))

                ' Update the progress bar every rowsProgressSteps rows
                If (row Mod rowsProgressSteps = 0) AndAlso (oForm.prgBar.Value < 90) Then
                    ' Cancel is checked only on progress steps, and leaving the loop also skips
                    ' the grid, totals and legend below.
                    oForm.prgBar.Value = oForm.prgBar.Value + 5
                    Application.DoEvents()
                    If oForm.CancelClicked Then
                        Exit For
                    End If
                End If
            Next

            ' Each finishing step runs only if Cancel has not been pressed.
            If Not oForm.CancelClicked Then
                ' Add the hour grid
                addDayGrid(ActiveChart, totalwidth, titleheight, hourwidth + totalwidth, titleheight + (numAppliances * (headingheight + hgridheight + shiftheight)))
                oForm.prgBar.Value = 93
                Application.DoEvents()
            End If

            If Not oForm.CancelClicked Then
                ' Add the duration of the resources usage
                addUsageTotals(ActiveChart, vehicleUsage, vehicleNames, numAppliances, hourwidth + totalwidth + bottomborderheight, titleheight, headingheight + hgridheight + shiftheight, headingheight)
                oForm.prgBar.Value = 96
                Application.DoEvents()
            End If

            If Not oForm.CancelClicked Then
                addDayChartLegend(ActiveChart, totalwidth, baseheight, rowAnnotationHeight, headingheight, hgridheight, bottomborderheight, includeShifts, listOfIncidentCategories, hasUncategorisedIncidents)
                oForm.prgBar.Value = 99
                Application.DoEvents()
            End If
        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Formats a shape as a plain label: text at size 10, the chosen alignment, a white fill made
    ''' fully transparent, a white outline, zero margins and optional italics.
    ''' </summary>
    Private Sub setShapeText(ByRef txtShape As Excel.Shape, ByVal justification As textJustification, ByVal text As String, ByVal italic As Boolean)
        txtShape.TextFrame.Characters().Text = text
        txtShape.TextFrame.Characters().Font.Color = 1
        txtShape.TextFrame.Characters().Font.Size = 10
        Select Case justification
            Case textJustification.LeftCentre
                txtShape.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                txtShape.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            Case textJustification.LeftTop
                txtShape.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                txtShape.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignTop
            Case textJustification.CentreTop
                txtShape.TextFrame.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                txtShape.TextFrame.VerticalAlignment = Excel.XlVAlign.xlVAlignTop
        End Select
        txtShape.Fill.ForeColor.RGB = RGB(255, 255, 255)
        ' Note transparency is a function of Excel version ...
        txtShape.Fill.Transparency = 1
        txtShape.Line.ForeColor.RGB = RGB(255, 255, 255)
        txtShape.TextFrame.MarginLeft = 0
        txtShape.TextFrame.MarginRight = 0
        txtShape.TextFrame.MarginTop = 0
        txtShape.TextFrame.MarginBottom = 0
        If (italic) Then
            txtShape.TextFrame.Characters().Font.Italic = True
        End If
    End Sub

    ''' <summary>
    ''' Draws the hour grid between x1 and x2 and from y1 down to y2: a solid line at y2, 25
    ''' vertical lines (solid at 0 and 24 hours, dotted between) and a 40-point-wide time label
    ''' centred under each.
    ''' </summary>
    Private Sub addDayGrid(ByVal chart As Excel.Chart, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        Try
            ' Create the top line
            Dim TLine As Excel.Shape = _
                chart.Shapes.AddLine(x1, y2, x2, y2)
            TLine.Line.ForeColor.RGB = RGB(0, 0, 0)
            TLine.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid

            ' Draw the vertical lines with the correct dash pattern
            Dim xinc As Single = (x2 - x1) / 24
            ' With x2 - x1 of 480 points each hour is 20 points wide; the loop runs to 24 so the
            ' closing line at midnight is drawn too.
            For hrCount As Integer = 0 To 24
                Dim HLine As Excel.Shape = _
                    chart.Shapes.AddLine(x1 + (hrCount * xinc), y1, x1 + (hrCount * xinc), y2)
                HLine.Line.ForeColor.RGB = RGB(0, 0, 0)
                If (hrCount = 0) Or (hrCount = 24) Then
                    HLine.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid
                Else
                    HLine.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineRoundDot
                End If
                ' Add the time label below the line
                Dim timeLabel As Excel.Shape = _
                    chart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, _
                                        x1 + (hrCount * xinc) - 20, y2 + 2, 40, 22)
                setShapeText(timeLabel, textJustification.CentreTop, String.Format("{0}:00", hrCount), False)
                setShapeName(timeLabel, String.Format("Time: {0:00}:00", hrCount))
            Next
        Catch ex As Exception
            topMostMsgBox(String.Format("Error creating grid{0}{1}", vbCrLf, ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Light grey dashed horizontal line across the chart at y.
    ''' </summary>
    Private Sub addStationSeparator(ByVal chart As Excel.Chart, ByVal xFrom As Single, ByVal y As Single, ByVal xTo As Single)
            Dim SLine As Excel.Shape = _
                chart.Shapes.AddLine(xFrom, y, xTo, y)
            SLine.Line.ForeColor.RGB = RGB(225, 225, 225)
            SLine.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSysDash

    End Sub

    ''' <summary>
    ''' Writes each lane's total as HH:mm:ss beside the grid, one per lane at yincrement spacing, in
    ''' italics when zero. Example: 0.125 of a day gives "03:00:00".
    ''' </summary>
    Private Sub addUsageTotals(ByVal chart As Excel.Chart, ByVal usageArray() As Double, ByVal applianceNames() As String, ByVal numAppliances As Integer, ByVal x As Single, ByVal y As Single, ByVal yincrement As Single, ByVal chartBarHeight As Single)
        For obs As Integer = 0 To numAppliances - 1
            Dim strTotalTime As String = String.Format("{0:HH:mm:ss}", Date.FromOADate(usageArray(obs)))
            Dim timeLabel As Excel.Shape = _
                chart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, _
                                        x, y + (yincrement * obs), 40, chartBarHeight)
            setShapeText(timeLabel, textJustification.LeftCentre, strTotalTime, strTotalTime = "00:00:00")
            setShapeName(timeLabel, String.Format("Appliance {0} usage: {1}", applianceNames(obs), strTotalTime))
        Next
    End Sub

    ''' <summary>
    ''' Legend below the lanes: title, then for each known category present on the day a colour bar
    ''' and its name, then optionally "No category" in the colours stored under "null", then the
    ''' grey "On Shift" bar. Each row is rowHeight below the last, and text boxes are chartCharWidth
    ''' wide per character.
    ''' </summary>
    Private Sub addDayChartLegend(ByVal chart As Excel.Chart, ByVal x As Single, ByVal y As Single, ByVal rowHeight As Single, ByVal barHeight As Single, ByVal chartShiftHeight As Single, ByVal chartCharWidth As Single, ByVal includeShifts As Boolean, ByVal listIncidentCategories As List(Of String), ByVal hasUncategorisedIncidents As Boolean)
        Try
            Dim timeLabel As Excel.Shape = _
                chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                                        x, y, chartCharWidth * 6, rowHeight - 4)
            setShapeText(timeLabel, textJustification.LeftCentre, "Legend", False)
            setShapeName(timeLabel, "Legend title")

            Dim barXOffset As Single = 50
            Dim barBottomOffset As Single = y

            ' Add the incident code legend
            For code As Integer = 0 To ExcelFormatting.IncidentCategoryCount - 1
                ' Iterates the categories in ExcelFormatting order, so the legend follows that
                ' order rather than the order seen on the day.
                If listIncidentCategories.Contains(ExcelFormatting.IncidentCategory(code)) Then
                    barBottomOffset = barBottomOffset + rowHeight

                    Dim barShape As Excel.Shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                                        x, barBottomOffset, barXOffset, barHeight)
                    Dim incCatString As String = ExcelFormatting.IncidentCategory(code)
                    barShape.Fill.ForeColor.RGB = RGB(ExcelFormatting.IncidentCategoryR(incCatString), _
                                    ExcelFormatting.IncidentCategoryG(incCatString), _
                                    ExcelFormatting.IncidentCategoryB(incCatString))
                    barShape.Line.ForeColor.RGB = RGB(ExcelFormatting.IncidentCategoryR(incCatString), _
                                                      ExcelFormatting.IncidentCategoryG(incCatString), _
                                                      ExcelFormatting.IncidentCategoryB(incCatString))
                    setShapeName(barShape, String.Format("Colour of {0} incidents", incCatString))

                    Dim legendText As Excel.Shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                              x + barXOffset + chartCharWidth, barBottomOffset - 2, _
                              incCatString.Length * chartCharWidth, rowHeight - 4)
                    setShapeText(legendText, textJustification.LeftTop, incCatString, False)
                    setShapeName(legendText, String.Format("Legend text: {0}", incCatString))
                End If
            Next
            If hasUncategorisedIncidents Then
                ' Add the uncategorised incident code
                barBottomOffset = barBottomOffset + rowHeight

                Dim barShape As Excel.Shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                                    x, barBottomOffset, barXOffset, barHeight)
                barShape.Fill.ForeColor.RGB = RGB(ExcelFormatting.IncidentCategoryR("null"), _
                                ExcelFormatting.IncidentCategoryG("null"), _
                                ExcelFormatting.IncidentCategoryB("null"))
                barShape.Line.ForeColor.RGB = RGB(ExcelFormatting.IncidentCategoryR("null"), _
                                                  ExcelFormatting.IncidentCategoryG("null"), _
                                                  ExcelFormatting.IncidentCategoryB("null"))
                setShapeName(barShape, "Incidents with no categorisation colour")

                Dim legendText As Excel.Shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                          x + barXOffset + chartCharWidth, barBottomOffset - 2, _
                          11 * chartCharWidth, rowHeight - 4)
                setShapeText(legendText, textJustification.LeftTop, "No category", False)
                setShapeName(legendText, "Legend text: No category")
            End If


            If includeShifts Then
                ' Add the shift code legend
                barBottomOffset += rowHeight

                Dim barShape As Excel.Shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                                    x, barBottomOffset, barXOffset, chartShiftHeight)
                ' The same grey as the bars drawn by addApplianceShift.
                barShape.Fill.ForeColor.RGB = RGB(192, 192, 192)
                barShape.Line.ForeColor.RGB = RGB(192, 192, 192)
                setShapeName(barShape, "Appliance on shift")
                Dim legendText As Excel.Shape = chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                          x + barXOffset + chartCharWidth, barBottomOffset - 2, _
                          6 * chartCharWidth, rowHeight - 4)
                setShapeText(legendText, textJustification.LeftTop, "On Shift", False)
                setShapeName(legendText, "Legend text: On Shift")
            End If
        Catch ex As Exception
            topMostMsgBox(String.Format("Error creating legend{0}{1}", vbCrLf, ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the vehicle's ShiftId in the model's resource table and, when exactly one value
    ''' comes back, draws a grey bar for each slot ClassShifts gives for that shift on this weekday,
    ''' from start to end fraction times width, just under the vehicle's label.
    ''' </summary>
    Private Sub addApplianceShift(ByVal chart As Excel.Chart, ByVal shifts As ClassShifts, ByVal mrTable As String, ByVal applianceId As String, _
                                  ByVal dayName As String, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal chartShiftHeight As Single)
        Try
            ' Quotes in the id are doubled so it stays inside the SQL string literal.
            Dim sqlExpression As String = String.Format("VehicleId='{0}'", If(applianceId, "").Replace("'", "''"))
            Dim shiftName As List(Of String) = readSingleRecordFromDatabase(mrTable, "ShiftId", sqlExpression, True)
            If shiftName.Count = 1 Then
                Dim lsStartDayOle As New List(Of Double)
                Dim lsEndDayOle As New List(Of Double)
                shifts.getShiftDaySlots(CInt(shiftName(0)), dayName, lsStartDayOle, lsEndDayOle)
                For shiftCount As Integer = 0 To lsStartDayOle.Count - 1
                    Dim barShape As Excel.Shape = chart.Shapes.AddShape( _
                        Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, _
                        x + (lsStartDayOle(shiftCount) * width), y, _
                                (width * (lsEndDayOle(shiftCount) - lsStartDayOle(shiftCount))), chartShiftHeight)
                    barShape.Fill.ForeColor.RGB = RGB(192, 192, 192)
                    barShape.Line.ForeColor.RGB = RGB(192, 192, 192)
                    setShapeName(barShape, String.Format("Appliance {0} on shift {1} to {2}", applianceId, Date.FromOADate(lsStartDayOle(shiftCount)).ToString("HH:mm:ss"), Date.FromOADate(lsEndDayOle(shiftCount)).ToString("HH:mm:ss")))
                Next
            End If
        Catch ex As Exception
            topMostMsgBox(String.Format("Error plotting shift{0}{1}", vbCrLf, ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception from renaming is swallowed so a naming problem never stops the drawing; the
    ''' names carry descriptive text only.
    ''' </summary>
    Private Sub setShapeName(ByVal shape As Excel.Shape, ByVal name As String)
        Try
            shape.Name = name
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stored as Yes or No and read back by the Load handler.
    ''' </summary>
    Private Sub CheckBoxNotMobilised_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxNotMobilised.CheckedChanged

        If Me.CheckBoxNotMobilised.Checked Then
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::IncludeNotMobilised$", "Yes")
        Else
            sisSetProfileStr(Me.sis, "WorkloadModeller::Analysis::UnitUtilisation::IncludeNotMobilised$", "No")
        End If

    End Sub

#End Region
End Class
