Imports System.Windows.Forms
Imports Talbenor.SIS.GisLink.Library

Public Class StartTests
    <Fact>
    Public Sub RibbonComesUpDisabledWithTheLicenceReason()
        ' Start(False) installs the plug-in on first use and makes a new map document, but opens
        ' no database.
        TestHost.Start(False)
        ' The audit file is named to the second: a start in the same second as the last one could not open its own.
        Threading.Thread.Sleep(1100)
        Dim apps As List(Of SisApplication) = Nothing
        ' Answering records any message box shown while the plug-ins load, so loading cannot stall
        ' on one.
        TestHost.Answering(Sub() apps = GisHost.LoadPlugins(New MapDocument("")))
        Dim group = apps.Single().RibbonGroup
        Assert.Equal("Workload Modeller", group.Text)
        Assert.Equal({"Set Filters", "Incidents", "Attendance", "Utilisation", "Predict", "Turnout", "Set up", "Data"},
                     group.Controls.Select(Function(b) b.Text).ToArray())
        ' Every button is expected to be disabled, each carrying the licence reason as its
        ' description.
        Assert.All(group.Controls, Sub(b)
                                       Assert.False(b.Enabled)
                                       Assert.Equal("Licence not found", b.Description)
                                   End Sub)
        ' Flushed first so that the audit text is on disk before the file is read.
        Talbenor.WorkloadModeller.Globals.AuditFile.Flush()
        Assert.Contains("Licence check failed", IO.File.ReadAllText(Talbenor.WorkloadModeller.Globals.AuditFileName))
        Assert.Equal({"New", "Open", "Import", "Export"},
                     group.Controls.Last().SubItems.Select(Function(b) b.Text).ToArray())
    End Sub
End Class
