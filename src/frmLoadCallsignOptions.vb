''' <summary>
''' Edits seven callout options held as profile strings on the MapModeller given to the constructor:
''' three gap values, defaulting to "0.0", and four flags stored as "Yes" or "No", defaulting to
''' "No". Load copies the stored values into the controls. Each checkbox writes its flag as soon as
''' it changes. Each text box writes its gap only when focus leaves it and ValidValue accepts the
''' text; otherwise the box is reset to the stored value.
''' </summary>
Public Class frmLoadCallsignOptions
    ''' <summary>
    ''' Must be set by the constructor before Load runs, because every profile read and write goes
    ''' through it.
    ''' </summary>
    Private sis As SIS.GisLink.Library.MapModeller

    Public Sub New(ByVal sisDesktop As SIS.GisLink.Library.MapModeller)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        sis = sisDesktop
    End Sub

    Private Sub frmLoadCallsignOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtMobilised.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::MobilisedGap$", "0.0")
        txtInattendance.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::InAttendanceGap$", "0.0")
        txtReleased.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::ReleasedGap$", "0.0")
        ' Only an exact "Yes" ticks a box, so any other stored text reads as unticked. Ticking a
        ' box here raises its CheckedChanged handler, which writes the same "Yes" straight back.
        chkMobilised.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::SetMobilised$", "No") = "Yes"
        chkInattendance.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::SetInattendance$", "No") = "Yes"
        chkReleased.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::SetReleased$", "No") = "Yes"
        chkIncidentStop.Checked = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::SetReleasedFromIncidentStop$", "No") = "Yes"
    End Sub

    ''' <summary>
    ''' Writing on every change means the flag is saved even if the form is closed without any
    ''' further action.
    ''' </summary>
    Private Sub chkMobilised_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMobilised.CheckedChanged
        If chkMobilised.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetMobilised$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetMobilised$", "No")
        End If
    End Sub
    Private Sub chkInattendance_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInattendance.CheckedChanged
        If chkInattendance.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetInattendance$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetInattendance$", "No")
        End If
    End Sub
    Private Sub chkReleased_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkReleased.CheckedChanged
        If chkReleased.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetReleased$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetReleased$", "No")
        End If
    End Sub

    Private Sub chkIncidentStop_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIncidentStop.CheckedChanged
        If chkIncidentStop.Checked = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetReleasedFromIncidentStop$", "Yes")
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::SetReleasedFromIncidentStop$", "No")
        End If
    End Sub

    Private Sub txtMobilised_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMobilised.Leave
        ' The text is stored exactly as typed, not reformatted, so " 2.5" stays " 2.5".
        If ValidValue(txtMobilised.Text) = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::MobilisedGap$", txtMobilised.Text)
        Else
            ' Reverting reads the last saved value, or "0.0" if none was ever stored, so a
            ' rejected entry never reaches the profile.
            txtMobilised.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::MobilisedGap$", "0.0")
        End If
    End Sub
    Private Sub txtInattendance_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInattendance.Leave
        If ValidValue(txtInattendance.Text) = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::InAttendanceGap$", txtInattendance.Text)
        Else
            txtInattendance.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::InAttendanceGap$", "0.0")
        End If
    End Sub

    Private Sub txtReleased_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReleased.Leave
        If ValidValue(txtReleased.Text) = True Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::CalloutOption::ReleasedGap$", txtReleased.Text)
        Else
            txtReleased.Text = sisLib.sisGetProfileStr(sis, "WorkloadModeller::CalloutOption::ReleasedGap$", "0.0")
        End If
    End Sub

    ''' <summary>
    ''' Accepts text only if CDbl can convert it. An empty string is rejected before the conversion
    ''' is tried. "2.5" passes, while "abc" makes CDbl throw, which is caught and returns False. The
    ''' converted number itself is not used.
    ''' </summary>
    Private Function ValidValue(ByVal strNum As String) As Boolean
        If strNum = "" Then Return False
        Try
            Dim tryNum As Double = CDbl(strNum)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
