' Stand-in for the GIS host's library Talbenor.SIS.GisLink.Library: the ribbon types the host
' hands to a plug-in. The host program itself is stubs/Host.
Namespace Talbenor.SIS.GisLink.Library
    <AttributeUsage(AttributeTargets.Class)>
    Public Class GisLinkProgramAttribute
        Inherits Attribute
        Public Sub New(name As String)
        End Sub
    End Class

    Public Class SisClickArgs
        Inherits EventArgs
        Public ReadOnly Property MapModeller As MapModeller
        Public Sub New(modeller As MapModeller)
            MapModeller = modeller
        End Sub
    End Class

    Public Class SisRibbonButton
        Public ReadOnly Property Text As String
        Public ReadOnly Property Click As EventHandler(Of SisClickArgs)
        Public Property LargeImage As Boolean
        Public Property Description As String = ""
        Public Property Help As String = ""
        Public Property Icon As Object
        Public Property Enabled As Boolean = True
        Public ReadOnly Property SubItems As New List(Of SisRibbonButton)
        Public Sub New(text As String, handler As EventHandler(Of SisClickArgs))
            Me.Text = text
            Click = handler
        End Sub
    End Class

    Public Class SisRibbonGroup
        Public Property Text As String = ""
        Public Property Icon As Object
        Public ReadOnly Property Controls As New List(Of SisRibbonButton)
    End Class

    ''' <summary>The host application as a plug-in sees it: one ribbon group and one map document.</summary>
    Public Class SisApplication
        Public ReadOnly Property RibbonGroup As New SisRibbonGroup
        Public ReadOnly Property Document As MapDocument
        Public Sub New(document As MapDocument)
            Me.Document = document
        End Sub
        Public Function TakeoverManager() As MapManager
            Return New MapManager(Document)
        End Function
        Public ReadOnly Property TakeoverMapModeller As MapModeller
            Get
                Return New MapModeller(Document)
            End Get
        End Property
        ''' <summary>What the host does on a click: the handler gets a new MapModeller.</summary>
        Public Sub Click(button As SisRibbonButton)
            button.Click.Invoke(button, New SisClickArgs(New MapModeller(Document)))
        End Sub
    End Class

    Public Class InGeoLink
        Public Enum eComType As Integer
            ACOMMAND_ENTITY = 3
            AVIEW_VIEW = 4
            AOVERLAY_OVERLAY = 5
            ADATASET_DATASET = 6
        End Enum
    End Class

    Public Class MapObjects
    End Class

    Public Class ColorScheme
    End Class
End Namespace
