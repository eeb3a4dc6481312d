''' <summary>
''' Every row of tblVehicleIncidentAssociation, loaded once at construction, for the additional
''' parameter checks of a model run (passesAdditionalParameters).
''' </summary>
Public Class ClassAdditVehIncParas
    Public ReadOnly items As New List(Of ClassVehIncPara)

    Public Sub New()
        If gvAccessCn Is Nothing Then gvAccessCn = New System.Data.OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        Dim sql = "SELECT tblVehicleIncidentAssociation.VehicleClassPk, OriginalIncidentType, MustAccompany, Qualifier, Para1, NamedPeriod " &
                  "FROM tblVehicleIncidentAssociation INNER JOIN tblVehicleClasses ON tblVehicleIncidentAssociation.VehicleClassPk = tblVehicleClasses.VehicleClassPk " &
                  "ORDER BY tblVehicleClasses.SelectionOrder"
        Dim cmd As New System.Data.OleDb.OleDbCommand(sql, gvAccessCn)
        Dim dr = cmd.ExecuteReader()
        While dr.Read()
            ' NULLs read as "" for text and 0 for MustAccompany, as the checks compare them.
            items.Add(New ClassVehIncPara With {
                .vcPk = CInt(dr(0)),
                .incidentCode = If(IsDBNull(dr(1)), "", CStr(dr(1))),
                .mustAccompany = If(IsDBNull(dr(2)), 0, CInt(dr(2))),
                .qualifier = If(IsDBNull(dr(3)), "", CStr(dr(3))),
                .para1 = If(IsDBNull(dr(4)), "", CStr(dr(4))),
                .namedPeriod = If(IsDBNull(dr(5)), "", CStr(dr(5)))})
        End While
        dr.Close()
        cmd.Dispose()
    End Sub
End Class

''' <summary>One vehicle class / incident type row with its additional parameters.</summary>
Public Class ClassVehIncPara
    Public vcPk As Integer
    Public incidentCode As String
    Public namedPeriod As String
    Public mustAccompany As Integer
    Public qualifier As String
    Public para1 As String
End Class
