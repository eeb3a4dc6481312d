' Shows a dialog in which the user ticks entries in a checked list view, and saves the ticked
' entries as a filter in the profile store of the MapModeller passed to the constructor. On load,
' the filter kind is read from frmSetFilters.IncidentClass: 1 is actual incident type, 2 original
' incident type, 3 station and 4 vehicle type. The kind sets the title and columns, the SQL that
' fills the list, and the profile key whose saved string decides which rows start ticked. Save
' joins the ticked rows with PutItemsIntoString and writes them under the key chosen by the same
' kind, so the keys in Load and Save must stay paired. Helper buttons tick or untick every row,
' the over-border stations, or the incident types in a chosen category.
Option Strict Off
Option Explicit On

Imports Talbenor.SIS.GisLink.Library

Public Class frmFilter

    ''' <summary>
    ''' Set in Load and read in Save. Until Load runs it is 0, which matches no case in Save, so
    ''' nothing would be written but the form would still close.
    ''' </summary>
    Private FilterType As Integer = 0
    ''' <summary>
    ''' Stored by the constructor; every profile read and write in the form goes through it.
    ''' </summary>
    Dim sis As MapModeller

    Public Sub New(ByVal sisDesktop As MapModeller)
        MyBase.New()
        InitializeComponent()
        sis = sisDesktop
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim ArrayOfCheckedItems As New System.Collections.ArrayList
        Dim ItemsInString As String

        ' The checked rows of lvEntities are gathered here, then turned into the single string
        ' that is stored.
        GetCheckedItems(ArrayOfCheckedItems, lvEntities)
        ItemsInString = PutItemsIntoString(ArrayOfCheckedItems)

        ' Each key must match the key read for the same case in Load, or saved ticks will not
        ' reappear next time.
        Select Case FilterType
            Case 1
                sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", ItemsInString)
            Case 2
                sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", ItemsInString)
            Case 3
                sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", ItemsInString)
            Case 4
                sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", ItemsInString)
        End Select
        Me.Close()
    End Sub

    Private Sub frmFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim SelectSQL As String

        ' The over-border buttons start hidden, and only the station case shows them.
        Me.cmdSelectAllOB.Visible = False
        Me.cmdSelectNoneOB.Visible = False
        ' Any value other than 1 to 4 falls to Case Else, which reports it and closes the form.
        FilterType = frmSetFilters.IncidentClass
        Select Case FilterType
            Case 1
                Me.cmdSelectAllOB.Visible = False
                Me.cmdSelectNoneOB.Visible = False
                Me.Text = "Filter by Actual Incident Type"
                Me.lvEntities.Columns.Clear()
                Me.lvEntities.Columns.Add("Actual Incident Type", 290)

                SelectSQL = "SELECT IncidentType FROM tblIncidentTypeActual ORDER BY IncidentType"
                PopulateCbList(lvEntities, SelectSQL)
                ' The empty string is the default used when the key has no stored value.
                CheckItemsInList(lvEntities, sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", ""))
            Case 2
                Me.cmdSelectAllOB.Visible = False
                Me.cmdSelectNoneOB.Visible = False
                Me.Text = "Filter by Original Incident Type"
                Me.lvEntities.Columns.Clear()
                Me.lvEntities.Columns.Add("Original Incident Type", 290)

                ' The doubled quotes put "*" in double quotes inside the SQL, so the row whose
                ' type is the literal asterisk is left out.
                SelectSQL = "SELECT IncidentType FROM tblIncidentTypeOriginal WHERE IncidentType <> " & """" & "*" & """" & " ORDER BY IncidentType"
                PopulateCbList(lvEntities, SelectSQL)
                CheckItemsInList(lvEntities, sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", ""))

                ' The category group is shown but disabled unless gvCompatHasIncidentCategories is
                ' True. In that case it is enabled and its combo is filled in SortOrder.
                Me.gbIncidentCategory.Visible = True
                Me.gbIncidentCategory.Enabled = False
                If gvCompatHasIncidentCategories = True Then
                    Me.gbIncidentCategory.Visible = True
                    Me.gbIncidentCategory.Enabled = True
                    PopulateComboBoxList(cbIncidentCategory, "SELECT IncidentCategoryType FROM tblIncidentCategories ORDER BY SortOrder")
                End If
            Case 3
                Me.cmdSelectAllOB.Visible = True
                Me.cmdSelectNoneOB.Visible = True
                Me.Text = "Filter by Station owning the incident"
                Me.lvEntities.Columns.Clear()
                ' lvItem.Text is the first column, BaseId, which the over-border buttons compare
                ' against.
                Me.lvEntities.Columns.Add("Station Id", 140)
                Me.lvEntities.Columns.Add("Station Name", 150)

                SelectSQL = "SELECT BaseId, BaseName FROM tblBases ORDER BY BaseId"
                PopulateCbList(lvEntities, SelectSQL)
                CheckItemsInList(lvEntities, sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", ""))
            Case 4
                Me.cmdSelectAllOB.Visible = False
                Me.cmdSelectNoneOB.Visible = False
                Me.Text = "Filter by Vehicle type"
                Me.lvEntities.Columns.Clear()
                Me.lvEntities.Columns.Add("Vehicle Type", 290)

                SelectSQL = "SELECT VehicleClass FROM tblVehicleClasses WHERE VehicleClassPk > 0 ORDER BY VehicleClass"
                PopulateCbList(lvEntities, SelectSQL)
                CheckItemsInList(lvEntities, sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", ""))
            Case Else
                MsgBox("Unrecognised IncidentClass: " & FilterType, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, gvMsgBoxTitle)
                Me.Close()
        End Select
    End Sub

    Private Sub cmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click
        For Each myitm As ListViewItem In lvEntities.Items
            myitm.Checked = True
        Next
    End Sub

    Private Sub cmdSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectNone.Click
        For Each myitm As ListViewItem In lvEntities.Items
            myitm.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' For each string in al, every list row is scanned and any row whose text matches, ignoring
    ''' case, gets CheckIt. Rows with no match are left as they are. For example, al holding "b12"
    ''' sets row "B12".
    ''' </summary>
    Public Sub SetItemCheckStatus(ByVal al As System.Collections.ArrayList, ByVal CheckIt As Boolean)

        Dim item As String
        For Each item In al
            For Each lvItem As ListViewItem In lvEntities.Items
                If UCase(lvItem.Text) = UCase(item) Then
                    lvItem.Checked = CheckIt
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Ticks only the stations returned by the query and leaves the other rows as they are.
    ''' </summary>
    Private Sub cmdSelectAllOB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAllOB.Click
        Dim al As New System.Collections.ArrayList
        Dim SelectSQL As String = "SELECT BaseId FROM tblBases WHERE OverBorder=-1"
        PopulateArrayListFromDatabase(al, SelectSQL)
        SetItemCheckStatus(al, True)
    End Sub

    ''' <summary>
    ''' Unticks the same set of stations that the select button ticks, so the two queries must stay
    ''' identical.
    ''' </summary>
    Private Sub cmdSelectNoneOB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectNoneOB.Click
        Dim al As New System.Collections.ArrayList
        Dim SelectSQL As String = "SELECT BaseId FROM tblBases WHERE OverBorder=-1"
        PopulateArrayListFromDatabase(al, SelectSQL)
        SetItemCheckStatus(al, False)
    End Sub

    Private Sub cmdSelectIncidentCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectIncidentCategory.Click
        Dim SelectedIncidentCategory As String = Me.cbIncidentCategory.Text

        ' An empty combo text means no category was chosen, so the handler stops before querying.
        If SelectedIncidentCategory = "" Then
            MsgBox("Please select an Incident Category", vbExclamation + vbOKOnly, Globals.gvMsgBoxTitle)
            Exit Sub
        End If

        Dim al As New System.Collections.ArrayList
        GetIncidentsOfCategory(al, SelectedIncidentCategory)
        Dim Item As String
        Dim lvItem As ListViewItem
        ' This matches rows the same way SetItemCheckStatus does with True. It only adds ticks and
        ' never clears existing ones.
        For Each Item In al
            Item = UCase(Item)
            For Each lvItem In lvEntities.Items
                If Item = UCase(lvItem.Text) Then
                    lvItem.Checked = True
                End If
            Next
        Next
    End Sub

    Private Sub GetIncidentsOfCategory(ByVal al As System.Collections.ArrayList, ByVal IncidentCategory As String)

        ' Single quotes in the category name are doubled so the name stays inside the SQL literal;
        ' for example, O'Brien becomes 'O''Brien'.
        Dim SqlSelectIncidentsInCategory As String = "SELECT tblIncidentTypeOriginal.IncidentType FROM " & _
                                                     "tblIncidentTypeOriginal INNER JOIN tblIncidentCategories " & _
                                                     "ON tblIncidentTypeOriginal.IncidentCategory = tblIncidentCategories.IncidentCategoryPk " & _
                                                     "WHERE tblIncidentCategories.IncidentCategoryType='" & Replace(IncidentCategory, "'", "''") & "'"
        PopulateArrayListFromDatabase(al, SqlSelectIncidentsInCategory)

    End Sub
End Class
