' Lets the user analyse incidents either by the grounds of their owning station or by the stations
' that responded, then either shows the results in a modal frmResults window or, in batch modes,
' asks for an Excel output file. The choice reaches frmResults through the shared ResultsType and
' ResultsTableSource values, which are set before that window is created. Load restores the saved
' spider, calculation and table choices from profile strings. The change handlers write each new
' choice back, so the next opening starts from the last settings.
Imports Talbenor.SIS.GisLink.Library

Public Class frmIncidentsAndStations
    Private sis As MapModeller
    ''' <summary>
    ''' Starts as True, so the station-grounds option stays available when the settings file does
    ''' not supply DataFieldIncidentStation.
    ''' </summary>
    Private _hasOwningStation As Boolean = True
    Public Sub New(ByVal sisDesktop As MapModeller)
        InitializeComponent()
        sis = sisDesktop
    End Sub
    ''' <summary>
    ''' Sets ResultsType to 1 and opens the results window. Unlike cmdCalculate_Click, it ignores
    ''' the run mode and the table selection.
    ''' </summary>
    Private Sub cmdStationsOwning_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ResultsType = 1

        Dim fResults As New frmResults(sis)
        fResults.StartPosition = FormStartPosition.CenterScreen 'screen center 
        fResults.ShowDialog() 'Show modally

    End Sub

    Private Sub frmIncidentsAndStations_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the database is closed, the form warns and closes before any controls or profile
        ' values are touched.
        If Not DatabaseOpen(sis) Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        Dim hasOwningStationBuffer As Integer = 0
        ' Any value above zero enables the owning-station option, and 0 or a negative value
        ' disables it. If the parameter cannot be read, the default of True is kept.
        If GetParameterFromSettingsFile("DataFieldIncidentStation", hasOwningStationBuffer) Then
            _hasOwningStation = hasOwningStationBuffer > 0
        End If

        RadioButtonStationGrounds.Enabled = _hasOwningStation

        Dim LastModel As String = ""

        ' In both batch modes the main button saves to the batch instead of calculating. BatchEdit
        ' reloads the model and output file from the batch keys, while BatchSetup and User start
        ' from the last model used.
        If gvRunMode = RunMode.BatchSetup Then
            cmdCalculate.Text = "Save to batch"
            Me.Text = "Add Incident analysis to batch"
            LastModel = sisGetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
        ElseIf gvRunMode = RunMode.BatchEdit Then
            cmdCalculate.Text = "Save to batch"
            Me.Text = "Edit Incident analysis in batch"
            LastModel = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::ModelName$", "")
            LabelExcelFileName.Text = sisGetProfileStr(sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", "")
        ElseIf gvRunMode = RunMode.User Then
            'default behaviour
            LastModel = sisGetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
        End If

        'populate a list of tables for modelling
        Call PopulateIaaTableList(sis, cbTable, LastModel)

        Dim Spider As String
        Dim Calculation As String
        ' Setting Checked raises CheckBoxSpider_CheckedChanged, which writes the value back to the
        ' same profile key.
        Spider = sisGetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::RespondingSpider$", "No")
        If Spider = "Yes" Then
            'spider selected
            CheckBoxSpider.Checked = True
        Else
            'spider not selected, and should be disabled by radio button checked change
            CheckBoxSpider.Checked = False
        End If

        Calculation = sisGetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::Calculation$", "Incidents")
        ' Checking a radio button raises RadioButtonCalculation, which enables the matching
        ' controls and stores the calculation again. A stored "Incidents" falls back to responding
        ' stations when there is no owning-station field, and any other value selects responding
        ' stations.
        If Calculation = "Incidents" Then
            'fall back to Incidents if SD level settings file has not been set appropriately
            If _hasOwningStation Then
                RadioButtonStationGrounds.Checked = True
                'no code otherwise strange activity
            Else
                RadioButtonRespondingStations.Checked = True
            End If

        Else
            'incident grounds
            RadioButtonRespondingStations.Checked = True
            'no code otherwise strange activity
        End If

    End Sub

    Private Sub cmdStationsResponding_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim MapData As String = CType(cbTable.SelectedItem, String)

        ' With no selection, CType yields Nothing, and Visual Basic treats Nothing as equal to "",
        ' so the prompt is shown.
        If MapData = "" Then
            MsgBox("Please select table to analyse", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        ' UCase makes the match ignore case. For example, "Historic Data" maps to
        ' tblIncidentApplianceAssociation, while a model "Run1" maps to tblMO_Run1.
        If UCase(MapData) = "HISTORIC DATA" Then
            'special case first in the list, use the historic table
            MapData = "tblIncidentApplianceAssociation"
        Else
            MapData = "tblMO_" & MapData
        End If

        ResultsTableSource = MapData
        ResultsType = 2

        Dim fResults As New frmResults(sis)
        fResults.StartPosition = FormStartPosition.CenterScreen 'screen center 
        fResults.ShowDialog() 'Show modally

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub CheckBoxSpider_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSpider.CheckedChanged
        If CheckBoxSpider.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::RespondingSpider$", "Yes")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::RespondingSpider$", "No")
        End If
    End Sub

    Private Sub cmdCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalculate.Click

        If RadioButtonStationGrounds.Checked Then
            ResultsType = 1

        ElseIf RadioButtonRespondingStations.Checked Then

            Dim MapData As String = CType(cbTable.SelectedItem, String)

            If MapData = "" Then
                MsgBox("Please select table to analyse", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If

            If UCase(MapData) = "HISTORIC DATA" Then
                'special case first in the list, use the historic table
                MapData = "tblIncidentApplianceAssociation"
            Else
                MapData = "tblMO_" & MapData
            End If

            ResultsTableSource = MapData
            ResultsType = 2

        Else
            ' Reached only when neither radio button is checked.
            topMostMsgBox("No option selected", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            Exit Sub
        End If
        ' In User mode the results are shown at once. In batch modes DialogResult becomes OK only
        ' after an Excel file name is accepted.
        If gvRunMode = RunMode.User Then
            Cursor.Current = Cursors.WaitCursor
            Dim fResults As New frmResults(sis)
            fResults.StartPosition = FormStartPosition.CenterScreen 'screen center 
            fResults.ShowDialog() 'Show modally
        Else
            If promptForExcelFile(sis, "Excel file name", LabelExcelFileName) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK 'otherwise leave the form open
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs for both the button losing its check and the one gaining it, so it fires twice per
    ''' switch. The second run leaves the controls and the profile matching the final choice.
    ''' </summary>
    Private Sub RadioButtonCalculation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonStationGrounds.CheckedChanged, RadioButtonRespondingStations.CheckedChanged
        'disable selecting spider & model if the first option is selected
        LabelTableName.Enabled = RadioButtonRespondingStations.Checked
        cbTable.Enabled = RadioButtonRespondingStations.Checked 'for now show who responded
        CheckBoxSpider.Enabled = RadioButtonRespondingStations.Checked

        If RadioButtonStationGrounds.Checked Then
            sisSetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::Calculation$", "Incidents")
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::Calculation$", "RespondingStations")
        End If
    End Sub

    Private Sub cbTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTable.SelectedIndexChanged
        ' An index of -1 means nothing is selected, so the stored last model and the tooltip are
        ' cleared. Otherwise the selected name becomes LastModel, which Load reads back in
        ' BatchSetup and User modes.
        If cbTable.SelectedIndex = -1 Then
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", "")
            ToolTip1.SetToolTip(cbTable, "") 'tooltip to help with UI and understand what is in the list
        Else
            sisSetProfileStr(sis, "WorkloadModeller::Modelling::LastModel$", cbTable.SelectedItem.ToString)
            ToolTip1.SetToolTip(cbTable, getModelToolTip(cbTable.SelectedItem.ToString)) 'tooltip to help with UI and understand what is in the list
        End If
    End Sub
End Class
