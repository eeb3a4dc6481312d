Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class FilterTests
    ''' <summary>Checks the listed entries of a frmFilter dialog and saves them.</summary>
    Public Shared Function Choose(ParamArray entries() As String) As Action(Of Form)
        Return Sub(f)
                   Dim filter = TryCast(f, frmFilter)
                   If filter Is Nothing Then Return
                   For Each item As ListViewItem In filter.lvEntities.Items
                       item.Checked = entries.Contains(item.Text)
                   Next
                   filter.cmdSave.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub ATypeAndADateRangeLeaveJustThoseRowsAndAreKept()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' Cleared so that Last() below can only return a message from this run. If no message
        ' appears, Last() fails instead of matching an import message.
        TestHost.Messages.Clear()
        Dim form As New frmSetFilters(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        form.chkIncidentOriginal.Checked = True
                                        ' This button opens frmFilter, which Choose("FIRE")
                                        ' answers. DialogResult.No is the answer given to a
                                        ' question dialog in the same run.
                                        form.cmdSetFilterIncidentOriginal.PerformClick()
                                        ' "On or after 3 March" and "before 4 March" together keep
                                        ' only 3 March. Combined with FIRE, that leaves one
                                        ' incident and its two callouts.
                                        form.dtpOnAfter.Value = New Date(2020, 3, 3)
                                        form.chkDateOnAfter.Checked = True
                                        form.dtpBefore.Value = New Date(2020, 3, 4)
                                        form.chkDateBefore.Checked = True
                                        form.cmdCheck.PerformClick()
                                    End Sub, Choose("FIRE"), DialogResult.No)
        Assert.StartsWith("The set filters applied to the historic data will return:" & vbCrLf & "1 Incident" & vbCrLf & "2 Callouts",
                          TestHost.Messages.Last())
        ' A second frmSetFilters reads back the saved choices. The dates are compared by Date
        ' alone because the picker's value may carry a time of day.
        Dim again As New frmSetFilters(mm)
        TestHost.ShowAndDrive(again, Sub()
                                         Assert.True(again.chkIncidentOriginal.Checked)
                                         Assert.Equal("FIRE", again.txtIncidentOriginal.Text)
                                         Assert.Equal(New Date(2020, 3, 4), again.dtpBefore.Value.Date)
                                     End Sub)
    End Sub

    <Fact>
    Public Sub TheSpatialMaskIncludesTheIncidentsInsideTheSelectedArea()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' The user has selected an area round station S1's incidents on the map.
        Dim area As New Talbenor.SIS.GisLink.Library.MapItem With {.ItemClass = "Area"}
        ' The rectangle spans eastings 800 to 1400 and northings 700 to 1200, round S1 at (1000,
        ' 1000).
        area.Geometry.Add(New List(Of Double()) From {New Double() {800, 700, 0}, New Double() {1400, 700, 0},
                                                       New Double() {1400, 1200, 0}, New Double() {800, 1200, 0}})
        TestHost.Document.Selection.Add(area)
        TestHost.Messages.Clear()
        Dim form As New frmSetFilters(mm)
        TestHost.ShowAndDrive(form, Sub() form.cmdSetSpatialFilter.PerformClick())
        Assert.StartsWith("In the historic data..." & vbCrLf & "2 are included by the mask, and" & vbCrLf & "2", TestHost.Messages.Last())
        ' -1 marks an incident inside the mask and 0 one outside, two of each, matching the counts
        ' in the message.
        Assert.Equal({"201001|-1", "201002|0", "201003|-1", "201005|0"},
                     TestHost.Query("SELECT IncidentNo, SpatiallyIncluded FROM tblIncidents ORDER BY IncidentNo").Select(Function(r) r(0) & "|" & r(1)))
        ' An area round every incident leaves none outside it.
        area.Geometry(0) = New List(Of Double()) From {New Double() {0, 0, 0}, New Double() {9000, 0, 0}, New Double() {9000, 9000, 0}, New Double() {0, 9000, 0}}
        ' The same MapItem stays in the selection with its ring replaced, so the new form sees the
        ' larger area.
        Dim again As New frmSetFilters(mm)
        TestHost.ShowAndDrive(again, Sub() again.cmdSetSpatialFilter.PerformClick())
        Assert.StartsWith("In the historic data..." & vbCrLf & "4 are included by the mask, and" & vbCrLf & "0", TestHost.Messages.Last())
    End Sub
End Class
