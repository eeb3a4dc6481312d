' Defines an incidents batch operation that holds a model name, an output workbook path and two
' analysis settings read from the profile when it is constructed. SetOptions writes all four
' values back to the profile, then sets the inherited ResultsType and ResultsTableSource from the
' calculation setting. ToString uses the same calculation test, so its label always matches the
' chosen results type. The MapManager must be set, through the constructor or setSIS, before
' SetOptions runs.
Option Explicit On
Option Strict On

Imports System.Text

Imports Talbenor.SIS.GisLink.Library

Public Class Incidents
    Inherits BatchOperation

    ' Workload Modeller batch option manager.

    Private _modelName As String = ""                    ' a model in Plan=RefStat or Modelling=Model
    Private _outputFile As String = ""                   ' An Excel workbook to hold the results.
    Private _sis As MapManager = Nothing
    ''' <summary>
    ''' The calculation setting chooses between results type 1 and results type 2.
    ''' </summary>
    Private _Calculation As String = ""                  ' Calculation=[In|Out]
    Private _RespondingSpider As String = ""               ' Yes, No

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The profile is read here, so sis must already be usable when this constructor runs.
    ''' </summary>
    Public Sub New(ByVal sis As MapManager,
                      ByVal modelName As String,
                      ByVal outputFile As String)

        Operation = "INCIDENTS"
        _sis = sis
        _modelName = modelName
        _outputFile = outputFile

        ' The default "Incidents" starts with "IN", so a missing setting leads to the
        ' single-incident results path.
        _Calculation = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::Calculation$", "Incidents")
        _RespondingSpider = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Analysis::Incidents::RespondingSpider$", "No")
    End Sub

    Public Overrides Sub setSIS(ByVal sis As MapManager)
        _sis = sis
    End Sub

    Public Sub SetOptions()

        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::ModelName$", _modelName)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::OutputFileName$", _outputFile)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::Incidents::Calculation$", _Calculation)
        sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Analysis::Incidents::RespondingSpider$", _RespondingSpider)


        ' This is a case-insensitive prefix test. "Incidents" or "In" gives type 1. "Out", an
        ' empty string or any other value gives type 2.
        If _Calculation.ToUpper.StartsWith("IN") Then         ' Single incidents
            ResultsType = 1
            ResultsTableSource = "tblIncidentApplianceAssociation"
        Else                                                  ' Spider calculations. Either RG or APP. (single appliance spiders)
            ResultsType = 2
            ' Any casing of "historic data" reads from the association table. Any other name
            ' builds a table name, for example model "Peak" gives "tblMO_Peak", and an empty name
            ' gives "tblMO_".
            If _modelName.ToUpper = "HISTORIC DATA" Then
                ResultsTableSource = "tblIncidentApplianceAssociation"
            Else
                ResultsTableSource = "tblMO_" & _modelName
            End If
        End If

    End Sub

    Public Overrides Function ToString() As String
        ' Display on the operations grid.

        Dim str As New StringBuilder

        ' The station grounds label leaves out the model and the file. Only the responding
        ' stations label shows them.
        If _Calculation.ToUpper.StartsWith("IN") Then
            str.Append("Station Grounds. ")
        Else
            str.Append("Responding Stations. ")
            str.AppendFormat("Model={0}. File={1}.", _modelName, Utils.GetFileNameFromFullPath(_outputFile))
        End If

        Return str.ToString

    End Function

    Public Property OutputFile() As String
        Get
            Return _outputFile
        End Get

        Set(ByVal Value As String)
            _outputFile = Value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return _modelName
        End Get

        Set(ByVal Value As String)
            _modelName = Value
        End Set
    End Property

    Public Property Calculation() As String
        Get
            Return _Calculation
        End Get

        Set(ByVal Value As String)
            _Calculation = Value
        End Set
    End Property

    Public Property RespondingSpider() As String
        Get
            Return _RespondingSpider
        End Get

        Set(ByVal Value As String)
            _RespondingSpider = Value
        End Set
    End Property

End Class
