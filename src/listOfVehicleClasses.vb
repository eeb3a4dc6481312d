' Loads every vehicle class with a pk above zero from tblVehicleClasses into items once, at
' construction, replacing null fields with defaults. The lookup functions then do linear scans by
' name or pk and return the first match or a fixed fallback value (-1, "", False or Nothing). Uses
' the shared global connection and leaves it open.
Imports System.Data.OleDb

Public Class listOfVehicleClasses
    Public items As New List(Of vehicleClass)

    Sub New()
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' The pk > 0 filter matches the one used by the sharing form, so both see the same set of
        ' classes.
        Dim sql As String = "SELECT VehicleClassPk, VehicleClass, InAttendanceTarget, SpecialRequest, AverageMPH, Description, SelectionOrder FROM tblVehicleClasses WHERE VehicleClassPk > 0"
        Dim cmd As New OleDbCommand(sql, gvAccessCn)
        Dim dr As OleDbDataReader = Nothing
        Try
            dr = cmd.ExecuteReader
        Catch ex As Exception
            topMostMsgBox("Error executing " & sql & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle & " / listOfVehicleClasses()")
            cmd.Dispose()
            ' When the query fails, items stays empty, and every lookup then returns its fallback
            ' value.
            Exit Sub
        End Try

        ' Finally makes sure the reader and command are released even if a field conversion throws
        ' partway through the rows.
        Try
        If dr.HasRows Then
            Dim vehicleClassPk As Integer
            Dim vehicleClassName As String
            Dim inAttendanceTarget As Double
            Dim specialRequest As Boolean
            Dim averageMPH As Double
            Dim description As String
            Dim selectionOrder As Integer

            While dr.Read
                ' Rows with a null pk are skipped entirely.
                If IsDBNull(dr("VehicleClassPk")) Then
                Else
                    vehicleClassPk = dr("VehicleClassPk")
                    vehicleClassName = ""
                    If IsDBNull(dr("VehicleClass")) Then
                    Else
                        vehicleClassName = dr("VehicleClass")
                    End If
                    ' Each field is reset before each row so a null never keeps the previous row's
                    ' value; the defaults are 0.0, False, 30.0 mph, Nothing and 0.
                    inAttendanceTarget = 0.0
                    If IsDBNull(dr("InAttendanceTarget")) Then
                    Else
                        inAttendanceTarget = dr("InAttendanceTarget")
                    End If
                    specialRequest = False
                    If IsDBNull(dr("SpecialRequest")) Then
                    Else
                        specialRequest = dr("SpecialRequest")
                    End If
                    averageMPH = 30.0
                    If IsDBNull(dr("AverageMPH")) Then
                    Else
                        averageMPH = dr("AverageMPH")
                    End If
                    description = Nothing
                    If IsDBNull(dr("Description")) Then
                    Else
                        description = dr("Description")
                    End If
                    selectionOrder = 0
                    If IsDBNull(dr("SelectionOrder")) Then
                    Else
                        selectionOrder = dr("SelectionOrder")
                    End If

                    Dim vehClass As New vehicleClass(vehicleClassPk, vehicleClassName, specialRequest)
                    If IsNothing(inAttendanceTarget) Then
                    Else
                        vehClass.inAttendanceTarget = inAttendanceTarget
                    End If
                    If IsNothing(averageMPH) Then
                    Else
                        vehClass.averageMPH = averageMPH
                    End If
                    ' description stays Nothing when the column was null, so in that case the
                    ' object keeps whatever its constructor set.
                    If IsNothing(description) Then
                    Else
                        vehClass.description = description
                    End If
                    If IsNothing(selectionOrder) Then
                    Else
                        vehClass.selectionOrder = selectionOrder
                    End If
                    items.Add(vehClass)
                End If
            End While
        End If
        Finally
            dr.Close()
            cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the pk of the first class whose name matches, or -1 when there is none; with
    ''' duplicate names, the earlier row wins.
    ''' </summary>
    Function getPkFromName(name As String) As Integer
        For Each v In items
            If v.name = name Then
                Return v.pk
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns "" for an unknown pk, which callers use as the not-found signal.
    ''' </summary>
    Function getNameFromPk(pk As Integer) As String
        For Each v In items
            If v.pk = pk Then
                Return v.name
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Returns False both for a class that is not dual staffed and for a name that is not loaded.
    ''' </summary>
    Function isDualStaffed(vehicleClassName As String) As Boolean
        For Each v In items
            If v.name = vehicleClassName Then
                Return v.isDualStaffed
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the matching class's resourcedBy list, or Nothing for an unknown name, so callers
    ''' must check for Nothing before using the result.
    ''' </summary>
    Function resourceList(vehicleClassName As String) As List(Of Integer)
        For Each v In items
            If v.name = vehicleClassName Then
                Return v.resourcedBy
            End If
        Next
        Return Nothing
    End Function

End Class
