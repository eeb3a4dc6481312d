Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.WorkloadModeller

Public Class LifeRiskTests
    <Fact>
    Public Sub LifeRiskCategoriesComeFromTheAreaAroundEachIncident()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' Reference data: dwellings carry a life risk; the map has an area of high risk round station S1.
        Globals.ExecuteSql("INSERT INTO tblLifeRiskCategories (Category, SortOrder) VALUES ('High', 1)")
        Globals.ExecuteSql("INSERT INTO tblLifeRisks (MainType, SubType) VALUES ('Dwelling', '*')")
        Globals.ExecuteSql("UPDATE tblIncidents SET LifeRiskMainType = 'Dwelling'")
        Dim ds = TestHost.Document.NewDataset("AInternalDts")
        ' The overlay reads its items from a new internal dataset. Its Category$ schema column is
        ' the property that the form later offers in cbProperties.
        Dim overlay = TestHost.Document.InsertOverlay("RiskAreas", 0, ds)
        overlay.Schema.Add(New Talbenor.SIS.GisLink.Library.SchemaColumn With {.Formula = "Category$", .Description = "Category"})
        Dim area As New MapItem With {.ItemClass = "Area"}
        ' This is the same rectangle as in the spatial filter test, 800 to 1400 east and 700 to
        ' 1200 north, round station S1.
        area.Geometry.Add(New List(Of Double()) From {New Double() {800, 700, 0}, New Double() {1400, 700, 0},
                                                       New Double() {1400, 1200, 0}, New Double() {800, 1200, 0}})
        ' The property is stored under the column's description, Category, while the form selects
        ' it by its formula, Category$.
        area.Properties("Category") = "High"
        ds.Add(area)
        TestHost.Messages.Clear()
        Dim form As New frmSetLifeRisk(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.cbOverlays.SelectedItem = "RiskAreas"
                                        form.cbProperties.SelectedItem = "Category$"
                                        form.cmdSetLifeRisks.PerformClick()
                                    End Sub)
        Assert.StartsWith("Life Risk Summary", TestHost.Messages.Last())
        ' Only 201001 and 201003 fall inside the area and get High. The other two are left blank
        ' and are not given a default category.
        Assert.Equal({"201001|High", "201002|", "201003|High", "201005|"},
                     TestHost.Query("SELECT IncidentNo, LifeRiskCategory FROM tblIncidents ORDER BY IncidentNo").Select(Function(r) r(0) & "|" & r(1)))
    End Sub
End Class
