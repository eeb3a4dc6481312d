' Holds the ordered list of batch operations, which is serialized as one unit; the XmlInclude list
' on BatchOperation lets subclass entries round-trip.
Imports Talbenor.SIS.GisLink.Library.MapManager

<Serializable()> Public Class ClassBatch

    Private _models As List(Of BatchOperation)
    Public Sub New()
        _models = New List(Of BatchOperation)
    End Sub

    Public Property Models As List(Of BatchOperation)
        Get
            Return _models
        End Get
        Set(value As List(Of BatchOperation))
            _models = value
        End Set
    End Property


End Class
