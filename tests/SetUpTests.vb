Imports System.Windows.Forms
Imports Talbenor.WorkloadModeller

Public Class SetUpTests
    ''' <summary>Selects the set of that name in the manager's list, as a click on it would.</summary>
    Private Shared Sub SelectSet(manager As frmManageModellingSet, name As String)
        For Each item As ListViewItem In manager.lv.Items
            item.Selected = item.Text = name
        Next
    End Sub

    ''' <summary>Answers a FormCopySet dialog with the new name.</summary>
    Private Shared Function CopyAs(name As String) As Action(Of Form)
        Return Sub(f)
                   Dim copy = TryCast(f, FormCopySet)
                   If copy Is Nothing Then Return
                   copy.TextBoxName.Text = name
                   copy.ButtonOK.PerformClick()
               End Sub
    End Function

    Private Shared Function Tables(prefix As String) As String()
        Return TestHost.Query($"SELECT name FROM sqlite_master WHERE type = 'table' AND name LIKE '{prefix}%' ORDER BY name").Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub StationSetIsMadeCopiedAndDeleted()
        Dim mm = TestHost.Start()
        ImportTests.ImportTestData(mm)
        Dim manager As New frmManageModellingSet(mm, ModellingSet.Stations)
        TestHost.ShowAndDrive(manager, Sub()
                                           manager.cmdCreateTable.PerformClick()
                                           SelectSet(manager, "Both")
                                           manager.cmdExtra.PerformClick()
                                           SelectSet(manager, "Both")
                                           manager.cmdDeleteTable.PerformClick()
                                       End Sub,
                              Sub(f)
                                  Dim sets = TryCast(f, frmBasesSets)
                                  If sets IsNot Nothing Then
                                      sets.txtTableName.Text = "Both"
                                      sets.cmdSelectAll.PerformClick()
                                      sets.cmdCreateBasesSet.PerformClick()
                                      sets.Close()
                                  End If
                                  CopyAs("Copied")(f)
                              End Sub)
        Assert.Contains("Station Set created", TestHost.Messages)
        Assert.Equal({"tblSST_Copied"}, Tables("tblSST_"))
        Assert.Equal({"S1", "S2"}, TestHost.Query("SELECT BaseId FROM tblSST_Copied ORDER BY BaseId").Select(Function(r) CStr(r(0))))
        Assert.Equal({"tblSST_Copied"}, TestHost.Query("SELECT TableName FROM tblStationSetTables").Select(Function(r) CStr(r(0))))
    End Sub
End Class
