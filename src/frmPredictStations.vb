' Collects a callout, appliance and station table plus several prediction options. It then either
' runs the station allocation model at once (User mode) or, in batch setup/edit modes, closes with
' DialogResult.OK so the caller handles the run. Each option handler writes its value to a profile
' string as soon as it changes, and Load reads the same keys back. The profile is therefore the
' state shared between sessions and with the batch code.
Imports Talbenor.SIS.GisLink.Library

Public Class frmPredictStations


    ''' <summary>
    ''' Map modeller passed to the constructor; every profile read and write, and the model run
    ''' itself, go through it.
    ''' </summary>
    Private sis As Talbenor.SIS.GisLink.Library.MapModeller
    Public Sub New(ByVal sisDesktop As Talbenor.SIS.GisLink.Library.MapModeller)
        ' This call is required by the designer.
        InitializeComponent()
        ' Set the parent application reference:
        sis = sisDesktop
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        ' Sets the integer "_bRedraw&" to -1 on the modeller before closing; -1 matches Visual
        ' Basic's integer form of True.
        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", -1)
        Close()
    End Sub

    Private Sub frmModelling_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Don't show this form if no database connection:
        If DatabaseOpen(sis) = False Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Close()
            ' Close inside Load does not end this handler, so Return is needed to stop the combo
            ' boxes being filled without a database.
            Return
        End If
        ' These locals are passed as the third argument to PopulateCbWithResouceTables and stay
        ' empty except in BatchEdit.
        Dim gvSelectedCalloutTables As String = ""
        Dim gvSelectedApplianceTables As String = ""
        Dim gvSelectedStationTables As String = ""

        ' Both batch modes hide the audit link and relabel the run button, but only BatchEdit
        ' restores saved table choices and the output file name.
        If gvRunMode = RunMode.BatchSetup Then
            LinkLabelAuditFile.Visible = False
            cmdModelLocations.Text = "Save to batch"
            Me.Text = "Add Predict Station Demand to batch"
        ElseIf gvRunMode = RunMode.BatchEdit Then
            LinkLabelAuditFile.Visible = False
            cmdModelLocations.Text = "Save to batch"
            Me.Text = "Edit Predict Station Demand in batch"
            gvSelectedApplianceTables =
                sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::ApplianceSet$", "")
            gvSelectedCalloutTables = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::CalloutSet$", "")
            gvSelectedStationTables = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::StationSet$", "")
            LabelExcelFileName.Text = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")
            LabelExcelFileName.Visible = True
        End If

        PopulateCbWithResouceTables(cbARTables, "Callouts", gvSelectedCalloutTables)
        PopulateCbWithResouceTables(cbRSTables, "Appliances", gvSelectedApplianceTables)
        PopulateCbWithResouceTables(cbStationTables, "Stations", gvSelectedStationTables)

        'Don't store this session var, read from .ini file:
        chkCreateViews.Checked = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViews$", "No") = "Yes"
        txtViewPrefix.Text = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViewPrefix$", "")

        ' Flags are stored as "Yes"/"No"; any other stored text reads as unchecked. Setting
        ' Checked raises the matching CheckedChanged handler only when the value differs from the
        ' designer state, and that handler writes the same value back.
        chk12hoursOnly.Checked = sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictFirst12Hours$", "No") = "Yes"
        chkAuditAssignments.Checked =
            sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictOutputAssignmentsToAuditFile$", "No") = "Yes"
        chkUnresourced.Checked =
            sisGetProfileStr(sis, "WorkloadModeller::Modelling::PredictCreateUnresourcedOverlay$", "No") = "Yes"
        chkSeed.Checked = (sisGetProfileStr(sis, "WorkloadModeller::Modelling::UseSeeding$", "No") = "Yes")
        ' Falls back to "5" when the threshold key is missing before formatting it with
        ' NumberString.
        txtPercentThreshold.Text =
            NumberString(sisGetProfileStr(sis, "WorkloadModeller::Modelling::SeedingPercentThreshold$", "5"), True, False)
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure shows a message and returns: view prefix
    ''' (only relevant when views are created), then callout, appliance and station tables.
    ''' </summary>
    Private Sub cmdModelLocations_Click(sender As Object, e As EventArgs) Handles cmdModelLocations.Click

        Dim gvSelectedCalloutTable As String = ""
        Dim gvSelectedApplianceTable As String = ""
        Dim gvSelectedStationTable As String = ""

        ' "And" does not short-circuit, so TableNameOk runs even when views are off, but its
        ' result only matters when the box is checked.
        If chkCreateViews.Checked And Not TableNameOk(txtViewPrefix.Text) Then
            MsgBox("View prefix not valid" & vbCrLf & "(Can contain alphanumeric and _ characters only)",
                   MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Return
        End If

        If cbARTables.SelectedIndex = -1 Then
            MsgBox("No Appliance Request Table has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Return
        Else
            ' The combo text is mapped to the real table name by GetActualTableName using the same
            ' category string that filled the combo.
            gvSelectedCalloutTable = GetActualTableName(cbARTables.SelectedItem.ToString, "Callouts")
        End If

        If cbRSTables.SelectedIndex = -1 Then
            MsgBox("No Resource Table has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Return
        Else
            gvSelectedApplianceTable = GetActualTableName(cbRSTables.SelectedItem.ToString, "Appliances")
        End If
        If cbStationTables.SelectedIndex = -1 Then
            MsgBox("No Stations Table has been selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Return
        Else
            gvSelectedStationTable = GetActualTableName(cbStationTables.SelectedItem.ToString, "Stations")
        End If

        'promptForExcelFile checks user variable gvRunMode to decide how to run.

        If promptForExcelFile(sis, "Predict Stations file", LabelExcelFileName) Then
            ' Only User mode runs the model here, synchronously and under a wait cursor; the
            ' chosen file name is read back from LabelExcelFileName.
            If gvRunMode = RunMode.User Then
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ModelStationAllocation(sis, gvSelectedCalloutTable, gvSelectedApplianceTable, gvSelectedStationTable, LabelExcelFileName.Text)
                Cursor.Current = System.Windows.Forms.Cursors.Default
            Else
                'Batch Setup/Edit so save exel filename in user variable and dismiss - no other code
                'Dismiss the form, main code is called from main thread
                Me.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    Private Sub cmdOptions_Click(sender As Object, e As EventArgs) Handles cmdOptions.Click
        ' Using disposes the options dialog once the modal ShowDialog returns.
        Using fOptions As New frmPredictionOptions(sis)
            fOptions.StartPosition = FormStartPosition.CenterScreen
            fOptions.ShowDialog()
        End Using
    End Sub


    ''' <summary>
    ''' The prefix box is editable only while views are to be created.
    ''' </summary>
    Private Sub chkCreateViews_CheckedChanged(sender As Object, e As EventArgs) Handles chkCreateViews.CheckedChanged
        If chkCreateViews.Checked = True Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViews$", "Yes")
            txtViewPrefix.Enabled = True
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViews$", "No")
            txtViewPrefix.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' An invalid prefix clears the stored prefix to "" but leaves the text in the box. This is why
    ''' cmdModelLocations_Click validates it again.
    ''' </summary>
    Private Sub txtViewPrefix_Leave(sender As Object, e As EventArgs) Handles txtViewPrefix.Leave
        If Not TableNameOk(txtViewPrefix.Text) Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViewPrefix$", "")
            MsgBox("View prefix not valid" & vbCrLf & "(Can contain alphanumeric and _ characters only)",
                   MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Return
        End If
        sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictSaveViewPrefix$", txtViewPrefix.Text)
    End Sub

    Private Sub chk12hoursOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chk12hoursOnly.CheckedChanged
        If chk12hoursOnly.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictFirst12Hours$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictFirst12Hours$", "No")
        End If
    End Sub

    Private Sub chkAuditAssignments_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkAuditAssignments.CheckedChanged
        If chkAuditAssignments.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictOutputAssignmentsToAuditFile$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictOutputAssignmentsToAuditFile$", "No")
        End If
    End Sub

    Private Sub chkUnresourced_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnresourced.CheckedChanged
        If chkUnresourced.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictCreateUnresourcedOverlay$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::PredictCreateUnresourcedOverlay$", "No")
        End If
    End Sub

    Private Sub LinkLabelAuditFile_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles LinkLabelAuditFile.LinkClicked
        ' Opens AuditFileName with whatever program the system associates with it.
        System.Diagnostics.Process.Start(AuditFileName)
    End Sub

    ''' <summary>
    ''' The threshold text box and its label are usable only while seeding is on.
    ''' </summary>
    Private Sub chkSeed_CheckedChanged(sender As Object, e As EventArgs) Handles chkSeed.CheckedChanged
        If chkSeed.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseSeeding$", "Yes")
            txtPercentThreshold.Enabled = True
            lblThreshold.Enabled = True
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::UseSeeding$", "No")
            txtPercentThreshold.Enabled = False
            lblThreshold.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' CDbl serves only as a check: it throws on text that is not numeric, including an empty box.
    ''' For example, "7.5" is saved exactly as typed, while "abc" shows the message and leaves the
    ''' previously stored threshold unchanged.
    ''' </summary>
    Private Sub txtPercentThreshold_Leave(sender As Object, e As EventArgs) Handles txtPercentThreshold.Leave

        Try
            Dim dTest As Double
            dTest = CDbl(txtPercentThreshold.Text)
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::SeedingPercentThreshold$", txtPercentThreshold.Text)
        Catch ex As Exception
            MsgBox("Invalid value for Threshold %", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
        End Try
    End Sub
End Class
