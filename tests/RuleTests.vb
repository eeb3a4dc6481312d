Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class RuleTests
    ''' <summary>Names a deployment rule and gives it one row: pumps to fires, always.</summary>
    Private Shared Sub FillRule(form As FormDeploymentRule, name As String, propertyType As String, appliances As String)
        form.TextBoxName.Text = name
        Dim row = form.DataGridViewElements.Rows(form.DataGridViewElements.Rows.Add())
        row.Cells("cbIncidentType").Value = "FIRE"
        row.Cells("cbPropertyType").Value = propertyType
        row.Cells("cbNamedPeriod").Value = "Always"
        row.Cells("cbApplianceClass").Value = "Pump"
        row.Cells("textNumberAppliances").Value = appliances
    End Sub

    <Fact>
    Public Sub DeploymentRuleIsTestedAgainstTheIncidentsAndStored()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        MoreSetUpTests.MakePeriod("Always", "00:00:00", "23:59:59", {"chkMonday", "chkTuesday", "chkWednesday", "chkThursday", "chkFriday", "chkSaturday", "chkSunday"})
        TestHost.Messages.Clear()
        Dim coverage As New List(Of String)
        Dim form As New FormDeploymentRule(mm)
        ' ShowAndDrive runs these steps once the form is shown and then closes the form. Test is
        ' expected to open a results dialog before Create saves the rule.
        TestHost.ShowAndDrive(form, Sub()
                                        FillRule(form, "TwoPumpsToFires", "House", "2")
                                        form.ButtonTest.PerformClick()
                                        form.ButtonCreate.PerformClick()
                                    End Sub, Sub(f)
                                                 ' Every other modal form the clicks open comes to
                                                 ' this handler. The results form's title and rows
                                                 ' are copied into coverage, and then it is closed so
                                                 ' that the steps can go on to click Create.
                                                 Dim results = TryCast(f, frmResults)
                                                 ' Dialogs of any other type are passed over by this
                                                 ' handler.
                                                 If results Is Nothing Then Return
                                                 coverage.Add(results.LabelTitle.Text)
                                                 For Each item As ListViewItem In results.lvData.Items
                                                     ' Each row becomes its sub-item texts joined by "|",
                                                     ' so an empty sub-item shows as two bars side by
                                                     ' side, as in "FIRE|Flat||1".
                                                     coverage.Add(String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)))
                                                 Next
                                                 ' Closing the results returns control from the Test
                                                 ' click, so the next step, Create, can run.
                                                 results.Close()
                                             End Sub)
        ' Two pumps to fires in houses: incident 1001 is covered, the fire in a flat and the road incident are not.
        Assert.Equal({"1 of 3 (33.3%) incidents covered", "FIRE|Flat||1", "RTC|||1"}, coverage.Take(3))
        ' Each rule is joined to its elements, and Single fails unless the Test and Create clicks
        ' together leave exactly one joined row.
        Dim stored = TestHost.Query("SELECT entName, incidentType, propertyType, namedPeriod, numAppliances FROM tblDeploymentRules d " &
                                    "JOIN tblDeploymentRuleElements e ON d.entPK = e.entPK").Single()
        ' String.Join turns each stored value into text, so the count reads "2" whether it comes
        ' back as text or as a number.
        Assert.Equal("TwoPumpsToFires|FIRE|House|Always|2", String.Join("|", stored))
    End Sub

    <Fact>
    Public Sub AnEditThatIsRefusedKeepsTheStoredPeriodAndRule()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        MoreSetUpTests.MakePeriod("Always", "00:00:00", "23:59:59", {"chkMonday", "chkTuesday", "chkWednesday", "chkThursday", "chkFriday", "chkSaturday", "chkSunday"})
        Dim rule As New FormDeploymentRule(mm)
        ' The rule is first stored with one row and an empty property type; the later edit tries
        ' to leave it with none.
        TestHost.ShowAndDrive(rule, Sub()
                                        FillRule(rule, "OnePump", Nothing, "1")
                                        rule.ButtonCreate.PerformClick()
                                    End Sub)
        ' Cleared here so that the list holds only the two refusals that follow, in the order the
        ' forms are driven.
        TestHost.Messages.Clear()
        ' The period's end is set before its start; the rule loses its only row.
        Dim period As New FormNamedPeriod("Always")
        TestHost.ShowAndDrive(period, Sub()
                                          period.DataGridViewElements.Rows(0).Cells("startTime").Value = "10:00:00"
                                          period.DataGridViewElements.Rows(0).Cells("endTime").Value = "09:00:00"
                                          period.ButtonCreate.PerformClick()
                                      End Sub)
        ' Opened on the stored rule; removing its only row and then saving must be turned away.
        Dim edit As New FormDeploymentRule(mm, "OnePump")
        TestHost.ShowAndDrive(edit, Sub()
                                        edit.DataGridViewElements.Rows.RemoveAt(0)
                                        edit.ButtonCreate.PerformClick()
                                    End Sub)
        ' Each refusal is shown as a message box, which Answering records and dismisses with OK.
        Assert.Equal({"End time must be later than start time", "Deployment Rule set does not contain any elements"}, TestHost.Messages)
        ' Single on each join shows that the stored period and the stored rule still have exactly
        ' one element each after the refused edits.
        Assert.Single(TestHost.Query("SELECT * FROM tblNamedPeriods p JOIN tblNamedPeriodElements e ON p.entPK = e.entPK WHERE entName = 'Always'"))
        Assert.Single(TestHost.Query("SELECT * FROM tblDeploymentRules d JOIN tblDeploymentRuleElements e ON d.entPK = e.entPK WHERE entName = 'OnePump'"))
    End Sub

    <Fact>
    Public Sub PrioritisationIsStoredWithItsIncidentTypes()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        ' Cleared after the import, so the list below holds only the prioritisation form's two
        ' message boxes.
        TestHost.Messages.Clear()
        Dim form As New FormPrioritisation()
        TestHost.ShowAndDrive(form, Sub()
                                        form.TextBoxName.Text = "FiresFirst"
                                        ' The limit is typed as text and is read back as
                                        ' entParam1, 10 in the stored row.
                                        form.TextBoxLimit.Text = "10"
                                        form.ComboBoxIncidentCodes.SelectedItem = "FIRE"
                                        ' Adds FIRE as an incident-type element of the rule.
                                        form.ButtonAddIncidentCode.PerformClick()
                                        ' The same number, first with a leading zero.
                                        form.TextBoxIncidentNumbers.Text = "01001 1001"
                                        ' The first entry is stored as 1001, so the second is
                                        ' refused as a repeat and reported in a single message
                                        ' that lists it.
                                        form.ButtonAddIncidentNumbers.PerformClick()
                                        form.ButtonCreate.PerformClick()
                                    End Sub)
        Assert.Equal({"The following were not added to the grid" & vbCrLf & "1001", "'FiresFirst' saved"}, TestHost.Messages)
        Dim stored = TestHost.Query("SELECT entName, entParam1, appliesType, appliesTo FROM tblPrioritisationRules d " &
                                    "JOIN tblPrioritisationRuleElements e ON d.entPK = e.entPK ORDER BY appliesType")
        ' ORDER BY appliesType puts "Incident number" before "Incident type", which fixes the
        ' order the two rows are compared in.
        Assert.Equal({"FiresFirst|10|Incident number|1001", "FiresFirst|10|Incident type|FIRE"}, stored.Select(Function(r) String.Join("|", r)))
    End Sub
End Class


Public Class SharingTests
    ''' <summary>
    ''' Saves two identical rows, then opens a fresh form to read back what was stored.
    ''' </summary>
    <Fact>
    Public Sub ResourceSharingBetweenVehicleClassesIsStoredOnceAndShownAgain()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        TestHost.Messages.Clear()
        Dim form As New FormVehicleClassResourceSharing()
        TestHost.ShowAndDrive(form, Sub()
                                        form.DataGridViewResourceSharing.Rows.Add("Rescue", "Pump")
                                        ' The repeat of the first row is expected to be reported
                                        ' as a duplicate, while one row is still saved.
                                        form.DataGridViewResourceSharing.Rows.Add("Rescue", "Pump")
                                        form.ButtonSave.PerformClick()
                                    End Sub)
        Assert.StartsWith("Duplicate row detected", TestHost.Messages.First())
        Assert.Equal("1 rows saved", TestHost.Messages.Last())
        Dim again As New FormVehicleClassResourceSharing()
        Dim shown As New List(Of String)
        TestHost.ShowAndDrive(again, Sub()
                                         For Each row As System.Windows.Forms.DataGridViewRow In again.DataGridViewResourceSharing.Rows
                                             ' Rows whose first cell is Nothing, such as a blank
                                             ' entry row the grid may show, are left out.
                                             If row.Cells(0).Value IsNot Nothing Then shown.Add(row.Cells(0).Value & ">" & row.Cells(1).Value)
                                         Next
                                     End Sub)
        Assert.Equal({"Rescue>Pump"}, shown)
    End Sub
End Class
