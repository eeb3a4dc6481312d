' Serves as the base record for one queued batch step: it carries the target database, an
' operation tag and a workbook type, and declares setSIS for subclasses to override. The
' XmlInclude list lets XmlSerializer write and read the listed subclasses when they are held as
' BatchOperation, as in ClassBatch.Models.
Imports Talbenor.SIS.GisLink.Library

<Serializable(),
Xml.Serialization.XmlInclude(GetType(TurnOutModel)),
Xml.Serialization.XmlInclude(GetType(PredictModel)),
Xml.Serialization.XmlInclude(GetType(Filters)),
Xml.Serialization.XmlInclude(GetType(Attendance)),
Xml.Serialization.XmlInclude(GetType(Utilisation)),
Xml.Serialization.XmlInclude(GetType(Incidents)),
Xml.Serialization.XmlInclude(GetType(Comparison)),
Xml.Serialization.XmlInclude(GetType(batchWorkbook))> Public Class BatchOperation

    Private _wmDatabase As String
    Private _operation As String
    Private _workbookType As wmWorkbookType

    ''' <summary>
    ''' Captures the current DatabaseName at construction; XmlSerializer also needs this
    ''' parameterless constructor.
    ''' </summary>
    Public Sub New()
        _wmDatabase = DatabaseName
        _operation = ""
        _workbookType = wmWorkbookType.NotRecognized
    End Sub

    ''' <summary>
    ''' Does nothing here; subclasses override it to attach the map manager that their options are
    ''' written through.
    ''' </summary>
    Public Overridable Sub setSIS(sis As MapManager)

    End Sub

    ''' <summary>
    ''' Sets the same field as the WorkbookType property.
    ''' </summary>
    Public Sub setWorkbookType(wmtype As wmWorkbookType)
        _workbookType = wmtype
    End Sub
    Public Function getWorkbookType() As wmWorkbookType
        Return _workbookType
    End Function

    Public Property WmDatabase As String
        Get
            Return _wmDatabase
        End Get
        Set(value As String)
            _wmDatabase = value
        End Set
    End Property

    Public Property Operation As String
        Get
            Return _operation
        End Get
        Set(value As String)
            _operation = value
        End Set
    End Property

    Public Property WorkbookType As wmWorkbookType
        Get
            Return _workbookType
        End Get
        Set(value As wmWorkbookType)
            _workbookType = value
        End Set
    End Property

End Class
