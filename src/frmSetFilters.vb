' Edits the workload modeller's data filters, each kept as profile strings through the map
' modeller held in sis: a "Yes"/"No" apply flag and a filter value for each kind (actual and
' original incident type, owning station, vehicle, on-or-after and before dates, life risk,
' spatial). Load copies the stored settings into the controls and disables those the database
' cannot support. Checkbox handlers write their flag back at once, and the date pickers store an
' Access date literal when they lose focus. The incident, station and vehicle buttons set the
' shared IncidentClass before opening frmFilter, then reread what that dialog stored. The spatial
' button marks each incident's SpatiallyIncluded column from a map selection, and the check button
' counts the rows that the current filters return.
Imports Talbenor.WorkloadModeller.sisLib
Imports VB = Microsoft.VisualBasic
Imports Talbenor.SIS.GisLink.Library

Public Class frmSetFilters
    ''' <summary>
    ''' Tells frmFilter which filter is being edited: 1 actual incident type, 2 original incident
    ''' type, 3 owning station, 4 vehicle. frmFilter is built with only sis, so each button sets
    ''' this value just before opening it.
    ''' </summary>
    Public Shared IncidentClass As Integer = 0

    ''' <summary>
    ''' Map modeller given to the constructor; every profile read and write and every map call below
    ''' goes through it.
    ''' </summary>
    Private sis As MapModeller

    Public Sub New(ByVal sisDesktop As MapModeller)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sis = sisDesktop
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the controls from the profile. Nothing is loaded unless a database is open.
    ''' </summary>
    Private Sub frmSetFilters_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim sMsg As String
        Dim IncludeCount As Long
        Dim ExcludeCount As Long

        ' Closing from inside Load needs the Exit Sub as well, so that no further profile reads or
        ' record counts run against a closed database.
        If Not DatabaseOpen(sis) Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        Me.Text = "Set data filters - " & GetFileNameFromFullPath(DatabaseName)

        ' A box is checked only when the stored text is exactly "Yes"; a missing key reads as
        ' "No". Checking a box here fires its CheckedChanged handler, which writes the same "Yes"
        ' back, so loading changes no stored value.
        chkIncidentActual.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No") = "Yes")
        chkIncidentOriginal.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No") = "Yes")
        chkStation.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No") = "Yes")
        chkVehicle.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No") = "Yes")
        chkDateOnAfter.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No") = "Yes")
        chkDateBefore.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No") = "Yes")
        chkSpatial.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No") = "Yes")

        ' Filter text is shown exactly as stored, and is empty when no filter has been set.
        txtIncidentActual.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")
        txtIncidentOriginal.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")
        txtStation.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")
        txtVehicle.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")

        ' An unreadable stored date leaves the picker at its default. Each date is read on its
        ' own, so one that throws does not stop the other.
        Try
            Dim sDate As String
            sDate = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", "")
            If sDate <> "" Then
                dtpOnAfter.Value = DateFromAccessDate(sDate)
            End If
        Catch ex As Exception
        End Try
        Try
            Dim sDate As String
            sDate = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", "")
            If sDate <> "" Then
                dtpBefore.Value = DateFromAccessDate(sDate)
            End If
        Catch ex As Exception

        End Try

        ' Long format matters beyond display: AccessDateFromTimePicker parses the picker's Text
        ' and expects a month name in it.
        dtpOnAfter.Format = DateTimePickerFormat.Long
        dtpBefore.Format = DateTimePickerFormat.Long

        ' The count is taken over the table followed by a WHERE clause; -1 and 0 are the Access
        ' true and false values, so a row holding any other value, such as null, is in neither
        ' count.
        ExcludeCount = CountRecords("tblIncidents WHERE SpatiallyIncluded=0")
        IncludeCount = CountRecords("tblIncidents WHERE SpatiallyIncluded=-1")

        txtSpatial.Text = "Included: " & IncludeCount & "; Excluded: " & ExcludeCount

        ' An unknown data model only raises a warning; the form still loads.
        sMsg = gvDataModel.ToUpper
        If sMsg <> "WMFS" AndAlso sMsg <> "GENERIC" Then MsgBox("Unrecognised data model: " & gvDataModel, MsgBoxStyle.Critical, gvMsgBoxTitle)

        If Not gvCompatHasIncidentTypeActual Then
            cmdSetFilterIncidentActual.Enabled = False
            chkIncidentActual.Enabled = False
        End If

        ' Owning-station filtering is offered only when the incident data carries owning stations.
        If Not IncidentsHaveOwningStations() Then
            chkStation.Enabled = False
            cmdSetFilterStation.Enabled = False
        End If

        ' Life-risk settings are read only when the data supports them; otherwise those controls
        ' keep their designer values and are disabled.
        If Not gvCompatHasLifeRisk Then
            chkLifeRisk.Enabled = False
            txtLifeRisk.Enabled = False
            cmdSetFilterLifeRisk.Enabled = False
        Else
            txtLifeRisk.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")
            chkLifeRisk.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No") = "Yes")
        End If

        SetDateToolTips()
    End Sub

    ''' <summary>
    ''' The dialog is modal, so the profile is reread only after it closes. The text box then shows
    ''' whatever frmFilter stored, or the old value if nothing changed.
    ''' </summary>
    Private Sub cmdSetFilterIncident_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetFilterIncidentActual.Click
        IncidentClass = 1
        Dim frm As New frmFilter(sis)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        txtIncidentActual.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")
    End Sub

    ''' <summary>
    ''' Same pattern as the actual-type button, with class 3 and the owning-station key.
    ''' </summary>
    Private Sub cmdSetFilterStation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetFilterStation.Click
        IncidentClass = 3
        Dim frm As New frmFilter(sis)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        txtStation.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")
    End Sub

    ''' <summary>
    ''' No save step exists: each flag is written to the profile as soon as its box changes, and
    ''' closing the form keeps every change.
    ''' </summary>
    Private Sub cbIncidentOriginal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIncidentOriginal.CheckedChanged
        If chkIncidentOriginal.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No")
        End If
    End Sub

    Private Sub cbIncidentActual_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIncidentActual.CheckedChanged
        If chkIncidentActual.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No")
        End If
    End Sub

    ''' <summary>
    ''' The key spelling must match the one read in Load exactly, or the checkbox would not
    ''' round-trip.
    ''' </summary>
    Private Sub chkStation_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkStation.CheckedChanged
        If chkStation.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No")
        End If
    End Sub

    Private Sub chkVehicle_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkVehicle.CheckedChanged
        If chkVehicle.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern with class 4 and the vehicle key.
    ''' </summary>
    Private Sub cmdSetFilterVehicle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetFilterVehicle.Click
        IncidentClass = 4
        Dim frm As New frmFilter(sis)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        txtVehicle.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")
    End Sub

    ''' <summary>
    ''' Same pattern with class 2 and the original-type key.
    ''' </summary>
    Private Sub cmdSetFilterIncidentOriginal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetFilterIncidentOriginal.Click
        IncidentClass = 2
        Dim frm As New frmFilter(sis)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        txtIncidentOriginal.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")
    End Sub

    ''' <summary>
    ''' When the filter is turned on and no date is stored yet, the picker's current date is saved.
    ''' Without this the filter would be applied with an empty date if the picker were never
    ''' focused. A date that is already stored is left for the Leave handler to replace.
    ''' </summary>
    Private Sub chkDateOnAfter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDateOnAfter.CheckedChanged
        If chkDateOnAfter.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "Yes")
            If sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", "") = "" Then
                sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", AccessDateFromTimePicker(dtpOnAfter.Text))
            End If
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No")
        End If
    End Sub

    Private Sub chkDateBefore_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDateBefore.CheckedChanged
        If chkDateBefore.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "Yes")
            If sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", "") = "" Then
                sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", AccessDateFromTimePicker(dtpBefore.Text))
            End If
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No")
        End If
    End Sub

    ''' <summary>
    ''' Turns the picker's Long-format text into an Access date literal, month first inside #
    ''' delimiters. Example: "05 March 2024" becomes "#03/05/2024#". Every space-separated
    ''' token is examined with commas trimmed, and a weekday name is skipped.
    ''' </summary>
    Private Function AccessDateFromTimePicker(ByVal dtpValue As String) As String
        ' Example: "Tuesday, 05 March 2024" splits into "Tuesday,", "05", "March" and "2024". Pass
        ' one skips TUE and sets "#03/", pass two sets "05/", and pass three sets "2024#". A part
        ' that is never found keeps its placeholder ("mm", "dd" or "yy") in the result.
        Dim Arr() As String = Split(dtpValue, " ")

        Dim M As String = "mm"
        Dim D As String = "dd"
        Dim Y As String = "yy"

        Dim val As String
        Dim MO As String

        ' Pass one looks only at non-numeric tokens, to find the month.
        For n As Integer = 0 To Arr.GetUpperBound(0)
            val = Arr(n).Trim(","c)
            If Not IsNumeric(val) Then
                ' The month matches on its first three letters, ignoring case. If a later
                ' non-numeric token is neither a month nor a weekday, a message is shown but the earlier match is
                ' kept.
                MO = UCase(VB.Left(val, 3))
                Select Case MO
                    Case "JAN"
                        M = "#01/"
                    Case "FEB"
                        M = "#02/"
                    Case "MAR"
                        M = "#03/"
                    Case "APR"
                        M = "#04/"
                    Case "MAY"
                        M = "#05/"
                    Case "JUN"
                        M = "#06/"
                    Case "JUL"
                        M = "#07/"
                    Case "AUG"
                        M = "#08/"
                    Case "SEP"
                        M = "#09/"
                    Case "OCT"
                        M = "#10/"
                    Case "NOV"
                        M = "#11/"
                    Case "DEC"
                        M = "#12/"
                    Case "MON", "TUE", "WED", "THU", "FRI", "SAT", "SUN"
                    Case Else
                        MsgBox("Invalid month in 'AccessDateFromTimePicker'", MsgBoxStyle.Critical, gvMsgBoxTitle)
                End Select
            End If
        Next

        ' Pass two takes the day from numeric tokens of one or two characters; if several match,
        ' the last one wins.
        For n As Integer = 0 To Arr.GetUpperBound(0)
            val = Arr(n).Trim(","c)
            If IsNumeric(val) And Len(val) <= 2 Then
                D = val & "/"
            End If
        Next

        ' Pass three takes the year from a numeric token of exactly four characters.
        For n As Integer = 0 To Arr.GetUpperBound(0)
            val = Arr(n).Trim(","c)
            If IsNumeric(val) And Len(val) = 4 Then
                Y = val & "#"
            End If
        Next

        Return M & D & Y
    End Function

    ''' <summary>
    ''' Runs whenever focus leaves the picker, whether or not the date filter is on, so a chosen
    ''' date survives turning the filter off and on again.
    ''' </summary>
    Private Sub dtpOnAfter_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles dtpOnAfter.Leave
        sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", AccessDateFromTimePicker(dtpOnAfter.Text))
    End Sub

    Private Sub dtpBefore_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles dtpBefore.Leave
        sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", AccessDateFromTimePicker(dtpBefore.Text))
    End Sub

    ''' <summary>
    ''' Builds a filtered view of the association table twice, first with the flag False and then
    ''' with it True. Each view is counted and dropped, and the two counts are reported as incidents
    ''' and callouts. An empty view name ends the handler without a message.
    ''' </summary>
    Private Sub cmdCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCheck.Click
        Dim IncidentCount As Long = 0
        Dim CalloutCount As Long = 0
        Dim TableName As String = "tblIncidentApplianceAssociation"

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim ViewName As String = CreateFilteredView(sis, TableName, False, "")
        If ViewName <> "" Then
            IncidentCount = CountRecords(ViewName)
            ' Each view is needed only for its count and is dropped before the next one is
            ' created.
            ExecuteSql("DROP VIEW " & ViewName)

            ViewName = CreateFilteredView(sis, TableName, True, "")
            If ViewName <> "" Then
                CalloutCount = CountRecords(ViewName)
                ExecuteSql("DROP VIEW " & ViewName)


                Dim sb As New System.Text.StringBuilder

                sb.Append("The set filters applied to the historic data will return:")
                sb.Append(vbCrLf)
                sb.Append(IncidentCount)
                ' Singular or plural wording is chosen from the count, for example "1 Incident"
                ' but "0 Incidents".
                If IncidentCount = 1 Then
                    sb.Append(" Incident")
                Else
                    sb.Append(" Incidents")
                End If
                sb.Append(vbCrLf)
                sb.Append(CalloutCount)
                If CalloutCount = 1 Then
                    sb.Append(" Callout")
                Else
                    sb.Append(" Callouts")
                End If
                sb.Append(vbCrLf)
                sb.Append(vbCrLf)
                sb.Append("Would you like to create a ViewPoint table in the database of these?")

                ' The pointer is restored before the modal question so the user does not see a
                ' busy cursor while answering.
                System.Windows.Forms.Cursor.Current = Cursors.Default

                ' Answering Yes only opens frmViewName; any table is created from that dialog.
                If MsgBox(sb.ToString(), MsgBoxStyle.YesNo, gvMsgBoxTitle) = vbYes Then
                    Dim frm As New frmViewName(sis)
                    frm.StartPosition = FormStartPosition.CenterScreen
                    frm.ShowDialog()
                End If
            End If
        End If
    End Sub

    Private Sub chkSpatial_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSpatial.CheckedChanged
        If chkSpatial.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No")
        End If
    End Sub

    ''' <summary>
    ''' Marks every incident as inside or outside the selected map area. It makes a locus from the
    ''' selection, overlays incident points read from tblIncidents, scans in both locus test modes
    ''' and keeps the mode that lists fewer points. It sets every row to one value and then flips
    ''' the listed rows to the other.
    ''' </summary>
    Private Sub cmdSetSpatialFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetSpatialFilter.Click
        'Create a locus from the selection
        'Add a Point overlay which selects on the Access query
        'Pass the locus to the layer, so it can scan against it

        Dim IncludeText As String = "-1"
        Dim ExcludeText As String = "0"

        Dim nId As Integer
        Dim IncludeCount As Long
        Dim ExcludeCount As Long
        Dim IndsArr() As String

        ' With nothing selected, the handler stops before any locus, overlay or database change is
        ' made.
        If sisGetNumSel(sis) = 0 Then
            MsgBox("No Items selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If CreateLocusFromSelection(sis, "IasSpatialMaskLocus") Then
            ' This overlay number is used for every overlay call that follows, and the overlay is
            ' removed once the incident numbers have been read.
            nId = sisGetInt(sis, 4, 0, "_nOverlay&")

            'Create a postgres or access overlay!
            Try
                ' The recordset maps IncidentNo as text and Easting and Northing as the point's X
                ' and Y. If it fails, the handler stops before any overlay exists.
                sisDefineRecordset(sis, "SisRs", "ADO;" & AccessConString, _
                    "tblIncidents,tblIncidents,tblIncidents", _
                    "IncidentNo,Easting,Northing", _
                    "IncidentNo$,X#,Y#", _
                    "")
            Catch ex As Exception
                MsgBox("Error creating recordset:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
                Exit Sub
            End Try
            Try
                sisCreateDbPointOverlay(sis, nId, gvCrs, "SisRs", "Point", 1, 2, -1, -1, -1, 0, 2000000.0)
            Catch ex As Exception
                MsgBox("Error creating overlay:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
                Exit Sub
            End Try

            txtSpatial.Text = "Scanning data..."
            ' DoEvents lets the label repaint before the long scan blocks the interface.
            Application.DoEvents()

            sisSetOverlayLocus(sis, nId, "IasSpatialMaskLocus")
            sisRefreshDataset(sis, sisGetInt(sis, 5, nId, "_nDataset&"))

            ' Find out if the selection is the inside set or the outside set
            ' We have to loop through the incedents to set as SpatiallyIncluded = my Access Query
            Dim nInsideCount As Long = sisScanOverlay(sis, "Outside", nId, "", "IasSpatialMaskLocus")

            ' Try reversing the mode
            sisChangeLocusTestMode(sis, "IasSpatialMaskLocus", 2, 2)
            sisSetOverlayLocus(sis, nId, "IasSpatialMaskLocus")
            sisRefreshDataset(sis, sisGetInt(sis, 5, nId, "_nDataset&"))

            ' Example: if the first mode lists 800 points and the reversed mode lists 200, the
            ' reversed mode is kept; every row is set to 0 and the 200 listed rows are set to -1.
            ' If the first mode lists 200 and the reversed mode 800, the first mode is restored;
            ' every row is set to -1 and the 200 listed rows are set to 0.
            If sisScanOverlay(sis, "Outside", nId, "", "IasSpatialMaskLocus") < nInsideCount Then
                IncludeText = "0"
                ExcludeText = "-1"
            Else
                sisChangeLocusTestMode(sis, "IasSpatialMaskLocus", 1, 2)
                sisSetOverlayLocus(sis, nId, "IasSpatialMaskLocus")
            End If

            ' Scan the points OUTSIDE the locus
            sisOpenOverlayCursor(sis, "OutsideCursor", nId, "IncidentNo$", -1)

            ' Incident numbers come back comma-joined, with "NULL" in place of null values, and as
            ' an empty string when no point is listed.
            Dim sInds As String = sisGetCursorValues(sis, "OutsideCursor", 0, 0, ",", "NULL")
            sisCloseCursor(sis, "OutsideCursor")
            ' The overlay is closed and removed before the database updates, so only the collected
            ' numbers are carried forward.
            sisRemoveOverlay(sis, nId)

            txtSpatial.Text = "Masking Incidents..."
            Application.DoEvents()

            IndsArr = Split(sInds, ",")
            ' The bulk update runs first so that every row has a value before the listed rows are
            ' flipped. If it fails, no per-row update is attempted.
            Dim query As String = CStr("UPDATE tblIncidents SET SpatiallyIncluded = " & IncludeText)
            If Not ExecuteSql(query) Then
                System.Windows.Forms.Cursor.Current = Cursors.Default
                Exit Sub
            End If

            ' Splitting an empty string still gives one empty element, so the guard stops an
            ' UPDATE from running with no incident number.
            If sInds <> "" Then
            For i As Integer = 0 To IndsArr.GetUpperBound(0)
                query = CStr("UPDATE tblIncidents SET SpatiallyIncluded = " & ExcludeText & " WHERE IncidentNo = " & IndsArr(i))

                If Not ExecuteSql(query) Then
                    Exit Sub
                End If
            Next
            End If

            txtSpatial.Text = ""

            ' The counts are taken again from the table rather than from the scan, so they also
            ' reflect rows that matched neither value.
            ExcludeCount = CountRecords("tblIncidents WHERE SpatiallyIncluded=0")
            IncludeCount = CountRecords("tblIncidents WHERE SpatiallyIncluded=-1")

            Dim sb As New System.Text.StringBuilder
            sb.Append("In the historic data...")
            sb.Append(vbCrLf)
            sb.Append(IncludeCount)
            If IncludeCount = 1 Then
                sb.Append(" is included by the mask, and")
            Else
                sb.Append(" are included by the mask, and")
            End If

            sb.Append(vbCrLf)
            sb.Append(ExcludeCount)
            If ExcludeCount = 1 Then
                sb.Append(" is excluded by the mask")
            Else
                sb.Append(" are excluded by the mask")
            End If

            txtSpatial.Text = "Included: " & IncludeCount & "; Excluded: " & ExcludeCount

            System.Windows.Forms.Cursor.Current = Cursors.Default

            MsgBox(sb.ToString(), MsgBoxStyle.Information, gvMsgBoxTitle)
        End If
    End Sub

    ''' <summary>
    ''' Life risk has its own dialog; the stored value is reread after it closes, as with the other
    ''' filter buttons.
    ''' </summary>
    Private Sub cmdSetFilterLifeRisk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetFilterLifeRisk.Click
        Dim frm As New frmSetLifeRisk(sis)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        txtLifeRisk.Text = sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")
    End Sub

    Private Sub chkLifeRisk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkLifeRisk.CheckedChanged
        If chkLifeRisk.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No")
        End If
    End Sub

    ''' <summary>
    ''' Shows the earliest and latest incident dates beside the pickers, for example "(05 March
    ''' 2024)". Both labels are hidden first and shown only when GetDateRange returns a minimum date
    ''' above the OLE zero point. An unset Date converts to 0, and an exception also leaves both
    ''' labels hidden.
    ''' </summary>
    Public Sub SetDateToolTips()
        Dim dMinDate As Date = Nothing
        Dim dMaxDate As Date = Nothing

        LabelEarliest.Visible = False
        LabelLatest.Visible = False

        Try
            GetDateRange(dMinDate, dMaxDate)
            If dMinDate.ToOADate() > 0.0 Then
                LabelEarliest.Text = "(" & Format(dMinDate, "dd MMMM yyyy") & ")"
                LabelLatest.Text = "(" & Format(dMaxDate, "dd MMMM yyyy") & ")"

                LabelEarliest.Visible = True
                LabelLatest.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
