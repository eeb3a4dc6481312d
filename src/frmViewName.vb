' Dialog that lets the user build an incidents table, a callouts table or both from filtered
' views, name each one, and choose whether each is loaded as a map overlay with hotspots.
' frmViewName_Load restores the ticks and names from the profile held through the MapModeller. The
' CheckedChanged handlers keep the dependent controls enabled only while their parent box allows
' them. cmdSave_Click writes every choice back to the profile first, then calls CreateTable once
' for each ticked data set, and saves a table's name only when that table was built. Save and load
' must use the same profile key strings, or a setting will read back as its default.
Imports Talbenor.SIS.GisLink.Library

Public Class frmViewName
    ''' <summary>
    ''' Map modeller passed in by the caller; every profile read and write, filtered view and
    ''' overlay call in this form goes through it.
    ''' </summary>
    Private sis As MapModeller

    ''' <summary>
    ''' The MapModeller must be stored before the form is shown, because frmViewName_Load reads the
    ''' profile through it.
    ''' </summary>
    Public Sub New(ByVal sisDesktop As MapModeller)
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        sis = sisDesktop
    End Sub

    ''' <summary>
    ''' Closes without writing any profile setting or building a table.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        'Creates the Incidents query nominated by the form.
        'Stores its name in the User.ini

        'Status flag
        Dim FlgOk As Boolean = False

        ' With neither box ticked there is nothing to build, so it returns before any profile
        ' setting is written and before the wait cursor is shown.
        If Not chkIncidents.Checked And Not chkCallouts.Checked Then
            MsgBox("You have not selected either Incident or Callout data options", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        'store the overlay check box value
        If chkAddOverlay.Checked Then
            ' The key must match the one read in frmViewName_Load character for character, or the
            ' tick would always come back as its 'Yes' default.
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::LoadViewAsOveray$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::LoadViewAsOveray$", "No")
        End If
        If chkAddCalloutsOverlay.Checked Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::LoadCalloutsViewAsOverlay$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::LoadCalloutsViewAsOverlay$", "No")
        End If

        'Store whether the incidents/callouts flag checked..
        If chkCallouts.Checked Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCreateCalloutsTable$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCreateCalloutsTable$", "No")
        End If
        If chkIncidents.Checked Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCreateIncidentsTable$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCreateIncidentsTable$", "No")
        End If

        ' The same Yes/No pattern, with a reused string. The hotspot flags are saved even when
        ' their box is disabled, and frmViewName_Load restores a tick only if the matching overlay
        ' box is ticked too.
        Dim FlgStr As String = "Yes"
        If Not CheckBoxAddHotspotsIncidents.Checked Then FlgStr = "No"
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::CreateIncidentHotspots$", FlgStr)
        FlgStr = "Yes"
        If Not CheckBoxAddHotspoCallouts.Checked Then FlgStr = "No"
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::CreateCalloutHotspots$", FlgStr)

        'Create the Incidents table
        If chkIncidents.Checked Then
            ' Callsigns is False here, so CreateTable takes its SELECT INTO path. The name is
            ' saved only on a True result, so a rejected name leaves the last good one in the
            ' profile.
            If CreateTable(txtViewName.Text, chkAddOverlay.Checked, False, CheckBoxAddHotspotsIncidents.Checked) Then
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewIncidentsTableName$", txtViewName.Text)
            Else
                ' FlgOk here marks a failure: once it is set, the form stays open at the end so
                ' the user can correct the input.
                FlgOk = True
            End If
        End If

        'Create the Callouts table
        If chkCallouts.Checked Then
            ' Callsigns is True here, which is the join path in CreateTable. Both tables are
            ' attempted even if the incidents one failed; for example, a blank incident name with
            ' a valid callout name still builds and saves the callout table but leaves the form
            ' open.
            If CreateTable(txtCalloutsViewName.Text, chkAddCalloutsOverlay.Checked, True, CheckBoxAddHotspoCallouts.Checked) Then
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCalloutsTableName$", txtCalloutsViewName.Text)
            Else
                FlgOk = True
            End If
        End If

        Cursor.Current = Cursors.Default

        If Not FlgOk Then Me.Close()

    End Sub
    ''' <summary>
    ''' Returns True once the name passes the checks and the user has not declined an overwrite,
    ''' whatever the callsign insert outcome. Returns False on a blank, reserved or invalid name, a declined
    ''' overwrite, or a failed CREATE TABLE or SELECT INTO. FlgOk only decides whether the overlay is loaded.
    ''' </summary>
    Private Function CreateTable(ByVal NewTableName As String, ByVal createOverlay As Boolean, ByVal Callsigns As Boolean, ByVal withHotspots As Boolean) As Boolean
        'Creates the View
        'Adds the table to the GIS
        Dim FlgOk As Boolean = False
        Dim ErrType As String = "Incident"
        ' ErrType only changes the wording of the messages below, naming which of the two data
        ' sets the bad input belongs to.
        If Callsigns Then ErrType = "Callsign"

        If NewTableName = "" Then
            MsgBox("Please enter a table name for the " & ErrType & " data", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
        Else
            Dim sqlStr As String
            ' Case-insensitive test on the first three characters: 'tblRuns' and 'QryX' are
            ' refused, while a name shorter than three letters such as 'tb' passes, because Left
            ' returns the whole string.
            If UCase(Strings.Left(NewTableName, 3)) = "TBL" Or UCase(Strings.Left(NewTableName, 3)) = "QRY" Then
                MsgBox("Sorry, that table name is not allowed for the " & ErrType & " data", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Else
                'If user has changed the table name then ditch any existing table with the new table's name
                'Check whether the table has already been created
                If Not TableNameOk(NewTableName) Then
                    MsgBox("Table name is not valid for " & ErrType & " data" & vbCrLf & "(Can contain alphanumeric and _ characters only)", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Else
                    ' Declining the overwrite leaves through Exit Function with the result still
                    ' at its default False, so the caller keeps the form open and does not save
                    ' the name.
                    If AccessTableExists(NewTableName) Then
                        If topMostMsgBox(String.Format("Table {0} already exists", NewTableName) & vbCrLf & "OK to overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Question, gvMsgBoxTitle) = MsgBoxResult.No Then Exit Function
                    End If
                    Dim IncidentAlias As String = "tblIncidentApplianceAssociation"
                    ' The DROP runs whether or not the table exists, and its result is not
                    ' checked, so a missing table does not stop the build.
                    sqlStr = "DROP TABLE " & NewTableName
                    ExecuteSql(sqlStr, False)

                    If Callsigns Then
                        'Add the Assigned, Mobilisation etc
                        'Fresh incident list
                        Dim aliasCallouts As String = CreateFilteredView(sis, IncidentAlias, True, "FilterCallOutsView")
                        Dim aliasIncidents As String = CreateFilteredView(sis, IncidentAlias, False, "FilterIncidentsView")

                        ' COUNTER gives RecordId an autonumber, which is why the INSERT column
                        ' list leaves it out.
                        Dim CreateStr As String = "CREATE TABLE " & NewTableName & " (" _
                        & "RecordId COUNTER, " _
                        & "IncidentNo LONG, " _
                        & "Easting DOUBLE, " _
                        & "Northing DOUBLE, " _
                        & "OwningStation TEXT(255), " _
                        & "IncidentTypeOriginal TEXT(255), " _
                        & "Assigned DATE, " _
                        & "Mobilised DATE, " _
                        & "InAttendance DATE, " _
                        & "Released DATE, " _
                        & "VehicleClassPk INTEGER, " _
                        & "AssignedDayOfWeek TEXT(10), " _
                        & "AssignedDate DATE, " _
                        & "AssignedTime DATE, " _
                        & "ReleasedDayOfWeek TEXT(10), " _
                        & "ReleasedDate DATE, " _
                        & "ReleasedTime DATE, " _
                        & "HistoricVehicleId TEXT(255), " _
                        & "LifeRiskCategory TEXT(255) ) "
                        ' On failure both views are dropped before leaving, so they do not remain,
                        ' and the function returns False.
                        If Not ExecuteSql(CreateStr, True) Then
                            'delete the views
                            ExecuteSql("DROP VIEW " & aliasIncidents, True)
                            ExecuteSql("DROP VIEW " & aliasCallouts, True)
                            Exit Function
                        End If


                        Dim InsertStr As New System.Text.StringBuilder
                        InsertStr.Append("INSERT INTO ")
                        InsertStr.Append(NewTableName)
                        '
                        ' Add the appliance route information
                        '
                        If gvCompatHasLifeRisk = True Then

                            ' LifeRiskCategory is copied only when gvCompatHasLifeRisk is True;
                            ' otherwise the column, which the CREATE always defines, is left
                            ' empty. Each SELECT list must stay in the same order as its column
                            ' list.
                            InsertStr.Append(" (IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Assigned, Mobilised, InAttendance, Released, VehicleClassPk, AssignedDayOfWeek, AssignedDate, AssignedTime, ReleasedDayOfWeek, ReleasedDate, ReleasedTime, HistoricVehicleId, LifeRiskCategory) ")
                            ' HistoricVehicleId takes the callout's VehicleId, and VehicleClassPk
                            ' comes from tblVehicleClasses by way of the appliance.
                            InsertStr.Append("SELECT FilterIncidentsView.IncidentNo, FilterIncidentsView.Easting, FilterIncidentsView.Northing, FilterIncidentsView.OwningStation, FilterIncidentsView.IncidentTypeOriginal, FilterCallOutsView.Assigned, FilterCallOutsView.Mobilised, FilterCallOutsView.InAttendance, FilterCallOutsView.Released, tblVehicleClasses.VehicleClassPk, FilterCallOutsView.AssignedDayOfWeek, FilterCallOutsView.AssignedDate, FilterCallOutsView.AssignedTime, FilterCallOutsView.ReleasedDayOfWeek, FilterCallOutsView.ReleasedDate, FilterCallOutsView.ReleasedTime, FilterCallOutsView.VehicleId, FilterIncidentsView.LifeRiskCategory ")
                        Else
                            InsertStr.Append(" (IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Assigned, Mobilised, InAttendance, Released, VehicleClassPk, AssignedDayOfWeek, AssignedDate, AssignedTime, ReleasedDayOfWeek, ReleasedDate, ReleasedTime, HistoricVehicleId) ")
                            InsertStr.Append("SELECT FilterIncidentsView.IncidentNo, FilterIncidentsView.Easting, FilterIncidentsView.Northing, FilterIncidentsView.OwningStation, FilterIncidentsView.IncidentTypeOriginal, FilterCallOutsView.Assigned, FilterCallOutsView.Mobilised, FilterCallOutsView.InAttendance, FilterCallOutsView.Released, tblVehicleClasses.VehicleClassPk, FilterCallOutsView.AssignedDayOfWeek, FilterCallOutsView.AssignedDate, FilterCallOutsView.AssignedTime, FilterCallOutsView.ReleasedDayOfWeek, FilterCallOutsView.ReleasedDate, FilterCallOutsView.ReleasedTime, FilterCallOutsView.VehicleId ")
                        End If

                        ' All joins are inner joins: incidents to callouts on IncidentNo, callouts
                        ' to tblAppliances on VehicleId, and appliances to tblVehicleClasses on
                        ' the class key. One row is written per matched callout, so an incident
                        ' with three callouts gives three rows, and a callout whose vehicle has no
                        ' appliance or class row is dropped. The parentheses give the nesting
                        ' Access SQL needs when more than two tables are joined.
                        InsertStr.Append(" FROM (FilterIncidentsView INNER JOIN (FilterCallOutsView INNER JOIN tblAppliances ON FilterCallOutsView.VehicleId = tblAppliances.VehicleId) ON FilterIncidentsView.IncidentNo = FilterCallOutsView.IncidentNo) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk")


                        FlgOk = ExecuteSql(InsertStr.ToString(), True)
                        'delete the view (views)
                        ExecuteSql("DROP VIEW " & aliasIncidents, True)
                        ExecuteSql("DROP VIEW " & aliasCallouts, True)
                    Else
                        Dim aliasIncidents As String = CreateFilteredView(sis, IncidentAlias, False, "FilterIncidentsView")
                        Dim Insertstr As New System.Text.StringBuilder
                        ' SELECT INTO makes the new table from every column of the filtered
                        ' incident view, so its layout follows the view rather than a fixed
                        ' CREATE.
                        Insertstr.Append("SELECT * INTO ")
                        Insertstr.Append(NewTableName)
                        Insertstr.Append(" FROM ")
                        Insertstr.Append(aliasIncidents)

                        FlgOk = ExecuteSql(Insertstr.ToString(), True)
                        'delete the view
                        ExecuteSql("DROP VIEW " & aliasIncidents, False)
                        ' The view is dropped before this check, so a failed copy leaves no view
                        ' behind when the function returns False.
                        If Not FlgOk Then Exit Function
                    End If

                    If FlgOk Then
                        If createOverlay Then
                            ' The hotspot layer is built from the overlay index returned here, so
                            ' hotspots are only made when an overlay is loaded; a ticked hotspot
                            ' box with createOverlay False does nothing.
                            Dim tIndex As Integer = LoadViewPointsOverlay(sis, NewTableName, "", True)

                            If (withHotspots) Then
                                CreateHotspotOverlay(sis, tIndex)
                            End If

                        End If
                    End If
                    CreateTable = True
                End If
            End If
        End If

    End Function

    Private Sub frmViewName_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each missing setting defaults to 'Yes', so on first use all four boxes start ticked and
        ' both name boxes start empty.
        chkAddOverlay.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::LoadViewAsOveray$", "Yes") = "Yes"
        chkAddCalloutsOverlay.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::LoadCalloutsViewAsOverlay$", "Yes") = "Yes"
        chkIncidents.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCreateIncidentsTable$", "Yes") = "Yes"
        chkCallouts.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCreateCalloutsTable$", "Yes") = "Yes"

        txtViewName.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewIncidentsTableName$", "")
        txtCalloutsViewName.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::frmViewCalloutsTableName$", "")

        ' Setting Checked above raises CheckedChanged only when the value actually changes, so
        ' these blocks disable the controls directly for the case where no handler ran.
        If Not chkCallouts.Checked Then
            txtCalloutsViewName.Enabled = False
            chkAddCalloutsOverlay.Enabled = False
            Label2.Enabled = False
        End If
        If Not chkIncidents.Checked Then
            txtViewName.Enabled = False
            chkAddOverlay.Enabled = False
            Label1.Enabled = False
        End If

        ' Runs after the handlers, which may enable a hotspot box whose overlay box is disabled.
        ' The hotspot box is usable only when its overlay box is both ticked and enabled.
        CheckBoxAddHotspotsIncidents.Enabled = chkAddOverlay.Checked And chkAddOverlay.Enabled
        ' The stored hotspot flag counts only when the overlay box is ticked; for example, overlay
        ' 'No' with hotspots 'Yes' restores an unticked hotspot box.
        CheckBoxAddHotspotsIncidents.Checked = chkAddOverlay.Checked And (sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::CreateIncidentHotspots$", "Yes") = "Yes")

        CheckBoxAddHotspoCallouts.Enabled = chkAddCalloutsOverlay.Checked And chkAddCalloutsOverlay.Enabled
        CheckBoxAddHotspoCallouts.Checked = chkAddCalloutsOverlay.Checked And (sisLib.sisGetProfileStr(sis, "WorkloadModeller::ViewForm::CreateCalloutHotspots$", "Yes") = "Yes")

    End Sub

    Private Sub chkCallouts_CheckedChanged(sender As Object, e As EventArgs) Handles chkCallouts.CheckedChanged
        ' Ticking or clearing Callouts switches its name box, overlay box, label and hotspot box
        ' together; the hotspot box is enabled here without checking the overlay box.
        If chkCallouts.Checked Then
            txtCalloutsViewName.Enabled = True
            chkAddCalloutsOverlay.Enabled = True
            Label2.Enabled = True
            CheckBoxAddHotspoCallouts.Enabled = True
        Else
            txtCalloutsViewName.Enabled = False
            chkAddCalloutsOverlay.Enabled = False
            Label2.Enabled = False
            CheckBoxAddHotspoCallouts.Enabled = False
        End If
    End Sub

    Private Sub chkIncidents_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncidents.CheckedChanged
        If chkIncidents.Checked Then
            txtViewName.Enabled = True
            chkAddOverlay.Enabled = True
            Label1.Enabled = True
            ' Re-enabling the incident controls brings back the hotspot box only if the overlay
            ' box is still ticked.
            CheckBoxAddHotspotsIncidents.Enabled = chkAddOverlay.Checked
        Else
            txtViewName.Enabled = False
            chkAddOverlay.Enabled = False
            Label1.Enabled = False
            CheckBoxAddHotspotsIncidents.Enabled = False
        End If
    End Sub

    Private Sub chkAddOverlay_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddOverlay.CheckedChanged
        ' Only Enabled follows the overlay box and Checked is left as it was, so a disabled
        ' hotspot box can stay ticked. CreateTable then makes no hotspots, because it uses that
        ' flag only when an overlay is created.
        CheckBoxAddHotspotsIncidents.Enabled = chkAddOverlay.Checked
    End Sub

    Private Sub chkAddCalloutsOverlay_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddCalloutsOverlay.CheckedChanged
        ' The same rule applies to the callout boxes.
        CheckBoxAddHotspoCallouts.Enabled = chkAddCalloutsOverlay.Checked
    End Sub
End Class
