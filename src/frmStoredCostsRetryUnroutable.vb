' Lets the user pick an overlay and a new snap radius for another routing attempt on unroutable
' points, then hands both back to the parent form. On load, the overlay combo is filled in overlay
' order and the parent's current snap distance is shown. On OK, each check must pass in turn: an
' overlay is chosen, it holds incident points, and the radius is numeric. Only then are the
' parent's unroutableOverlay and unroutableSnapDistance overwritten. Cancel or any failed check
' leaves them unchanged.
Option Strict Off
Option Explicit On

Public Class frmStoredCostsRetryUnroutable
    Private mparent As frmStoredCostsCreateDb

    Public Sub New(ByVal parentform As frmStoredCostsCreateDb)
        ' This call is required by the designer.
        InitializeComponent()

        mparent = parentform
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim dSnapRadius As Double

        If ComboBoxOverlays.SelectedIndex = -1 Then
            topMostMsgBox("No overlay selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        ' The filter keeps point objects that have an IncidentNo& property. It must exist before
        ' the scan below, which refers to it by name.
        sisCreatePropertyFilter(mparent.mm, "CwmIncidentPoints", _
                                "_class$='Point' and exists('IncidentNo&')=-1")
        ' The scan returns how many matching items the selected overlay holds, so zero means there
        ' is nothing to retry.
        If sisScanOverlay(mparent.mm, "incidentList", _
                          ComboBoxOverlays.SelectedIndex, _
                          "CwmIncidentPoints", "") = 0 Then
            topMostMsgBox("Overlay does not contaain any incident points", _
                          MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        ' The list is only a probe for the count, so it is emptied straight away and holds nothing
        ' after validation.
        sisEmptyList(mparent.mm, "incidentList")

        If TextBoxSnapRadius.Text = "" Then
            topMostMsgBox("No snap radius entered", MessageBoxButtons.OK, _
                          MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        dSnapRadius = 0
        Try
            ' CDbl throws on text it cannot convert, and that is caught as an invalid radius.
            dSnapRadius = CDbl(TextBoxSnapRadius.Text)
        Catch ex As Exception
            topMostMsgBox("Snap radius invalid", MessageBoxButtons.OK, _
                          MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End Try
        ' An equal value also prompts: with an original of 50 and a new radius of 50, the user is
        ' asked whether to continue.
        If dSnapRadius <= mparent.unroutableSnapDistance Then
            If topMostMsgBox("New snap radius is no larger than the original" & vbNewLine & _
                             "Do you want to continue?", _
                             MessageBoxButtons.YesNo, _
                             MessageBoxIcon.Question, _
                             gvMsgBoxTitle) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' The combo index is stored as the overlay number; this relies on the Load loop adding
        ' overlays in index order.
        mparent.unroutableOverlay = ComboBoxOverlays.SelectedIndex
        mparent.unroutableSnapDistance = dSnapRadius
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmStoredCostsRetryUnroutable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim overlayName As String

        ' Item i of the combo is overlay i, because the items are added in this ascending order.
        For i = 0 To sisGetInt(mparent.mm, 4, 0, "_nOverlay&") - 1
            overlayName = sisGetStr(mparent.mm, 5, i, "_name$")
            Me.ComboBoxOverlays.Items.Add(overlayName)
        Next i
        Me.LabelOriginalSnap.Text = "(original value was " & mparent.unroutableSnapDistance & "m)"
    End Sub
End Class
