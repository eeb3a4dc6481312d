' Sets up an attendance analysis: on load it restores every option from the SIS profile, each
' control's change handler then writes its new value straight back to the profile, and Calculate
' checks the choices before passing them on. In user mode Calculate opens the results form; in the
' two batch modes it asks for an Excel file name and closes with OK. The chosen table, the result
' type and the coalescing flag are left in the shared ResultsTableSource, ResultsType and
' ResultsTypeTargetsAreCoalesced. Setting a control during Load runs its change handler whenever
' the value actually changes, so loading can also write profile keys.
Option Explicit On
Option Strict On

Imports Talbenor.SIS.GisLink.Library

Public Class frmAttendance

    ''' <summary>
    ''' Desktop handle passed to every profile read and write and to the forms opened from here.
    ''' </summary>
    Private sis As MapModeller

    Public Sub New(ByVal sisDesktop As MapModeller)
        MyBase.New()
        'This call is required by Windows Form Designer
        'Add any initialization after the InitializeComponent() call.
        InitializeComponent()
        ' Stored before Load runs, because every step of Load reads the profile through it.
        sis = sisDesktop
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmAttendance_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '' Check that a database is open
        If DatabaseOpen(sis) = False Then
            ' With no database open the form closes at once, and Exit Sub keeps the rest of Load
            ' from touching controls or the profile.
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        ' Stays empty for any run mode other than the three handled below, so no model is
        ' preselected.
        Dim sis_Model As String = ""

        ' Get last model used from SIS.INI
        If gvRunMode = RunMode.BatchSetup Then
            cmdCalculate.Text = "Save to batch"
            Me.Text = "Add Attendance analysis to batch"
            ' Batch setup starts from the last model used interactively, and comparing workbooks
            ' is turned off in both batch modes.
            sis_Model = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
            ButtonCompare.Enabled = False
        ElseIf gvRunMode = RunMode.BatchEdit Then
            cmdCalculate.Text = "Save to batch"
            Me.Text = "Edit Attendance analysis in batch"
            ' Batch edit takes the model and output file already saved for the batch entry being
            ' edited, not the last interactive model.
            sis_Model = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::ModelName$", "")
            LabelExcelFileName.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")
            ButtonCompare.Enabled = False
        ElseIf gvRunMode = RunMode.User Then
            sis_Model = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
        End If

        ' If filling the list selects an item, cbTable_SelectedIndexChanged runs and stores that
        ' item as LastModel.
        PopulateIaaTableList(sis, cbTable, sis_Model)

        ' set model results fields
        Dim sisToAnalyse As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCalculation$", "Standard").ToUpper
        ' ToUpper makes the match case-insensitive, so "LifeRisk" as written by rb_CheckedChanged
        ' becomes "LIFERISK"; any unknown value falls back to Standard.
        Select Case sisToAnalyse
            Case Is = "STANDARD"
                rbStandard.Checked = True
                PanelCategoryBasedAnalysis.Enabled = False
            Case Is = "LIFERISK"
                rbLifeRisk.Checked = True
                PanelCategoryBasedAnalysis.Enabled = True
            Case Is = "INCIDENTCATEGORY"
                rbIncidentType.Checked = True
                PanelCategoryBasedAnalysis.Enabled = True
            Case Else
                rbStandard.Checked = True
                PanelCategoryBasedAnalysis.Enabled = False
        End Select

        ' The comparison is exact and case-sensitive, so only "Yes" ticks a box; "yes" or any
        ' other text reads as unticked.
        chkCreateOverlay.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "No") = "Yes")
        CheckBoxBrigade.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", "Yes") = "Yes")
        CheckBoxStation.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", "No") = "Yes")
        CheckBoxVehicleClass.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", "No") = "Yes")
        CheckBoxAppliance.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", "No") = "Yes")

        ' KDE 11/09/2013 
        ' add kde gis layers
        CheckBoxKdeHotSpot.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKde$", "No") = "Yes")
        CheckBoxKdeHotSpotFailures.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKdeFail$", "No") = "Yes")

        '01/04/2014
        'Build the Coalesce buttons to create coalesce responses in the data.
        If (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesce$", "No") = "No") Then
            ' When this changes which button is checked, RadioButtonTargets_CheckedChanged runs
            ' and enables or disables the target controls to match.
            RadioButtonCalloutTargets.Checked = True
        Else
            RadioButtonIncidentTargets.Checked = True
        End If

        Dim sisIncidentStart As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "earliest")
        ' Index mapping is 0 = incident, 1 = earliest, 2 = actual, the reverse of
        ' ComboBoxIncidentStart_SelectedIndexChanged; any other stored text selects earliest.
        Select Case sisIncidentStart
            Case Is = "incident"
                ComboBoxIncidentStart.SelectedIndex = 0
            Case "actual"
                ComboBoxIncidentStart.SelectedIndex = 2
            Case Else
                ComboBoxIncidentStart.SelectedIndex = 1
        End Select

        ' 16/10/2014 Optionally ignore 2nd appliance if lag greater than x hours
        CheckBoxIgnoreLag.Checked = (sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnore$", "No") = "Yes")
        ' The stored text is shown unchecked here; it is only parsed when the box loses focus.
        TextBoxLag.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnoreHours$", "3")

    End Sub

    Private Sub cmdCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalculate.Click

        ' With nothing selected the cast gives Nothing, which VB's string comparison treats as
        ' equal to "", so the message below covers that case.
        Dim sisSelectedTable As String = CType(Me.cbTable.SelectedItem, String)
        If sisSelectedTable = "" Then
            MsgBox("Please select table to analyse", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        ' Checked after the table so the user sees the first missing choice.
        If checkboxTest() = False Then
            MsgBox("At least one 'Apply targets to..' box must be checked",
                    MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        ' JAN2011 add tblMO_ to table name
        If UCase(sisSelectedTable) = "HISTORIC DATA" Then
            sisSelectedTable = "tblIncidentApplianceAssociation"
        Else
            sisSelectedTable = "tblMO_" & sisSelectedTable
        End If
        ' store source table selected
        ResultsTableSource = sisSelectedTable

        ' Result type codes are 3 for standard, 5 for incident category and 4 for life risk.
        If rbStandard.Checked = True Then
            ResultsType = 3
        ElseIf rbIncidentType.Checked = True Then
            ResultsType = 5
        ElseIf rbLifeRisk.Checked = True Then
            ResultsType = 4
        Else
            ' Reached only if no calculation button is checked.
            MsgBox("A calculation option must be selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        If gvRunMode = RunMode.User Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' frmResults is given only sis; the table and type chosen above reach other code
            ' through the shared ResultsTableSource and ResultsType.
            Dim frmNew As New frmResults(sis)
            frmNew.StartPosition = FormStartPosition.CenterScreen
            frmNew.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frmNew.Dispose()
        Else
            ' If the file prompt does not return True, DialogResult is left unset and the form
            ' stays open.
            If promptForExcelFile(sis, "Excel file name", LabelExcelFileName) = True Then
                Me.DialogResult = DialogResult.OK
            End If
        End If

    End Sub

    ''' <summary>
    ''' Besides saving the setting, this enables the two hotspot boxes only while the overlay itself
    ''' is requested.
    ''' </summary>
    Private Sub chkCreateOverlay_CheckedChanged(ByVal sender As Object,
                                                ByVal e As System.EventArgs) Handles chkCreateOverlay.CheckedChanged
        If chkCreateOverlay.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "Yes")


            ' KDE 11/09/2013
            ' Create hotspot overlay
            CheckBoxKdeHotSpot.Enabled = True
            CheckBoxKdeHotSpotFailures.Enabled = True

        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlay$", "No")
            CheckBoxKdeHotSpot.Enabled = False
            CheckBoxKdeHotSpotFailures.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three buttons. A switch raises it for the button losing its check and
    ''' for the one gaining it.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles rbStandard.CheckedChanged, _
                                            rbIncidentType.CheckedChanged, _
                                            rbLifeRisk.CheckedChanged

        ' Category options only apply to life risk and incident category analyses.
        PanelCategoryBasedAnalysis.Enabled = rbLifeRisk.Checked Or rbIncidentType.Checked

        Dim sis_Modes As String = ""

        If rbStandard.Checked Then sis_Modes = "Standard"
        If rbIncidentType.Checked Then sis_Modes = "IncidentCategory"
        If rbLifeRisk.Checked Then sis_Modes = "LifeRisk"

        ' Skips the write if no button is checked at the moment the event fires, so the stored
        ' mode is never blanked.
        If sis_Modes <> "" Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCalculation$", sis_Modes)
        End If

        ' The lag option applies only to the standard calculation.
        CheckBoxIgnoreLag.Enabled = rbStandard.Checked
        TextBoxLag.Enabled = rbStandard.Checked
        LabelLagHours.Enabled = rbStandard.Checked

    End Sub
    ''' <summary>
    ''' Each "Apply targets to" box mirrors its state to its own profile key as Yes or No.
    ''' </summary>
    Private Sub CheckBoxAppliance_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAppliance.CheckedChanged
        If CheckBoxAppliance.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseAppliance$", "No")
        End If
    End Sub
    Private Sub CheckBoxBrigade_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxBrigade.CheckedChanged
        If CheckBoxBrigade.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseBrigade$", "No")
        End If
    End Sub
    Private Sub CheckBoxVehicleClass_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxVehicleClass.CheckedChanged
        If CheckBoxVehicleClass.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseVehicleClass$", "No")
        End If
    End Sub

    Private Sub CheckBoxStation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxStation.CheckedChanged
        If CheckBoxStation.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceAnalyseStation$", "No")
        End If
    End Sub
    ''' <summary>
    ''' Passes when the category panel is disabled (standard analysis) or when at least one target
    ''' box is ticked. It looks only at Checked, not at whether the boxes are enabled.
    ''' </summary>
    Private Function checkboxTest() As Boolean
        If PanelCategoryBasedAnalysis.Enabled = True Then
            If CheckBoxBrigade.Checked = False And
                CheckBoxStation.Checked = False And
                    CheckBoxVehicleClass.Checked = False And
                        CheckBoxAppliance.Checked = False Then
                checkboxTest = False
                Exit Function
            End If
        End If
        checkboxTest = True
    End Function

    ''' <summary>
    ''' Stores the hotspot choice whatever the overlay box is set to; the overlay handler only
    ''' changes whether this box is enabled.
    ''' </summary>
    Private Sub CheckBoxKdeHotSpot_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxKdeHotSpot.CheckedChanged
        Dim strOverlay As String = "Yes"
        If CheckBoxKdeHotSpot.Checked = False Then
            strOverlay = "No"
        End If
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKde$", strOverlay)
    End Sub
    Private Sub CheckBoxKdeHotSpotFailures_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxKdeHotSpotFailures.CheckedChanged
        Dim strOverlay As String = "Yes"
        If CheckBoxKdeHotSpotFailures.Checked = False Then
            strOverlay = "No"
        End If
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCreateOverlayKdeFail$", strOverlay)
    End Sub
    ''' <summary>
    ''' Opens the workbook comparison as a modal dialog centred on this form.
    ''' </summary>
    Private Sub ButtonCompare_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCompare.Click
        Dim frm As New FormCompareWorkbooks(sis, Nothing)
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ShowDialog()
    End Sub
    ''' <summary>
    ''' Incident-based targets enable the incident start choice and disable the per-callout target
    ''' boxes, and the reverse for callout targets. The same flag is kept in the shared
    ''' ResultsTypeTargetsAreCoalesced.
    ''' </summary>
    Private Sub enableControlsBasedonCoalescence()
        Dim incidentBased As Boolean = RadioButtonIncidentTargets.Checked
        LabelCoalesce.Enabled = incidentBased
        ComboBoxIncidentStart.Enabled = incidentBased
        LabelCalloutTargets.Enabled = Not incidentBased
        CheckBoxBrigade.Enabled = Not incidentBased
        CheckBoxStation.Enabled = Not incidentBased
        CheckBoxVehicleClass.Enabled = Not incidentBased
        CheckBoxAppliance.Enabled = Not incidentBased
        ResultsTypeTargetsAreCoalesced = incidentBased
    End Sub

    ''' <summary>
    ''' Raised for both buttons on each switch; controls are updated first, then the Yes/No coalesce
    ''' setting is saved.
    ''' </summary>
    Private Sub RadioButtonTargets_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCalloutTargets.CheckedChanged, RadioButtonIncidentTargets.CheckedChanged
        enableControlsBasedonCoalescence()
        If RadioButtonIncidentTargets.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesce$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesce$", "No")
        End If
    End Sub

    ''' <summary>
    ''' Saves the keyword for the chosen start, the reverse of the mapping in Load; an index with no
    ''' keyword, such as -1, saves earliest.
    ''' </summary>
    Private Sub ComboBoxIncidentStart_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxIncidentStart.SelectedIndexChanged
        Select Case ComboBoxIncidentStart.SelectedIndex
            Case 0
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "incident")
            Case 1
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "earliest")
            Case 2
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "actual")
            Case Else
                sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::AttendanceCoalesceStart$", "earliest")
        End Select
    End Sub

    Private Sub cbTable_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbTable.SelectedIndexChanged
        ' With no selection the stored last model and the tooltip are both cleared.
        If cbTable.SelectedIndex = -1 Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
            ToolTip1.SetToolTip(cbTable, "")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", cbTable.SelectedItem.ToString)
            ' The tooltip text for the chosen model comes from getModelToolTip.
            ToolTip1.SetToolTip(cbTable, getModelToolTip(cbTable.SelectedItem.ToString))
        End If

    End Sub

    Private Sub CheckBoxIgnoreLag_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxIgnoreLag.CheckedChanged
        ' Optionally ignore 2nd appliance if lag greater than x hours
        If CheckBoxIgnoreLag.Checked Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnore$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnore$", "No")
        End If
    End Sub

    ''' <summary>
    ''' Only text that parses as a number under the current culture is saved, e.g. "2.5". Other text
    ''' such as "abc" shows a warning, stays in the box and leaves the stored value unchanged.
    ''' </summary>
    Private Sub TextBoxLag_Leave(sender As System.Object, e As System.EventArgs) Handles TextBoxLag.Leave
        Dim D As Double = 0
        If Double.TryParse(TextBoxLag.Text, D) Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Analysis::LagIgnoreHours$", TextBoxLag.Text)
        Else
            topMostMsgBox("Lag hours value not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If
    End Sub

End Class
