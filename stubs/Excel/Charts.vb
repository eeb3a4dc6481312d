' Part of the Excel stand-in: charts and shapes. ClosedXML draws neither, so what the plug-in
' sets on them is only recorded on these objects.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
    Public Class ChartObjects
        ''' <summary>
        ''' Position and size are ignored, and the new chart is not kept in this collection, unlike
        ''' Excel, which embeds it on the sheet.
        ''' </summary>
        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Return New ChartObject
        End Function
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart
        Public Sub Activate()
        End Sub
    End Class

    Public Class Chart
        Public Property Source As Range
        Public Property PlotBy As XlRowCol
        Public Property ChartType As XlChartType
        Public Property HasTitle As Boolean
        Public Property HasLegend As Boolean
        Public ReadOnly Property ChartTitle As New TextHolder
        Public ReadOnly Property Legend As New Legend
        Public ReadOnly Property Shapes As New Shapes
        Private ReadOnly _axes As New Axes
        Public Sub SetSourceData(Source As Range)
            Me.Source = Source
        End Sub
        Public Sub ApplyDataLabels(Type As XlDataLabelsType)
        End Sub
        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As Object = Nothing) As Object
            If Type Is Nothing OrElse TypeOf Type Is System.Reflection.Missing Then Return _axes
            ' AxisGroup is ignored, so primary and secondary axes of one type are the same object
            ' here, unlike Excel.
            Return _axes.Item(Type, AxisGroup)
        End Function
    End Class

    Public Class TextHolder
        Public Property Text As String = ""
    End Class

    Public Class Legend
        Public Property Position As XlLegendPosition
    End Class

    Public Class Axes
        Private ReadOnly _axes As New Dictionary(Of Integer, Axis)
        Default Public ReadOnly Property Item(Type As XlAxisType, Optional AxisGroup As Object = Nothing) As Axis
            Get
                If Not _axes.ContainsKey(Type) Then _axes(Type) = New Axis
                Return _axes(Type)
            End Get
        End Property
    End Class

    Public Class Axis
        Public Property HasTitle As Boolean
        Public ReadOnly Property AxisTitle As New TextHolder
        Public ReadOnly Property TickLabels As New TickLabels
        Public Property TickLabelSpacing As Integer
        Public Sub [Select]()
        End Sub
    End Class

    Public Class TickLabels
        Public Property Orientation As XlTickLabelOrientation
    End Class

    Public Class Shapes
        Public Function AddShape(Type As MsoAutoShapeType, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Return New Shape
        End Function
        Public Function AddLine(BeginX As Single, BeginY As Single, EndX As Single, EndY As Single) As Shape
            Return New Shape
        End Function
        Public Function AddTextbox(Orientation As MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Return New Shape
        End Function
    End Class

    Public Class Shape
        Public Property Name As String = ""
        Public ReadOnly Property TextFrame As New TextFrame
        Public ReadOnly Property Fill As New FillFormat
        Public ReadOnly Property Line As New LineFormat
    End Class

    Public Class TextFrame
        Private ReadOnly _characters As New Characters
        Public Property HorizontalAlignment As XlHAlign
        Public Property VerticalAlignment As XlVAlign
        Public Property MarginLeft As Single
        Public Property MarginRight As Single
        Public Property MarginTop As Single
        Public Property MarginBottom As Single
        ''' <summary>
        ''' Start and Length are ignored, so every span gives the same Characters, where Excel
        ''' returns just that span.
        ''' </summary>
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Return _characters
        End Function
    End Class

    Public Class Characters
        Public Property Text As String = ""
        Public ReadOnly Property Font As New Font
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class FillFormat
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property Transparency As Single
    End Class

    Public Class LineFormat
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property DashStyle As MsoLineDashStyle
    End Class
End Namespace
