Imports System.IO
Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class ImportTests
    ''' <summary>
    ''' Test files are read from a TestData folder beside the running program.
    ''' </summary>
    Public Shared ReadOnly DataFolder As String = Path.Combine(Application.StartupPath, "TestData")

    ''' <summary>
    ''' Two stations, then Data > Import of the test files, as a user runs it, with callout options
    ''' that fill missing times: mobilised a minute after assignment, in attendance five minutes
    ''' later, released at the incident's stop.
    ''' </summary>
    Public Shared Sub ImportTestData(mm As Talbenor.SIS.GisLink.Library.MapModeller, Optional prefix As String = "",
                                     Optional incidents As Boolean = True, Optional callouts As Boolean = True)
        ' Each entry is "key=value", split on "=" into a callout-option profile key and its value.
        ' The gaps 1.0 and 5 are minutes, as the times checked in the import test show.
        For Each kv In {"SetMobilised$=Yes", "MobilisedGap$=1.0", "SetInattendance$=Yes", "InAttendanceGap$=5", "SetReleasedFromIncidentStop$=Yes"}
            TestHost.Document.SetProfile("WorkloadModeller::CalloutOption::" & kv.Split("="c)(0), kv.Split("="c)(1))
        Next
        ' Stations are added only to an empty tblBases, so a second call in one test adds neither
        ' twice. S9, which the test files name, is not added, so its callout is reported.
        If Globals.CountRecords("tblBases") = 0 Then
            Globals.ExecuteSql("INSERT INTO tblBases (BaseId, BaseName, Easting, Northing, OverBorder) VALUES ('S1', 'North', 1000, 1000, 0)")
            Globals.ExecuteSql("INSERT INTO tblBases (BaseId, BaseName, Easting, Northing, OverBorder) VALUES ('S2', 'South', 5000, 5000, 0)")
        End If
        Dim form As New frmLoadIncidentData(mm)
        TestHost.ShowAndDrive(form, Sub()
                                        ' An empty path leaves that file out, so incidents and
                                        ' callouts can be imported in separate runs.
                                        form.txtIncidentFile.Text = If(incidents, Path.Combine(DataFolder, prefix & "incidents.csv"), "")
                                        form.txtCalloutFile.Text = If(callouts, Path.Combine(DataFolder, prefix & "callouts.csv"), "")
                                        form.cmdImport.PerformClick()
                                    End Sub)
    End Sub

    <Fact>
    Public Sub ImportLoadsIncidentsCalloutsAndTheirReferenceRows()
        Dim mm = TestHost.Start()
        ImportTestData(mm)
        Dim report = TestHost.Messages.Last()
        ' Four incidents are imported. The 1004 line, whose date cannot be read, is reported
        ' instead of imported.
        Assert.True(report.StartsWith("4 incidents and 6 callouts imported"), report)
        Assert.Contains("Incident line '1004,xx/03/2020", report)
        Assert.Contains("station S9 is not in tblBases", report)
        Assert.Contains("incident 9999: the incident is not in the database", report)
        ' Under the default numbering the two-digit year goes in front: 20 and 1001 give 201001.
        Assert.Equal({201001L, 201002L, 201003L, 201005L}, TestHost.Query("SELECT IncidentNo FROM tblIncidents ORDER BY IncidentNo").Select(Function(r) CLng(r(0))))
        Assert.Equal("S1", TestHost.Query("SELECT OwningStation FROM tblIncidents WHERE IncidentNo = 201003").Single()(0))
        Assert.Equal(2, TestHost.Query("SELECT * FROM tblAppliances a JOIN tblVehicleClasses c ON a.VehicleClass = c.VehicleClassPk WHERE c.VehicleClass = 'Pump'").Count)
        Assert.Equal(2, TestHost.Query("SELECT * FROM tblIncidentTypeOriginal WHERE IncidentType IN ('FIRE', 'RTC')").Count)
        ' The callout with no times: mobilised a minute after assignment, in attendance five after that,
        ' released at the incident's stop.
        Dim gaps = TestHost.Query("SELECT Assigned, Mobilised, InAttendance, Released, AssignedDayOfWeek, AssignedTime FROM tblIncidentApplianceAssociation WHERE IncidentNo = 201003").Single()
        ' Dates are stored as OLE Automation day counts, so one minute is 1/1440. Mobilised is at
        ' +1/1440 and in attendance at +6/1440, which is 1 minute plus 5.
        Dim assigned = New Date(2020, 3, 4, 2, 15, 0).ToOADate()
        Assert.Equal(assigned, CDbl(gaps(0)), 6)
        Assert.Equal(assigned + 1 / 1440, CDbl(gaps(1)), 6)
        Assert.Equal(assigned + 6 / 1440, CDbl(gaps(2)), 6)
        Assert.Equal(New Date(2020, 3, 4, 3, 0, 0).ToOADate(), CDbl(gaps(3)), 6)
        ' 4 March 2020 was a Wednesday. AssignedTime is the fraction of the day, so 02:15 is 2.25
        ' / 24 = 0.09375.
        Assert.Equal("Wednesday", gaps(4))
        Assert.Equal(assigned - Math.Floor(assigned), CDbl(gaps(5)), 6)
        ' The same files once more: nothing is added twice.
        ImportTestData(mm)
        ' The second import rejects each callout as a duplicate. The message names the file's
        ' incident number 1001, not the stored 201001.
        Assert.Contains("Callout S1P1 to incident 1001: already in the database", TestHost.Messages.Last())
        Assert.Equal(6, TestHost.Query("SELECT * FROM tblIncidentApplianceAssociation").Count)
    End Sub

    <Fact>
    Public Sub IncidentNumbersFollowTheSchemeAndACalloutFileOnItsOwnFindsItsIncidents()
        ' Each scheme starts from a fresh TestHost and imports incidents and callouts in separate
        ' runs, so the callouts must find incidents that are already stored.
        For Each scheme In {"NONE", "YYYY", "RETAIN"}
            Dim mm = TestHost.Start()
            ' gvIncidentNumberScheme is shared state. The Finally puts back the default YY even
            ' when an import throws, so later tests keep getting 201001-style numbers.
            Globals.gvIncidentNumberScheme = scheme
            Try
                ImportTestData(mm, callouts:=False)
                ImportTestData(mm, incidents:=False)
            Finally
                Globals.gvIncidentNumberScheme = "YY"
            End Try
            ' NONE keeps the file's numbers, YYYY puts the four-digit year in front (2020 and 1001
            ' give 20201001), and RETAIN gives 1 to 4. Each incident appears once per callout, so
            ' 1001 and 1002 appear twice.
            Dim expected = If(scheme = "NONE", {1001L, 1001, 1002, 1002, 1003, 1005},
                           If(scheme = "YYYY", {20201001L, 20201001, 20201002, 20201002, 20201003, 20201005}, {1L, 1, 2, 2, 3, 4}))
            Assert.Equal(expected, TestHost.Query("SELECT IncidentNo FROM tblIncidentApplianceAssociation ORDER BY IncidentNo").Select(Function(r) CLng(r(0))))
        Next
        ' This is checked after the last run, RETAIN, and shows the file's numbers are still kept
        ' in OriginalIncidentNumber.
        Assert.Equal({"1001", "1001", "1002", "1002", "1003", "1005"},
                     TestHost.Query("SELECT OriginalIncidentNumber FROM tblIncidentApplianceAssociation ORDER BY IncidentNo").Select(Function(r) CStr(r(0))))
    End Sub
End Class
