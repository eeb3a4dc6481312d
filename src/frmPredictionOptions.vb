' Shows and saves the workload modeller's prediction options, keeping each choice as a
' "WorkloadModeller::Modelling::" profile string through sisLib calls on the shared MapModeller
' handle. On load, the form reads those strings back into its controls, fills the overlay and
' property combos from the host, and syncs which controls are enabled. The CheckedChanged handlers
' enable and disable the controls that belong to each allocation method and limit option.
' cmdClose_Click checks the inputs and writes the values back, while the route cost database path
' is also saved at once whenever it is browsed for or edited. A test button shows a sample random
' sequence for the chosen seed.
Imports Talbenor.SIS.GisLink.Library
Imports System.IO
Imports System.Net
Imports System.Text

Public Class frmPredictionOptions

    Private StationGroundOverlayNo As Integer = -1

    ''' <summary>
    ''' Placeholder first item of the break-line combo; choosing it saves an empty overlay name.
    ''' </summary>
    Private strNone As String = "-- None --"
    ''' <summary>
    ''' Generator for the test button; it is replaced on each click, so every click restarts the
    ''' sequence.
    ''' </summary>
    Private _rndTest As Random = Nothing


    ''' <summary>
    ''' Host handle passed to every profile read and write and to every overlay query on this form.
    ''' </summary>
    Private sis As MapModeller

    Sub New(ByVal sisDesktop As MapModeller)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sis = sisDesktop

    End Sub

    ''' <summary>
    ''' Validates and saves every option, then closes; each failed check shows a message and leaves
    ''' the form open. Settings written before the failing check stay saved.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click

        If (CheckBoxAvailability.Checked = True) And (CheckBoxOwnSeed.Checked = True) Then
            Dim ISeed = 0
            If (Integer.TryParse(TextBoxOwnSeed.Text, ISeed) = False) Then
                MsgBox("The seed value is not a valid integer", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If
        End If

        Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundOverlay$", cbOverlays.Text)
        Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundProperty$", cbProperties.Text)
        If rbStationGround.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", "StationGround")
        End If
        If rbNearestStation.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", "StraightLine")
        End If
        If cbOverlaysBreakLine.Text = strNone Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::BreakLinesOverlay$", "")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::BreakLinesOverlay$", cbOverlaysBreakLine.Text)
        End If
        If rbPreCalcNetwork.Checked Then
            ' PreCalc is saved before the database path is checked, so the method stays saved even
            ' when the checks below exit.
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", "PreCalc")
            If txtPrecalcDatabase.Text = "" Then
                MsgBox("No Route Cost Database has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            Else

                Dim bExists As Boolean = False
                ' Any exception from the existence check counts as a missing file.
                Try
                    If File.Exists(txtPrecalcDatabase.Text) Then
                        bExists = True
                    End If
                Catch ex As Exception
                End Try

                If Not bExists Then
                    MsgBox("Route Cost Database cannot be located", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If

            End If
        End If
        ' The conversion is only a check that the text is numeric before it is saved; for example
        ' "abc" throws and the save stops here.
        Try
            Dim intN = CInt(Me.txtNearestN.Text)
        Catch ex As Exception
            MsgBox("Invalid value for Nearest N", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End Try
        Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::Nearest$", Me.txtNearestN.Text)
        Try
            Dim dblTargetFactor = CDbl(Me.txtTargetTimeFactor.Text)
        Catch ex As Exception
            MsgBox("Invalid value for vehicle target time factor", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End Try
        Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", Me.txtTargetTimeFactor.Text)
        If Me.ChkLimitN.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseNearestN$", "Yes")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseNearestN$", "No")
        End If
        If Me.chkLimitTargetTime.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseTimeLimitFactor$", "Yes")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseTimeLimitFactor$", "No")
        End If
        If Me.chkLimitByLifeRisk.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", "Yes")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", "No")
        End If
        If Me.chkLimitByIncidentType.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "Yes")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "No")
        End If
        If Me.chkCreateAllocationOverlay.Checked Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::CreateAllocationOverlay$", "Yes")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::CreateAllocationOverlay$", "No")
        End If

        ' The path is saved whatever allocation method is chosen, including an empty path.
        Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", txtPrecalcDatabase.Text)

        If CheckBoxOwnSeed.Checked = True Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberUseOwnSeed$", "Yes")
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberSeed$", TextBoxOwnSeed.Text)
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberUseOwnSeed$", "No")
        End If

        If CheckBoxAvailability.Checked = True Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::IncludeRandomAvailability$", "Yes")
        Else
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::IncludeRandomAvailability$", "No")
        End If

        Me.Close()
    End Sub
    ''' <summary>
    ''' Turns off and disables the limit options the data can't support before the saved values are
    ''' read, so those checks always load as unticked.
    ''' </summary>
    Private Sub frmModellingOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        If Not gvCompatHasIncidentCategories Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "No")
            Me.chkLimitByIncidentType.Enabled = False
        End If

        If Not gvCompatHasLifeRisk Then
            Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", "No")
            Me.chkLimitByLifeRisk.Enabled = False
        End If

        ' The availability group is hidden when gvCompatOldShiftSystems is True.
        GroupBoxAvailability.Visible = gvCompatOldShiftSystems = False

        CheckBoxAvailability.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::IncludeRandomAvailability$", "No") = "Yes"
        CheckBoxOwnSeed.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberUseOwnSeed$", "No") = "Yes"
        TextBoxOwnSeed.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RandomNumberSeed$", "")

        ' The overlays must be listed and selected first, because the property combo is filled
        ' from the overlay number of the selected name.
        Call PopulateOverlays()
        Call sisLib.PopulateSchemaComboWithFormula(sis, Me.cbProperties, sisLib.GetOverlayNoFromName(sis, Me.cbOverlays.Text, False), True)
        Dim strStationGroundProperty = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundProperty$", "")
        ' The saved property is restored only when NameInCombo accepts it for the current list;
        ' otherwise the combo keeps whatever the fill left.
        If strStationGroundProperty <> "" Then
            If NameInCombo(cbProperties, strStationGroundProperty) Then
                cbProperties.Text = strStationGroundProperty
            End If
        End If

        txtPrecalcDatabase.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", "")

        ' Defaults to StraightLine. An unknown saved value matches no case and leaves the radio
        ' buttons as they were.
        Dim strMethodQf = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::IncidentAllocationMethod$", "StraightLine")
        Select Case strMethodQf
            Case "StationGround"
                Me.rbStationGround.Checked = True
            Case "StraightLine"
                Me.rbNearestStation.Checked = True
            Case "PreCalc"
                Me.rbPreCalcNetwork.Checked = True
        End Select

        Me.ChkLimitN.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseNearestN$", "No") = "Yes"
        Me.chkLimitTargetTime.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseTimeLimitFactor$", "No") = "Yes"
        Me.chkLimitByIncidentType.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseIncidentClassLimits$", "No") = "Yes"
        Me.chkLimitByLifeRisk.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseLifeRiskLimits$", "No") = "Yes"
        ' The defaults are 3 nearest stations and a factor of 2 when nothing has been saved yet.
        Me.txtNearestN.Text = Utils.NumberString(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::Nearest$", "3"), True, True)
        Me.txtTargetTimeFactor.Text = Utils.NumberString(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::TimeLimitFactor$", "2"), True, False)

        Call PopulateBreakLineOverlays()

        Me.chkCreateAllocationOverlay.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::CreateAllocationOverlay$", "No") = "Yes"

        ' CheckedChanged does not fire when a check box is set to the value it already has, so the
        ' enabled state is synced here directly.
        Call setLimitEnabledItems()

        ' The test button is shown only on one fixed host name.
        ButtonRandom.Visible = Dns.GetHostName() = "devpc.example"
    End Sub

    ''' <summary>
    ''' Lists every overlay in the host by index, 0 to count - 1, and selects the saved station
    ''' ground overlay only if one of them has exactly that name. With zero overlays the combo stays
    ''' empty.
    ''' </summary>
    Private Sub PopulateOverlays()
        Dim nOv As Integer

        Dim nOverlays As Integer = sisLib.sisGetInt(sis, 4, 0, "_nOverlay&")
        Dim strOverlayLayer As String, bFound As Boolean
        strOverlayLayer = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::StationGroundOverlay$", "")
        bFound = False
        For nOv = 0 To nOverlays - 1
            Dim strName As String = sisLib.sisGetStr(sis, 5, nOv, "_name$")
            cbOverlays.Items.Add(strName)
            If strName = strOverlayLayer Then
                bFound = True
            End If
        Next nOv

        If bFound Then
            Me.cbOverlays.Text = strOverlayLayer
        End If


    End Sub
    ''' <summary>
    ''' Refills the property list for the newly chosen overlay and clears the choice, because a
    ''' property from the previous overlay may not exist on this one.
    ''' </summary>
    Private Sub cbOverlays_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOverlays.SelectedIndexChanged
        Call sisLib.PopulateSchemaComboWithFormula(sis, Me.cbProperties, sisLib.GetOverlayNoFromName(sis, Me.cbOverlays.Text, False), True)
        Me.cbProperties.Text = ""
    End Sub

    ''' <summary>
    ''' Rebuilds the break-line list with strNone at index 0 followed by every overlay. An empty
    ''' saved value selects strNone; any other saved value is put in the combo text, even if no
    ''' overlay has that name now.
    ''' </summary>
    Private Sub PopulateBreakLineOverlays()
        Dim nOv As Integer

        Dim nOverlays As Integer = sisLib.sisGetInt(sis, 4, 0, "_nOverlay&")
        Dim strOverlay As String
        strOverlay = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Modelling::BreakLinesOverlay$", "")
        Me.cbOverlaysBreakLine.Items.Clear()

        Me.cbOverlaysBreakLine.Items.Add(strNone)
        For nOv = 0 To nOverlays - 1
            Dim strName As String = sisLib.sisGetStr(sis, 5, nOv, "_name$")
            Me.cbOverlaysBreakLine.Items.Add(strName)
        Next nOv

        If strOverlay = "" Then
            Me.cbOverlaysBreakLine.Text = strNone
        Else
            Me.cbOverlaysBreakLine.Text = strOverlay
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a .sqlite file and saves the path at once, separately from
    ''' cmdClose_Click. A file that SqliteDatabaseExists rejects clears the path, and that empty
    ''' path is saved too.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Select " & gvBranding & " Route Cost Database"
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.Filter = "Saved Route Costs Database|*.sqlite"
        OpenFileDialog1.FilterIndex = 0
        OpenFileDialog1.Multiselect = False

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SqliteDatabaseExists(OpenFileDialog1.FileName) Then
                txtPrecalcDatabase.Text = OpenFileDialog1.FileName
            Else
                txtPrecalcDatabase.Text = ""
            End If
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", txtPrecalcDatabase.Text)
        End If

    End Sub

    ''' <summary>
    ''' Checks a typed path when focus leaves the box: a file that is missing, rejected by
    ''' SqliteDatabaseExists, or that raises an exception is cleared. The result, empty or not, is
    ''' then saved to the profile.
    ''' </summary>
    Private Sub txtPrecalcDatabase_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtPrecalcDatabase.Leave
        If txtPrecalcDatabase.Text <> "" Then
            Try
                If File.Exists(txtPrecalcDatabase.Text) Then
                    If Not SqliteDatabaseExists(txtPrecalcDatabase.Text) Then
                        txtPrecalcDatabase.Text = ""
                    End If
                Else
                    MsgBox(txtPrecalcDatabase.Text & " does not exist", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    txtPrecalcDatabase.Text = ""
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                txtPrecalcDatabase.Text = ""
            End Try

        End If
        Call sisLib.sisSetProfileStr(sis, "WorkloadModeller::Modelling::RouteCostDatabase$", txtPrecalcDatabase.Text)
    End Sub

    ''' <summary>
    ''' Own seed settings only matter with random availability, so they are enabled with it.
    ''' Unticking keeps CheckBoxOwnSeed's checked value; it is only disabled.
    ''' </summary>
    Private Sub CheckBoxAvailability_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAvailability.CheckedChanged
        CheckBoxOwnSeed.Enabled = CheckBoxAvailability.Checked
        TextBoxOwnSeed.Enabled = CheckBoxAvailability.Checked
        LabelSeedExp.Enabled = CheckBoxAvailability.Checked
    End Sub

    ''' <summary>
    ''' This can enable the seed text box again after CheckBoxAvailability_CheckedChanged has set
    ''' it, so the box's enabled state depends on which handler ran last.
    ''' </summary>
    Private Sub CheckBoxOwnSeed_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxOwnSeed.CheckedChanged
        TextBoxOwnSeed.Enabled = CheckBoxOwnSeed.Checked
        LabelSeedExp.Enabled = CheckBoxOwnSeed.Checked
    End Sub

    Private Sub ChkLimitN_CheckedChanged(sender As Object, e As EventArgs) Handles ChkLimitN.CheckedChanged

        Me.LabelNearestN.Enabled = Me.ChkLimitN.Checked
        Me.txtNearestN.Enabled = Me.ChkLimitN.Checked

    End Sub

    Private Sub chkLimitTargetTime_CheckedChanged(sender As Object, e As EventArgs) Handles chkLimitTargetTime.CheckedChanged

        Me.txtTargetTimeFactor.Enabled = Me.chkLimitTargetTime.Checked
        Me.LabelVehicleTargetTime.Enabled = Me.chkLimitTargetTime.Checked

    End Sub

    ''' <summary>
    ''' One handler for all three allocation buttons: each group of options is enabled only while
    ''' its own method is checked.
    ''' </summary>
    Private Sub radioButtonAllocation_Changed(sender As Object, e As EventArgs) Handles rbStationGround.CheckedChanged, rbPreCalcNetwork.CheckedChanged, rbNearestStation.CheckedChanged

        Me.LabelBreakLines.Enabled = Me.rbNearestStation.Checked
        Me.cbOverlaysBreakLine.Enabled = Me.rbNearestStation.Checked

        Me.txtPrecalcDatabase.Enabled = Me.rbPreCalcNetwork.Checked
        Me.cmdBrowse.Enabled = Me.rbPreCalcNetwork.Checked

        Me.LabelSgOverlays.Enabled = Me.rbStationGround.Checked
        Me.LabelSgStationId.Enabled = Me.rbStationGround.Checked
        Me.cbOverlays.Enabled = Me.rbStationGround.Checked
        Me.cbProperties.Enabled = Me.rbStationGround.Checked

    End Sub

    ''' <summary>
    ''' Repeats the two limit handlers' enabling so the form can be synced after load without
    ''' relying on events.
    ''' </summary>
    Private Sub setLimitEnabledItems()
        Me.LabelNearestN.Enabled = Me.ChkLimitN.Checked
        Me.txtNearestN.Enabled = Me.ChkLimitN.Checked

        Me.txtTargetTimeFactor.Enabled = Me.chkLimitTargetTime.Checked
        Me.LabelVehicleTargetTime.Enabled = Me.chkLimitTargetTime.Checked
    End Sub

    ''' <summary>
    ''' Shows 50 sample values to check the seed. An own seed gives the same list on every click;
    ''' without one, a time-based generator gives a new list each time.
    ''' </summary>
    Private Sub ButtonRandom_Click(sender As Object, e As EventArgs) Handles ButtonRandom.Click
        Dim bOK = True

        If CheckBoxOwnSeed.Checked = True Then
            Dim ISeed = 0
            If (Integer.TryParse(TextBoxOwnSeed.Text, ISeed) = True) Then
                _rndTest = New Random(ISeed)
            Else
                topMostMsgBox("Invalid seed value", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                bOK = False
            End If
        Else
            _rndTest = New Random()
        End If


        If bOK Then
            Dim sb As StringBuilder = New StringBuilder
            For idx = 1 To 50
                If idx > 1 Then
                    sb.Append(vbNewLine)
                End If
                ' Next(0, 101) excludes its upper bound, so each value is from 0 to 100 inclusive,
                ' shown as "index, value".
                sb.AppendFormat("{0}, {1}", idx, _rndTest.Next(0, 101))
            Next
            topMostMsgBox(sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
        End If

    End Sub
End Class
