Imports System.IO
Imports Talbenor.SIS.GisLink.Library
Imports Talbenor.WorkloadModeller

''' <summary>
''' These tests create and open database files through the named click handlers. Each one checks
''' Globals.DatabaseName and the profile entry "WorkloadModeller::DatabaseName$", which a later
''' start reads back. A file that fails to open leaves both empty.
''' </summary>
Public Class DatabaseTests
    <Fact>
    Public Sub NewDatabaseIsCreatedOpenedAndRemembered()
        TestHost.Start(False)
        Dim profile = TestHost.LocalPath(TestHost.NewFile(".txt"))
        ' A fresh profile file means no database is remembered yet. The restart below builds a new
        ' document over the same file to read the entry back.
        TestHost.Document = New MapDocument(profile)
        ' The database's folder begins with "t", as in "\tmp".
        Dim db = TestHost.NewFile(".mdb")
        TestHost.Click("buttonDatabaseNewClick", TestHost.FileDialogAnswer(db))
        Assert.Empty(TestHost.Messages)
        Assert.Equal(db, Globals.DatabaseName)
        Assert.Equal(db, TestHost.Document.GetProfile("WorkloadModeller::DatabaseName$", ""))
        ' The compatibility flags ran: the dual-staffing shift was added, its seven elements keyed by COUNTER.
        Dim shift = TestHost.Query("SELECT ShiftId FROM tblShiftSystems WHERE ShiftName = '# Dual Staffing #'").Single()
        Assert.Equal(7, TestHost.Query($"SELECT pk FROM tblShiftSystemElements WHERE ShiftId = {shift(0)}").Count)
        ' The audit file is flushed before it is read, so the "Database created" line is already
        ' on disk.
        Globals.AuditFile.Flush()
        Assert.Contains("Database created:" & vbTab & db, File.ReadAllText(Globals.AuditFileName))
        ' The next start reads the remembered database from the same profile file and opens it.
        TestHost.Document = New MapDocument(profile)
        ' Clearing the name makes DatabaseOpen take it from the profile, not from the earlier
        ' session.
        Globals.DatabaseName = ""
        Dim opened As Boolean
        TestHost.Answering(Sub() opened = Globals.DatabaseOpen(New MapModeller(TestHost.Document)))
        Assert.True(opened, String.Join("|", TestHost.Messages))
        Assert.Equal(db, Globals.DatabaseName)
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNotADatabaseIsReportedAndForgotten()
        TestHost.Start(False)
        Dim notDb = TestHost.NewFile(".mdb")
        File.WriteAllText(TestHost.LocalPath(notDb), "not a database")
        TestHost.Click("buttonDatabaseOpenClick", TestHost.FileDialogAnswer(notDb))
        Assert.StartsWith("Database could not be opened.", TestHost.Messages.Last())
        Assert.Equal("", Globals.DatabaseName)
        ' The default "x" would come back if the entry were missing. Getting "" shows the entry
        ' was cleared, not left out.
        Assert.Equal("", TestHost.Document.GetProfile("WorkloadModeller::DatabaseName$", "x"))
    End Sub

    <Fact>
    Public Sub OpeningAnExistingDatabaseSelectsIt()
        TestHost.Start()
        Dim db = Globals.DatabaseName
        ' Start() creates a database and Start(False) starts again without one. This way only the
        ' open click can select it.
        TestHost.Start(False)
        TestHost.Click("buttonDatabaseOpenClick", TestHost.FileDialogAnswer(db))
        Assert.Empty(TestHost.Messages)
        Assert.Equal(db, TestHost.Document.GetProfile("WorkloadModeller::DatabaseName$", ""))
    End Sub
End Class
