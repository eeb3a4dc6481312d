' Holds one vehicle class record keyed by its pk, with a name, special-request flag, attendance
' target, average speed, description and selection order. Construction loads the pks that resource
' this class from tblVehicleClassResourcedBy, and that list decides whether the class counts as
' dual staffed. All other values are set afterwards through the properties.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System

Public Class vehicleClass
    Private _pk As Integer
    Private _name As String
    Private _isSpecialRequest As Boolean
    Private _inAttendanceTarget As Double = 0.0
    ''' <summary>
    ''' Used until a caller sets averageMPH, so a new class assumes 30 mph.
    ''' </summary>
    Private _averageMph As Double = 30.0
    Private _description As String = Nothing
    Private _selectionOrder As Integer = Nothing
    Private _resourcedBy As List(Of Integer)

    Public Sub New(pk As Integer, name As String, isSpecialRequest As Boolean)
        Me._pk = pk
        Me._name = name
        Me._isSpecialRequest = isSpecialRequest
        ' Runs during construction, so every new instance queries the database and resourcedBy is
        ' not Nothing once the constructor returns.
        Call getResourcedByPks()
    End Sub

    Private Sub getResourcedByPks()
        ' Each call starts from a new empty list, so pks from an earlier load are not kept.
        Me._resourcedBy = New List(Of Integer)
        For Each l In Globals.PopulateListFromDatabase(String.Format("SELECT ResourcedBy FROM tblVehicleClassResourcedBy WHERE VehicleClassPk={0}", Me._pk), True)
            ' Each value the query returns is converted with CInt; a value that cannot be
            ' converted throws and aborts construction.
            Me._resourcedBy.Add(CInt(l))
        Next
    End Sub

#Region "Properties"
    Public Property pk As Integer
        Get
            Return Me._pk
        End Get
        Set(value As Integer)
            Me._pk = value
        End Set
    End Property

    Public Property name As String
        Get
            Return Me._name
        End Get
        Set(value As String)
            Me._name = value
        End Set
    End Property

    Public Property isSpecialRequest As Boolean
        Get
            Return Me._isSpecialRequest
        End Get
        Set(value As Boolean)
            Me._isSpecialRequest = value
        End Set
    End Property

    Public Property inAttendanceTarget As Double
        Get
            Return Me._inAttendanceTarget
        End Get
        Set(value As Double)
            Me._inAttendanceTarget = value
        End Set
    End Property

    Public Property averageMPH As Double
        Get
            Return Me._averageMph
        End Get
        Set(value As Double)
            Me._averageMph = value
        End Set
    End Property

    Public Property description As String
        Get
            ' Callers get an empty string instead of Nothing when the stored text is Nothing or
            ' whitespace only.
            If String.IsNullOrWhiteSpace(Me._description) Then
                Return ""
            Else
                Return Me._description
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                Me._description = Nothing
            Else
                Me._description = value
            End If
            Me._description = value
        End Set
    End Property

    Public Property selectionOrder As Integer
        Get
            If IsNothing(Me._selectionOrder) Then
                Return -1
            Else
                Return Me._selectionOrder
            End If
        End Get
        Set(value As Integer)
            If IsNothing(value) Then
                Me._selectionOrder = 0
            Else
                ' Negative orders are clamped, so setting -3 stores 0.
                If value < 0 Then
                    Me._selectionOrder = 0
                Else
                    Me._selectionOrder = value
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property resourcedBy As List(Of Integer)
        Get
            Return Me._resourcedBy
        End Get
    End Property

    Public ReadOnly Property isDualStaffed As Boolean
        Get
            ' True as soon as one resourcing pk was loaded; an empty query result gives False.
            Return (Me._resourcedBy.Count > 0)
        End Get
    End Property

#End Region

End Class
