''' <summary>
''' Builds or rebuilds a stations set: a table named "tblSST_" plus the set name, holding one BaseId
''' row per ticked station, and a row in tblStationSetTables recording that table and an optional
''' comment. Load fills the list with bases that are not over the border and have both coordinates.
''' If the form was constructed with a set name, Load switches to edit mode and ticks the stations
''' already in that set. The create/save handler checks the selection and name, drops the old table
''' when editing, then recreates, fills, indexes and registers it.
''' </summary>
Public Class frmBasesSets
    Private sis As Talbenor.SIS.GisLink.Library.MapModeller
    ''' <summary>
    ''' Bare set name without the tblSST_ prefix; a non-empty value puts the form in edit mode and
    ''' locks the name box.
    ''' </summary>
    Private _editSet As String = ""
    Private _editSetComment As String = ""

    Public Sub New(ByVal sisDesktop As Talbenor.SIS.GisLink.Library.MapModeller, Optional ByVal resourceSet As String = "", Optional ByVal resourceComment As String = "")
        Me.InitializeComponent()
        Me.sis = sisDesktop
        _editSet = resourceSet
        _editSetComment = resourceComment
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmBasesSets_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With no open database the form closes before any query runs; Exit Sub stops the rest of
        ' Load after Close.
        If DatabaseName = "" Then
            MsgBox(gvMsgDatabaseNotOpen, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Me.Close()
            Exit Sub
        End If

        Dim sSql As String = "SELECT BaseId, BaseName FROM tblBases WHERE OverBorder=0 AND Easting Is Not Null AND Northing Is Not Null ORDER BY BaseId"
        PopulateCbList(Me.lvStations, sSql)

        If _editSet <> "" Then
            Me.Text = "Edit a Resource Set"
            Me.txtTableName.Text = _editSet
            Me.txtTableName.Enabled = False
            Me.txtComment.Text = _editSetComment
            Me.cmdCreateBasesSet.Text = "Save"
            ' Must run after PopulateCbList, because ticking only matches items already in the
            ' list.
            Call tickSelectedStations()
        End If
    End Sub

    Private Sub cmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectAll.Click
        For Each oLi As ListViewItem In Me.lvStations.Items
            oLi.Checked = True
        Next
    End Sub

    Private Sub cmdSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectNone.Click
        For Each oLi As ListViewItem In Me.lvStations.Items
            oLi.Checked = False
        Next
    End Sub

    Private Sub cmdCreateBasesSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateBasesSet.Click

        Dim oPrefList As New ArrayList

        Call Talbenor.WorkloadModeller.GetCheckedItems(oPrefList, Me.lvStations)

        ' An empty selection stops here before any table is dropped or created.
        If oPrefList.Count = 0 Then
            MsgBox("No stations selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim sBaseSetName As String = Me.txtTableName.Text
        Dim sSetBasestablePrefix As String = "tblSST_"

        ' Name checks apply only to new sets; in edit mode the name came from the constructor and
        ' cannot be changed.
        If _editSet = "" Then
            If sBaseSetName = "" Then
                MsgBox("No table name specified", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If

            If TableNameOk(sBaseSetName) = False Then
                MsgBox("Table name is not valid" & Chr(13) & Chr(10) & "(Can contain alphanumeric and _ characters only)", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If

            Dim alTables As New ArrayList
            Call GetArrayListOfSuffixedTables(alTables, sSetBasestablePrefix)

            ' Test for existing BaseSet name within the sSetBasestablePrefix suffixed tables
            For Each sOcc1 As String In alTables
                ' Names are compared ignoring case, so "North" is rejected when "NORTH" is in the
                ' list.
                If UCase(sOcc1) = UCase(sBaseSetName) Then
                    Cursor.Current = Cursors.Default
                    MsgBox("Table already exists", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
                    Exit Sub
                End If
            Next
        End If

        ' For example "North" becomes "tblSST_North"; every later statement uses the prefixed
        ' name.
        sBaseSetName = sSetBasestablePrefix & sBaseSetName

        Cursor.Current = Cursors.WaitCursor
        ' Editing replaces the set wholesale: the old table is dropped and rebuilt from the
        ' current ticks.
        If _editSet <> "" Then
            'Need to remove existing table if editing
            Call ExecuteSql("DROP TABLE " & sBaseSetName, False, 0)
        End If

        If ExecuteSql("CREATE TABLE " & sBaseSetName & " (BaseId TEXT(255)) ", True, 0) = True Then
            Dim sSql As String = "INSERT INTO " & sBaseSetName & " (BaseId) VALUES ('"

            Dim bOk As Boolean = True
            Dim iCount As Integer = 0
            ' Each ticked station is inserted by its own statement; a failure clears bOk but the
            ' loop carries on, and iCount counts only successful inserts.
            For Each Li As ListViewItem In lvStations.CheckedItems
                ' Single quotes are doubled, so O'Neil is written as 'O''Neil'.
                Dim sSql2 As String = sSql & Li.Text.Replace("'", "''") & "')"
                If ExecuteSql(sSql2, True, 0) = True Then
                    iCount += 1
                Else
                    bOk = False
                End If
            Next
            If bOk = True Then
                ' Index name is built from the table name, e.g. idxtblSST_NorthBaseId, and
                ' enforces one row per BaseId.
                Call ExecuteSql("CREATE UNIQUE INDEX idx" & sBaseSetName & "BaseId ON " & sBaseSetName & "(BaseId)", False, 0)

                If _editSet <> "" Then
                    ' Removes the old registry row so the insert below leaves one entry for this
                    ' table.
                    Call ExecuteSql("DELETE  FROM tblStationSetTables WHERE TableName='" & sBaseSetName & "'", False, 0)
                End If

                Dim oSB As New System.Text.StringBuilder
                Dim comment As String = Me.txtComment.Text
                If comment <> "" Then
                    ' The comment is cut to 255 characters before quotes are doubled.
                    If Len(comment) > 255 Then
                        comment = Microsoft.VisualBasic.Left(comment, 255)
                    End If
                    oSB.Append("INSERT INTO tblStationSetTables (TableName, Comment) VALUES ('")
                    oSB.Append(sBaseSetName)
                    oSB.Append("','")
                    oSB.Append(comment.Replace("'", "''"))
                    oSB.Append("')")
                Else
                    oSB.Append("INSERT INTO tblStationSetTables (TableName) VALUES ('")
                    oSB.Append(sBaseSetName)
                    oSB.Append("')")
                End If
                ' The audit line and confirmation appear only if the registry insert succeeds.
                If ExecuteSql(oSB.ToString, True, 0) = True Then
                    AuditFileWrite("Created SS Table '" & sBaseSetName & "' with " & iCount & " rows", True)
                    MsgBox("Stations Set created" & " (" & iCount & " stations)", MsgBoxStyle.Information, gvMsgBoxTitle)
                End If

            Else
                ' If any insert failed, the partly filled table is dropped and no registry row is
                ' written.
                Call ExecuteSql("DROP TABLE " & sBaseSetName, False, 0)
            End If
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Reads the BaseIds stored in the set's table and ticks list items whose text matches; stored
    ''' stations missing from the list are ignored.
    ''' </summary>
    Private Sub tickSelectedStations()
        ' TickSelectedStations sets the tickbox on the listview for the stations currently in _editSet 
        Dim sBaseSetName As String = "tblSST_" & _editSet
        Dim sqlAnsStations As String = String.Format("SELECT BaseId FROM {0}", sBaseSetName)
        Dim ansStations As List(Of String) = PopulateListFromDatabase(sqlAnsStations, False)

        For Each station In ansStations
            ' Find that station in lvStations and change its tickbox to ticked
            For Each LV_station As ListViewItem In lvStations.Items
                ' Matching uses item Text, the same value the save handler writes as BaseId.
                If LV_station.Text = station Then
                    LV_station.Checked = True
                    Exit For
                End If
            Next
        Next
    End Sub

End Class
