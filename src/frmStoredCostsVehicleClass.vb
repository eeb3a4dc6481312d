' Lets the user map a vehicle class to a cost formula and stores the pair through the parent form.
' Load fills parallel lists and combos, pairing class keys with names and formula keys with names,
' so list positions line up with the displayed entries. On OK, each selected name is turned back
' into a position in its list, and the keys at those positions go to the parent's
' sqliteInsertVehicleClassMapping. The dialog closes only if that insert reports success.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class frmStoredCostsVehicleClass
    Private VehClasses As New List(Of String)
    Private VehClassPk As New List(Of String)
    Private FormulaName As New List(Of String)
    Private FormulaPk As New List(Of Integer)
    Private mparent As frmStoredCostsCreateDb

    Public Sub New(ByVal parentform As frmStoredCostsCreateDb)
        ' This call is required by the designer.
        InitializeComponent()

        mparent = parentform
    End Sub

    Private Sub frmStoredCostsVehicleClass_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sqlstring As String
        Dim oCmd As OleDbCommand = Nothing
        Dim dr As OleDbDataReader = Nothing
        Dim sFormula As List(Of String)

        sqlstring = "SELECT VehicleClassPk, VehicleClass " & _
                    "FROM tblVehicleClasses " & _
                    "WHERE VehicleClassPk > 0 " & _
                    "ORDER BY VehicleClass"
        ' The shared Access connection is created or opened only when needed; an already open
        ' connection is reused.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        ' A "*" entry with key "-1" is placed at position 0 of both lists and the combo, ahead of
        ' the real classes, which all have keys above zero.
        VehClasses.Add("*")
        ComboBoxVehicleClass.Items.Add("*")
        VehClassPk.Add("-1")
        Try
            oCmd = New OleDbCommand(sqlstring, gvAccessCn)
            dr = oCmd.ExecuteReader
            While dr.Read
                ' VehClassPk holds strings, so the key is converted on Add under Option Strict
                ' Off.
                VehClassPk.Add(dr(0))
                VehClasses.Add(dr(1))
                ComboBoxVehicleClass.Items.Add(dr(1))
            End While
            dr.Close()
            oCmd.Dispose()
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            MsgBox("Error executing " & sqlstring & vbNewLine & ex.Message, _
                   vbCritical, gvMsgBoxTitle)
            ' On a query failure the formula combo is never filled, so the user cannot make a
            ' valid selection.
            Exit Sub
        End Try

        sFormula = New List(Of String)
        ' The parent fills FormulaPk and FormulaName in matching order; sFormula is requested but
        ' not used here.
        mparent.GetFormulaDetails(FormulaPk, FormulaName, sFormula, False)
        For Each s As String In FormulaName
            ComboBoxFormula.Items.Add(s)
        Next s
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim vehClass As Integer
        Dim formula As Integer

        ' With nothing selected, SelectedItem is Nothing, which VB string comparison treats as
        ' equal to "", so this catches missing selections.
        If ComboBoxVehicleClass.SelectedItem = "" Or _
           ComboBoxFormula.SelectedItem = "" Then
            MsgBox("Both a vehicle class and an expression must be selected", _
                   vbExclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        vehClass = 0
        ' The position of the first entry whose name matches is used, so if two classes share a
        ' name, the first one's key is chosen.
        For Each v As String In VehClasses
            If v = ComboBoxVehicleClass.SelectedItem Then Exit For
            vehClass = vehClass + 1
        Next
        formula = 0
        For Each f As String In FormulaName
            If f = ComboBoxFormula.SelectedItem Then Exit For
            formula = formula + 1
        Next
        ' The dialog stays open when the parent reports a failed insert.
        If mparent.sqliteInsertVehicleClassMapping(VehClassPk(vehClass), FormulaPk(formula)) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
End Class
