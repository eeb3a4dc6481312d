''' <summary>
''' The three lists are parallel: index i in each refers to the same incident.
''' </summary>
Public Class NonRoutablePoints
    Private _IncidentId As New List(Of Integer)
    Private _Easting As New List(Of Double)
    Private _Northing As New List(Of Double)
    Private sis As Talbenor.SIS.GisLink.Library.MapModeller

    Public Sub New(ByVal sisDesktop As Talbenor.SIS.GisLink.Library.MapModeller)
        sis = sisDesktop
    End Sub

    ReadOnly Property Count() As Integer
        Get
            Count = _IncidentId.Count
        End Get
    End Property

    Public Sub Add(ByVal IncidentNo As Integer, ByVal Easting As Double, ByVal Northing As Double)
        'If this point has already been added then ignore
        Dim Existing As Integer
        ' Duplicate incident numbers are ignored, so the first coordinates stay and nothing more
        ' is logged.
        For Each Existing In _IncidentId
            If Existing = IncidentNo Then Exit Sub
        Next Existing
        _IncidentId.Add(IncidentNo)
        _Easting.Add(Easting)
        _Northing.Add(Northing)
        ' Count is 1 only right after the first add, so the heading is logged once.
        If _IncidentId.Count = 1 Then AuditFileWrite("The following Incident(s) cannot be routed to", False) 'the first time we add to the list write a heading
        'Write details of the unroutable point
        AuditFileWrite(CStr(IncidentNo) & ", " & Format(Easting, "0.00") & ", " & Format(Northing, "0.00"), False)
    End Sub

    Public Sub CreateOverlay()
        ' With no points recorded, no overlay is created.
        If _IncidentId.Count Then

            'Get the current overlay number (there should have already been a map created)
            Dim nOverlay As Integer = sisGetInt(sis, 4, 0, "_nOverlay&")

            'Create a backup overlay at this position for any non-routable points
            sisCreateInternalOverlay(sis, "Unroutable points", CShort(nOverlay))

            'Make this overlay the new default overlay
            sisSetInt(sis, 4, 0, "_nDefaultOverlay&", nOverlay)

            'Now put a point in this overlay for each unroutable incident
            Dim i As Integer
            For i = 0 To _IncidentId.Count - 1
                sisCreatePoint(sis, _Easting(i), _Northing(i), 0, "", 0, 1)
                ' Tag the point just created, before it is updated.
                sisSetInt(sis, 0, 0, "IncidentNo&", _IncidentId.Item(i))
                sisUpdateItem(sis)
            Next i

            'Now set the symbolisation of the overlay if required
            If gvViewSymbol <> "" Then
                sisSetStr(sis, 5, nOverlay, "_shape$", gvViewSymbol)
                ' A near-zero scale leaves the overlay's default point scale.
                If Math.Abs(gvViewGPointScale) > 0.001 Then sisSetFlt(sis, 5, nOverlay, "GPointScaleOverride#", gvViewGPointScale)
            End If
        End If
    End Sub

End Class
