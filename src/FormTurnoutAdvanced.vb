' Lets the user view and change four modelling options stored as profile strings through the map
' modeller: two Yes/No flags and two incident numbers. Load copies each stored value into its
' control. Each checkbox saves its flag as soon as it changes and enables its text box, while each
' text box saves only when focus leaves it.
Imports Talbenor.SIS.GisLink.Library
Public Class FormTurnoutAdvanced
    ''' <summary>
    ''' Desktop handle used for every profile read and write; set once in the constructor.
    ''' </summary>
    Private _sis As MapModeller

    Public Sub New(ByVal sisDesktop As MapModeller)

        ' This call is required by the designer.
        InitializeComponent()

        _sis = sisDesktop
    End Sub

    Private Sub FormTurnoutAdvanced_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim logBeforeString As String
        Dim stopAfterString As String

        'Get any current option settings
        logBeforeString = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::LogBefore$", "No")

        ' Only the exact string Yes ticks the box; any other value leaves it clear. Ticking it
        ' here fires CheckedChanged, which writes the flag back and enables the text box; if it
        ' stays clear, no event fires and the text box keeps its designer state.
        CheckBoxLogBefore.Checked = (logBeforeString = "Yes")

        TextBoxIncidentNo.Text = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::LogIncidentNo$", "")

        stopAfterString = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfter$", "No")

        CheckBoxStopAfterIncident.Checked = (stopAfterString = "Yes")

        TextBoxStopIncidentNumber.Text = sisLib.sisGetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfterIncidentNo$", "")

    End Sub

    Private Sub CheckBoxLogBefore_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxLogBefore.CheckedChanged
        Dim updateString As String

        updateString = "No"

        If CheckBoxLogBefore.Checked = True Then
            updateString = "Yes"
        End If

        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LogBefore$", updateString)
        ' The stored incident number is kept while the box is disabled.
        TextBoxIncidentNo.Enabled = CheckBoxLogBefore.Checked

    End Sub

    Private Sub TextBoxIncidentNo_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxIncidentNo.Leave
        ' Whitespace such as "  " is saved as empty; any other text is saved as typed, with no
        ' numeric check.
        If String.IsNullOrWhiteSpace(TextBoxIncidentNo.Text) Then
            sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LogIncidentNo$", "")
        Else
            sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::LogIncidentNo$", TextBoxIncidentNo.Text)
        End If
    End Sub

    Private Sub CheckBoxStopAfterIncident_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxStopAfterIncident.CheckedChanged
        Dim updateString As String

        updateString = "No"

        If CheckBoxStopAfterIncident.Checked = True Then
            updateString = "Yes"
        End If

        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfter$", updateString)
        ' Same pattern as the log-before pair, for the stop-after settings.
        TextBoxStopIncidentNumber.Enabled = CheckBoxStopAfterIncident.Checked
    End Sub

    Private Sub TextBoxStopIncidentNumber_Leave(sender As Object, e As EventArgs) Handles TextBoxStopIncidentNumber.Leave
        If String.IsNullOrWhiteSpace(TextBoxStopIncidentNumber.Text) Then
            sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfterIncidentNo$", "")
        Else
            sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::StopAfterIncidentNo$", TextBoxStopIncidentNumber.Text)
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
