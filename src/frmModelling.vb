''' <summary>
''' Collects the inputs for a turnout model: callout, appliance and station tables, a results name,
''' a favour option, reaction times and a deployment rule set. In User run mode it runs ModelOot in
''' place. In the batch modes it only returns DialogResult OK to the calling form. Each option
''' control writes its state to a profile string through _sis as soon as it changes, and Load reads
''' those strings back, so the form reopens with the last choices. Load closes the form straight
''' away when no database is open.
''' </summary>
Public Class frmModelling


    ''' <summary>
    ''' Host object passed in at construction; every database check, profile read or write and model
    ''' run on this form goes through it.
    ''' </summary>
    Private _sis As Talbenor.SIS.GisLink.Library.MapModeller

    Public Sub New(sisDesktop As Talbenor.SIS.GisLink.Library.MapModeller)
        MyBase.New()
        Me.InitializeComponent()
        _sis = sisDesktop
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        ' Runs before Close on every mode path, so it happens whether or not a model was run.
        sisSetInt(_sis, 4, 0, "_bRedraw&", -1)
        Me.Close()
    End Sub

    Private Sub frmModelling_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If DatabaseOpen(_sis) = False Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            ' Exit Sub stops the rest of Load from filling controls on a form that is already
            ' closing.
            Me.Close()
            Exit Sub
        End If

        'Initialise form name fields from batch profile values if in batch edit mode
        Dim strCallouts As String = ""
        ' These stay empty in User and BatchSetup modes; only BatchEdit fills them from the batch
        ' profile.
        Dim strAppliances As String = ""
        Dim strStations As String = ""

        If gvRunMode = RunMode.BatchSetup Then
            Me.LinkLabelAuditFile.Visible = False
            Me.cmdModelTurnout.Text = "Save to batch"
            Me.Text = "Add Turnout Model to batch"
        ElseIf gvRunMode = RunMode.BatchEdit Then
            Me.LinkLabelAuditFile.Visible = False
            Me.cmdModelTurnout.Text = "Save to batch"
            Me.Text = "Edit Turnout Model in batch"

            ' Reloads the table names and model name stored for the batch entry being edited.
            strAppliances = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ApplianceSet$", "")
            strCallouts = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::CalloutSet$", "")
            strStations = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::StationSet$", "")
            Me.txtRSName.Text = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ModelName$", "")
        End If

        ' Each combo is filled with the tables of one resource type; the string passed last is the
        ' batch value read above, or empty.
        PopulateCbWithResouceTables(Me.cbARTables, "Callouts", strCallouts)
        PopulateCbWithResouceTables(Me.cbRSTables, "Appliances", strAppliances)
        PopulateCbWithResouceTables(Me.cbStationTables, "Stations", strStations)

        ' The panel stays hidden until a callout table with unassigned vehicles is selected in
        ' cbARTables_SelectedIndexChanged.
        Me.PanelDeploymentRules.Visible = False
        Me.CheckBoxEnforceDeployment.Checked = False
        populateComboDeploymentRules(_sis, Me.ComboBoxDeploymentRules)

        'Set default favour setting
        Dim strFavourStation As String = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutFavourStation$", "No")
        ' Only the exact text "Yes" selects the station option; any other stored value, and the
        ' "No" default, selects the class option. Setting Checked raises
        ' RadioButtonFavour_CheckedChanged, which writes the profile string back.
        If strFavourStation = "Yes" Then
            Me.RadioButtonFavourStation.Checked = True
        Else
            Me.RadioButtonFavourClass.Checked = True
        End If

        'Set include reaction times
        Dim strIncludeReaction As String = sisGetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutIncludeReaction$", "No")
        ' Changing Checked here raises CheckBoxIncludeReaction_CheckedChanged, which stores the
        ' same value again.
        If strIncludeReaction = "Yes" Then
            Me.CheckBoxIncludeReaction.Checked = True
        Else
            Me.CheckBoxIncludeReaction.Checked = False
        End If
    End Sub

    Private Sub cmdModelTurnout_Click(sender As Object, e As EventArgs) Handles cmdModelTurnout.Click

        Dim strARTableName As String = ""
        Dim strRSTableName As String = ""
        Dim strSTableName As String = ""

        'Check Callout table has been selected
        If cbARTables.SelectedIndex = -1 Then
            MsgBox("No Appliance Request Table has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        ' Maps the displayed combo item to the actual table name for that resource type.
        strARTableName = GetActualTableName(cbARTables.SelectedItem.ToString, "Callouts")

        'Check Resource table has been selected
        If cbRSTables.SelectedIndex = -1 Then
            MsgBox("No Resource Table has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        strRSTableName = GetActualTableName(cbRSTables.SelectedItem.ToString, "Appliances")

        'Check station table has been selected
        If cbStationTables.SelectedIndex = -1 Then
            MsgBox("No Stations Table has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        strSTableName = GetActualTableName(cbStationTables.SelectedItem.ToString, "Stations")

        'Check a results table has been entered
        If String.IsNullOrWhiteSpace(Me.txtRSName.Text) Then
            MsgBox("No results table name entered", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        'Check the results table name is valid
        If TableNameOk(Me.txtRSName.Text) = False Then
            MsgBox("Results table name is not valid" & vbNewLine & "(Can contain alphanumeric and _ characters only)", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim strModelName As String = Me.txtRSName.Text

        ' In User mode the form stays open after the run. Any other mode sets DialogResult, which
        ' closes the modal form, and the caller reads the fields.
        Select Case gvRunMode
            Case RunMode.User
                Cursor.Current = Cursors.WaitCursor

                ' The favour choice is passed here directly as True when the station option is
                ' checked.
                ModelOot(_sis, strARTableName, strRSTableName, strSTableName, strModelName, Me.RadioButtonFavourStation.Checked)

                Cursor.Current = Cursors.Default

            Case Else
                'Close the form and return the turnout model parameters to the calling form
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Select

    End Sub

    Private Sub cmdOptions_Click(sender As Object, e As EventArgs) Handles cmdOptions.Click
        ' Modal options dialog; it is disposed once it closes.
        Dim frmPredictionOptions As New frmPredictionOptions(_sis)
        frmPredictionOptions.StartPosition = FormStartPosition.CenterScreen
        frmPredictionOptions.ShowDialog()
        frmPredictionOptions.Dispose()
    End Sub

    Private Sub cbARTables_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
       Handles cbARTables.SelectedIndexChanged

        'Determine whether any callouts have a specified deployment
        If cbARTables.SelectedIndex = -1 Then
            Me.PanelDeploymentRules.Visible = False
            Me.CheckBoxEnforceDeployment.Checked = False
            Exit Sub
        End If

        Dim strCallouTable As String = GetActualTableName(cbARTables.SelectedItem.ToString, "callouts")
        ' Counts callouts that have no historic vehicle. For example, 3 such rows show the panel,
        ' and 0 rows hide it.
        Dim lngNullCallouts As Long = CountRecords(strCallouTable & " WHERE HistoricVehicleId Is Null")

        If lngNullCallouts > 0 Then
            'Unspecified vehicles
            Me.PanelDeploymentRules.Visible = True

            'Set deployment enforcement checkbox
            If sisGetProfileStr(_sis, "WorkloadModeller::Modelling::UseDeploymentRuleSet$", "No") = "Yes" Then
                Me.CheckBoxEnforceDeployment.Checked = True
            Else
                Me.CheckBoxEnforceDeployment.Checked = False
            End If
        Else
            'No un-specified vehicles - therefore disable deployment enforcement 
            Me.PanelDeploymentRules.Visible = False
            ' If this changes Checked from True to False, the handler writes "No" to
            ' UseDeploymentRuleSet, which replaces the stored preference.
            Me.CheckBoxEnforceDeployment.Checked = False
        End If

    End Sub

    Private Sub CheckBoxEnforceDeployment_CheckedChanged(ByVal sender As Object, _
                                                         ByVal e As EventArgs) _
        Handles CheckBoxEnforceDeployment.CheckedChanged

        ' The rule combo is usable only while enforcement is on, and the choice is saved at once.
        If Me.CheckBoxEnforceDeployment.Checked = True Then
            Me.ComboBoxDeploymentRules.Enabled = True
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseDeploymentRuleSet$", "Yes")
        Else
            Me.ComboBoxDeploymentRules.Enabled = False
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::UseDeploymentRuleSet$", "No")
        End If

    End Sub

    Private Sub ComboBoxDeploymentRules_SelectedValueChanged(ByVal sender As Object, _
                                                      ByVal e As EventArgs) _
        Handles ComboBoxDeploymentRules.SelectedValueChanged
        ' Skipped while nothing is selected, because SelectedItem is Nothing at index -1.
        If Me.ComboBoxDeploymentRules.SelectedIndex <> -1 Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", Me.ComboBoxDeploymentRules.SelectedItem.ToString)
        End If
    End Sub

    Private Sub RadioButtonFavour_CheckedChanged(ByVal sender As Object, _
                                                         ByVal e As EventArgs) _
    Handles RadioButtonFavourClass.CheckedChanged, _
            RadioButtonFavourStation.CheckedChanged

        ' Both radio buttons share this handler, so one switch raises it twice. Both calls write
        ' the same value, taken from the class option.
        If Me.RadioButtonFavourClass.Checked = True Then
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutFavourStation$", "No")
        Else
            sisSetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutFavourStation$", "Yes")
        End If
    End Sub

    Private Sub LinkLabelAuditFile_LinkClicked(ByVal sender As Object, _
                                              ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
    Handles LinkLabelAuditFile.LinkClicked
        ' Opens the audit file with Process.Start. The link is hidden in both batch modes.
        Process.Start(AuditFileName)
    End Sub

    Private Sub CheckBoxIncludeReaction_CheckedChanged(sender As Object, e As EventArgs) _
        Handles CheckBoxIncludeReaction.CheckedChanged

        ' Starts as "No" and becomes "Yes" only while the box is ticked.
        Dim strUseReaction As String = "No"
        If Me.CheckBoxIncludeReaction.Checked = True Then strUseReaction = "Yes"
        sisSetProfileStr(_sis, "WorkloadModeller::Modelling::TurnoutIncludeReaction$", strUseReaction)

    End Sub

    Private Sub ButtonAdvanced_Click(sender As Object, e As EventArgs) Handles ButtonAdvanced.Click
        ' Modal advanced-settings dialog centred on this form; it is disposed after it closes.
        Dim frmAdvanced As New FormTurnoutAdvanced(_sis)
        frmAdvanced.StartPosition = FormStartPosition.CenterParent
        frmAdvanced.ShowDialog()
        frmAdvanced.Dispose()
    End Sub
End Class
