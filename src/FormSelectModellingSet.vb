' Checks on load that a database is open for the MapModeller, then lets the user pick one
' modelling set type by radio button and opens the matching dialog modally. Appliances, callouts,
' stations and shifts all use frmManageModellingSet, told apart by an integer; route costs and
' batch open their own forms. This form hides while the child runs and closes once the child
' returns.
Imports Talbenor.SIS.GisLink.Library


Public Class FormSelectModellingSet
    ''' <summary>
    ''' Kept from the constructor and handed to each child dialog and to the database check on load.
    ''' </summary>
    Private sis As MapModeller
    Public Sub New(ByVal sisDesktop As MapModeller)
        InitializeComponent()
        sis = sisDesktop
    End Sub

    ''' <summary>
    ''' Radio buttons are tested in order, and each branch returns, so at most one dialog opens per
    ''' click; with none checked, a warning shows and the form stays open.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelect.Click

        If RadioButtonAppliances.Checked Then
            Me.Visible = False 'hide this form
            ' The integer selects the set type: appliances pass 0, callouts 1, stations 2, shifts
            ' 3.
            Dim manageModellingSetDialogue As New frmManageModellingSet(sis, 0)
            manageModellingSetDialogue.StartPosition = FormStartPosition.CenterScreen
            manageModellingSetDialogue.Owner = Me
            ' ShowDialog blocks until the child closes, so this form is only closed afterwards.
            manageModellingSetDialogue.ShowDialog()
            Me.Close()
            Return
        End If

        If RadioButtonCallouts.Checked Then
            Me.Visible = False 'hide this form
            Dim manageModellingSetDialogue As New frmManageModellingSet(sis, 1)
            manageModellingSetDialogue.StartPosition = FormStartPosition.CenterScreen
            manageModellingSetDialogue.Owner = Me
            manageModellingSetDialogue.ShowDialog()
            Me.Close()
            Return
        End If

        If RadioButtonStations.Checked Then
            Me.Visible = False 'hide this form
            Dim manageModellingSetDialogue As New frmManageModellingSet(sis, 2)
            manageModellingSetDialogue.StartPosition = FormStartPosition.CenterScreen
            manageModellingSetDialogue.Owner = Me
            manageModellingSetDialogue.ShowDialog()
            Me.Close()
            Return
        End If

        If RadioButtonShifts.Checked Then
            Me.Visible = False 'hide this form
            Dim manageModellingSetDialogue As New frmManageModellingSet(sis, 3)
            manageModellingSetDialogue.StartPosition = FormStartPosition.CenterScreen
            manageModellingSetDialogue.Owner = Me
            manageModellingSetDialogue.ShowDialog()
            Me.Close()
            Return
        End If

        If RadioButtonRouteCosts.Checked Then
            Me.Visible = False 'hide this form
            Dim btnStoredCostsDialogue As New frmStoredCostsCreateDb(sis)
            btnStoredCostsDialogue.StartPosition = FormStartPosition.CenterScreen
            btnStoredCostsDialogue.Owner = Me
            btnStoredCostsDialogue.ShowDialog()
            Me.Close()
            Return
        End If

        If RadioButtonBatch.Checked Then
            Me.Visible = False 'hide this form
            Dim frmBatchDialogue As New FormBatch(sis)
            frmBatchDialogue.StartPosition = FormStartPosition.CenterScreen
            frmBatchDialogue.Owner = Me
            frmBatchDialogue.ShowDialog()
            Me.Close()
            Return
        End If

        'no item is selected
        topMostMsgBox("No modelling set type selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub FormSelectModellingSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without an open database the user is warned and the form closes during Load.
        If Not DatabaseOpen(sis) Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
        End If

    End Sub

End Class
