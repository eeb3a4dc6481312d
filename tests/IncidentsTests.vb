Imports Talbenor.WorkloadModeller

Public Class IncidentsTests
    ''' <summary>
    ''' Runs the incidents-and-stations calculation on Historic Data. stationGrounds counts by
    ''' owning station, and otherwise the count is by responding station. ResultsReader collects
    ''' what the results dialog shows.
    ''' </summary>
    Private Shared Function Analyse(stationGrounds As Boolean, Optional import As Boolean = True) As ResultsReader
        Dim mm = TestHost.Start()
        If import Then ImportTests.ImportTestData(mm)
        Dim results As New ResultsReader
        Dim form As New frmIncidentsAndStations(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.RadioButtonStationGrounds.Checked = stationGrounds
                                        form.RadioButtonRespondingStations.Checked = Not stationGrounds
                                        form.cbTable.SelectedItem = "Historic Data"
                                        form.cmdCalculate.PerformClick()
                                    End Sub, AddressOf results.OnDialog)
        Return results
    End Function

    <Fact>
    Public Sub StationGroundsCountTheIncidentsEachStationOwns()
        Dim results = Analyse(True)
        ' Three of the four incidents are counted, because the owner of 1005 is not in tblBases.
        ' On the sheet, row 2 is S1, after the header.
        Assert.Equal({"S1|North|2", "S2|South|1"}, results.Rows.Select(Function(r) String.Join("|", r)))
        Dim sheet = results.Sheet("Results")
        Assert.Equal("S1", sheet.Cell(2, 1).GetString())
        Assert.Equal(2.0, sheet.Cell(2, 3).GetDouble())
    End Sub

    <Fact>
    Public Sub RespondingStationsCountTheCalloutsOfEachStation()
        ' Incident 1005 is owned by a station not in tblBases, so the filtered view leaves its callout out.
        Dim results = Analyse(False)
        Assert.Equal({"S1|North|2", "S2|South|3"}, results.Rows.Select(Function(r) String.Join("|", r)))
        ' Row 3 of the sheet is S2, the second station, with its three callouts.
        Assert.Equal(3.0, results.Sheet("Results").Cell(3, 3).GetDouble())
    End Sub

    <Fact>
    Public Sub ADatabaseWithNoCalloutsGivesAnEmptyResult()
        ' With import False the database has no incidents or callouts, yet the sheet still gets
        ' its header.
        Dim results = Analyse(False, False)
        Assert.Empty(results.Rows)
        Assert.Equal("Station Id", results.Sheet("Results").Cell(1, 1).GetString())
    End Sub
End Class
