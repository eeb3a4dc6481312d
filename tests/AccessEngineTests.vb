Imports Talbenor.WorkloadModeller

''' <summary>The Jet SQL the plug-in's own helpers send, as the jobs rely on it.</summary>
Public Class AccessEngineTests
    <Fact>
    Public Sub JetSqlOfThePluginRunsWithJetMeanings()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' A make-table query keeps the Jet types: its dates still come back as dates.
        Dim copy = Globals.MaterialiseView("tblIncidentApplianceAssociation", "Assigned")
        Dim columns = Globals.gvAccessCn.GetSchema("Columns").Rows.Cast(Of System.Data.DataRow)
        Assert.Equal(7, columns.Single(Function(r) CStr(r("TABLE_NAME")) = copy AndAlso CStr(r("COLUMN_NAME")) = "Assigned")("DATA_TYPE"))
        Assert.Equal(6, Globals.CountRecords(copy))
        ' TOP n inside TOP 1: the second appliance in attendance at incident 1001.
        Dim second As Date
        Assert.True(Globals.GetInAttendanceDateTime("tblIncidentApplianceAssociation", 201001, 2, second))
        Assert.Equal(New Date(2020, 3, 3, 8, 12, 0), second)
        ' Text compares without case; #date# literals are month first.
        Assert.Equal(2, Globals.CountRecords("tblBases WHERE BaseId = 's1' OR BaseId = 'S2'"))
        Assert.Equal(1, Globals.CountRecords("tblIncidents WHERE Start >= #03/04/2020# AND Start < #03/05/2020#"))
        ' STDEV and the other statistics of attendance minutes.
        Dim mean, sd, low, high As Double
        Assert.Equal(6, Globals.CountRecordsEx("tblIncidentApplianceAssociation", "(InAttendance-Assigned)*24*60", "", mean, sd, low, high))
        Assert.Equal(56 / 6, mean, 6)
        Assert.Equal(6.0, low, 6)
        Assert.Equal(15.0, high, 6)
        ' Views are not listed as tables.
        Globals.ExecuteSql("CREATE VIEW Anything AS SELECT * FROM tblBases")
        Assert.DoesNotContain("Anything", Globals.gvAccessCn.GetSchema("Tables", {Nothing, Nothing, Nothing, "Table"}).Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(2))))
    End Sub
End Class
