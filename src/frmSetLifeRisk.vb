' Lets the user choose where life-risk categories come from, assigns them to incident records in
' the Access database, and keeps a life-risk filter for later use. Load restores the saved choices
' from GIS profile strings, and the radio, overlay and property handlers write each change
' straight back to the profile. cmdSetLifeRisks_Click then reads those profile values rather than
' the controls. It loads incident points into a temporary overlay, reads a FindContainer formula
' column through a cursor, and writes a category to each incident whose type appears in
' tblLifeRisks. OutputResults then shows a count per category, and cmdSave stores the ticked
' filter entries.
Imports Talbenor.SIS.GisLink.Library
Imports System.Data.OleDb

''' <summary>
''' The sis field is the only state the form holds itself; database work goes through the shared
''' gvAccessCn connection, which each method opens on demand and never closes.
''' </summary>
Public Class frmSetLifeRisk

    ''' <summary>
    ''' Holds a reference to the GIS desktop
    ''' </summary>
    ''' <remarks></remarks>
    Private sis As MapModeller

    ''' <summary>
    ''' Create the form
    ''' </summary>
    ''' <param name="sisDesktop"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sisDesktop As MapModeller)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' We must call InitializeComponent before any other
        '  initialisation code
        sis = sisDesktop
    End Sub

    ''' <summary>
    ''' Closes the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Closing here discards the filter ticks, but overlay, property and source choices have
        ' already been saved by their change handlers.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Loads the form - setting the dialog selections
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmSetLifeRisk_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' set category source
        If sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskInOverlay$", "True") = "True" Then
            ' Only the exact text "True" selects overlay mode, and a missing entry defaults to it;
            ' any other stored text selects database mode.
            rbCategoryInOverlay.Checked = True
            lblAttributeLabel.Text = "Category:"
        Else
            rbCategoryInDatabase.Checked = True
            lblAttributeLabel.Text = "Name:"
        End If
        ' populate spatial overlays
        PopulateOverlays()
        ' populate name/category attribute
        sisLib.PopulateSchemaComboWithFormula(sis, cbProperties, sisLib.GetOverlayNoFromName(sis, cbOverlays.Text, False), True)
        ' The saved property is restored only if the freshly populated combo still offers it, so a
        ' stale name is never shown as the current choice.
        Dim attr As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskProperty$", "")
        If attr <> "" AndAlso NameInCombo(cbProperties, attr) Then
            cbProperties.Text = attr
        End If
        ' set filters
        PopulateCbList(lvEntities, "SELECT Category FROM tblLifeRiskCategories ORDER BY SortOrder")
        ' add not a life risk category
        lvEntities.Items.Add(gvNotALifeRiskText)
        ' The filter group only has meaning once some incident has a category, so it stays
        ' disabled until a run has assigned at least one.
        GroupBox2.Enabled = (CountRecords("tblIncidents WHERE LifeRiskCategory Is Not Null") > 0)
        ' Ticks the list entries named in the saved filter string, which cmdSave_Click writes.
        CheckItemsInList(lvEntities, sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", ""))
    End Sub
    ''' <summary>
    ''' Set the source for category when it changes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub rbCategoryInDatabase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCategoryInDatabase.CheckedChanged
        ' Wired only to the database radio, but its CheckedChanged fires when it is ticked or
        ' unticked, so it covers both switches by testing the overlay radio; setting Checked
        ' during Load also runs it and rewrites the same value.
        If rbCategoryInOverlay.Checked Then
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskInOverlay$", "True")
            lblAttributeLabel.Text = "Category:"
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskInOverlay$", "False")
            lblAttributeLabel.Text = "Name:"
        End If
    End Sub

    ''' <summary>
    ''' Populates the overlay dropdown
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateOverlays()
        Dim s As String
        ' The last chosen overlay name, or empty on first use, is passed so the combo can show it
        ' as the selection.
        s = sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskOverlayName$", "")
        sisLib.PopulateOverlayCombo(sis, cbOverlays, s)
    End Sub
    ''' <summary>
    ''' On a change of overlay - reload the user list of properties
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cbOverlays_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOverlays.SelectedValueChanged
        ' The stored property is captured before the combo is repopulated and cleared, so a
        ' matching property can be reselected afterwards.
        Dim s As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskProperty$", "")
        sisLib.PopulateSchemaComboWithFormula(sis, cbProperties, sisLib.GetOverlayNoFromName(sis, cbOverlays.Text, False), True)
        cbProperties.Text = ""
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskOverlayName$", cbOverlays.Text)
        ' If the new overlay has a column with the same name it stays selected; otherwise the
        ' stored property is blanked so a run cannot use a column the overlay lacks.
        If NameInCombo(cbProperties, s) Then
            cbProperties.Text = s
        Else
            sisLib.sisSetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskProperty$", "")
        End If
    End Sub
    ''' <summary>
    ''' Sets the property for the life risk category
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cbProperties_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbProperties.SelectedValueChanged
        ' Whatever text the combo shows, including empty, becomes the property used by the next
        ' run.
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskProperty$", cbProperties.Text)
    End Sub

    ''' <summary>
    ''' Sets life risk categories on incidents depending on the data selected
    ''' </summary>
    ''' <param name="sender">The calling object</param>
    ''' <param name="e">The event argument</param>
    ''' <remarks></remarks>
    Private Sub cmdSetLifeRisks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetLifeRisks.Click
        Dim n As Integer
        Dim count As Long
        Dim LifeRisks As New ArrayList
        Dim FormulaColumn As String
        Dim sql As String
        ' check lifeisks exist
        If CInt(CountRecords("tblLifeRisks")) = 0 Then
            MsgBox("No Life Risks have been defined in the database", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        ' check overlay set
        If cbOverlays.Text = "" Then
            MsgBox("No overlay selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        ' check property set
        If cbProperties.Text = "" Then
            MsgBox("No property selected", MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        prgBar1.Visible = True
        prgBar1.Minimum = 0
        prgBar1.Maximum = 100
        prgBar1.Value = 0

        ' The total incident count is the denominator for the progress percentage, so the bar
        ' assumes one cursor record per incident row.
        count = CountRecords("tblIncidents")

        ' Lets the form repaint the bar and wait cursor before the slow overlay load starts.
        Application.DoEvents()
        ' load the viewpoints for the incidents into a temporary overlay
        n = LoadViewPointsOverlay(sis, "tblIncidents", "Assigning Life Risks", False)
        If n > -1 Then
            ' clear any existing life risk categories
            sql = "UPDATE tblIncidents SET LifeRiskCategory = Null"
            ' Every category is cleared before the loop, so incidents that match nothing end up
            ' Null instead of keeping an earlier value.
            ExecuteSql(sql, False, 0)
            ' create formula for life risk category
            FormulaColumn = ContainerFormula(sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskOverlayName$", ""), _
                            sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskProperty$", ""))
            ' load alowable categories
            LoadLifeRisks(LifeRisks)
            ' Define the cursor columns to read IncidentID, LifeRiskMainType, LifeRiskSubType and the life risk category formula
            Dim Columns As String = "IncidentNo&" & vbTab & _
                                    "LifeRiskMainType$" & vbTab & _
                                    "LifeRiskSubType$" & vbTab & _
                                    FormulaColumn

            'Open overlay cursor to read the ID and the category formula column
            sisLib.sisOpenOverlayCursor(sis, "IncidentCursor", n, Columns, -1)


            'Open an access connection
            If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
            ' Opens the shared connection only if it is closed; the ExecuteSql updates in the
            ' loops rely on it being ready.
            If gvAccessCn.State = ConnectionState.Closed Then
                gvAccessCn.ConnectionString = AccessConString
                gvAccessCn.Open()
            End If

            ' recNo starts at 1 because the cursor already sits on the first record; the loop
            ' reads the current record, then advances while sisMoveCursor returns 1.
            Dim recNo As Long = 1
            Dim pcOut As Integer
            Dim updated As Long = 0

            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::LifeRisk::LifeRiskInOverlay$", "True") = "True" Then
                Do
                    ' Example: recNo 250 of count 1000 gives 25; Int truncates, and the count test
                    ' avoids a division by zero on an empty table. The bar is updated only when
                    ' the percentage rises, which limits DoEvents calls.
                    If count > 0 Then pcOut = CInt(Int((recNo) / (count) * 100))
                    If pcOut > prgBar1.Value Then
                        prgBar1.Value = pcOut
                        Application.DoEvents()
                    End If
                    Dim rem2 As Long = recNo Mod 1000
                    ' Fields follow the cursor column order: 0 IncidentNo, 1 main type, 2 sub
                    ' type, 3 the container formula result, which is empty when no container value
                    ' is found.
                    Dim IncidentFields() As String = Split(sisLib.sisGetCursorFieldValues(sis, "IncidentCursor", vbTab, ""), vbTab)
                    Dim TypeKey As String = IncidentFields(1) & vbTab & IncidentFields(2)
                    If IncidentFields(3) <> "" Then
                        ' An incident qualifies on an exact main and sub type pair, or on its main
                        ' type alone when tblLifeRisks holds a "*" sub type. Example: Fire with
                        ' House matches the key Fire, tab, House, or the key Fire, tab.
                        If IsInArrayList(LifeRisks, TypeKey) Or IsInArrayList(LifeRisks, IncidentFields(1) & vbTab) Then
                            ' write life risk to incident record
                            Dim sql1 As New System.Text.StringBuilder
                            sql1.Append("UPDATE tblIncidents SET LifeRiskCategory = '")
                            ' Single quotes in the category are doubled for the SQL literal;
                            ' IncidentNo is appended unquoted as a number.
                            sql1.Append(Replace(IncidentFields(3), "'", "''"))
                            sql1.Append("' WHERE IncidentNo = ")
                            sql1.Append(IncidentFields(0))
                            ' updated counts only the updates that ExecuteSql reports as
                            ' successful.
                            If ExecuteSql(sql1.ToString, True, 0) Then updated += 1
                        End If
                    End If
                    recNo += 1
                Loop While sisLib.sisMoveCursor(sis, "IncidentCursor", 1) = 1
            Else
                ' hastable for areas
                Dim LifeRiskAreas As New Hashtable(500)
                ' load SpatialKey + LifeRiskCategories from tblLifeRiskSpatialDefinition
                LoadLifeRiskAreas(LifeRiskAreas)
                ' Database mode uses the formula result as a lookup key into
                ' tblLifeRiskSpatialDefinition instead of as the category itself.
                Do
                    If count > 0 Then pcOut = CInt(Int((recNo) / (count) * 100))
                    If pcOut > prgBar1.Value Then
                        prgBar1.Value = pcOut
                        Application.DoEvents()
                    End If
                    Dim rem2 As Long = recNo Mod 1000
                    Dim IncidentFields() As String = Split(sisLib.sisGetCursorFieldValues(sis, "IncidentCursor", vbTab, ""), vbTab)
                    Dim TypeKey As String = IncidentFields(1) & vbTab & IncidentFields(2)
                    If IncidentFields(3) <> "" Then
                        ' Uppercased because LoadLifeRiskAreas stores uppercase keys, which makes
                        ' the lookup case-insensitive.
                        Dim key As String = UCase(IncidentFields(3))
                        If IsInArrayList(LifeRisks, TypeKey) Or IsInArrayList(LifeRisks, IncidentFields(1) & vbTab) Then
                            ' Hashtable.Item returns Nothing for a missing key, so incidents in
                            ' unmapped areas are skipped and stay Null.
                            If Not IsNothing(LifeRiskAreas.Item(key)) Then
                                Dim LifeRiskCategory As String = CStr(LifeRiskAreas.Item(key))
                                ' write life risk category to incident record
                                Dim sql1 As New System.Text.StringBuilder
                                sql1.Append("UPDATE tblIncidents SET LifeRiskCategory = '")
                                sql1.Append(Replace(LifeRiskCategory, "'", "''"))
                                sql1.Append("' WHERE IncidentNo = ")
                                sql1.Append(IncidentFields(0))
                                If ExecuteSql(sql1.ToString, True, 0) Then updated += 1
                            End If
                        End If
                    End If
                    recNo += 1
                Loop While sisLib.sisMoveCursor(sis, "IncidentCursor", 1) = 1
            End If
            'Close the cursor and remove temporary overlay
            sisLib.sisCloseCursor(sis, "IncidentCursor")
            ' The cursor must be closed before its overlay is removed; both happen only when the
            ' overlay was created.
            sisLib.sisRemoveOverlay(sis, CShort(n))
        Else
            MsgBox("Unable to create temporary overlay", MsgBoxStyle.Critical, gvMsgBoxTitle)
        End If
        prgBar1.Visible = False
        ' Re-evaluated because the run may have produced the first categories or cleared them all.
        GroupBox2.Enabled = (CountRecords("tblIncidents WHERE LifeRiskCategory Is Not Null") > 0)
        Cursor.Current = Cursors.Default
        ' The summary is shown even after a failed overlay load, and then reflects the database as
        ' it stands.
        OutputResults()
    End Sub
    ''' <summary>
    ''' Appends a container column to the incidents overlay
    ''' </summary>
    ''' <param name="OverlayNo">THe overlay no referring to point data (incident locations)</param>
    ''' <param name="ContainerOverlayName">THe container overlay</param>
    ''' <param name="ContainerProperty">The container overlay proerty that is being linked to (category proerty)</param>
    ''' <returns>The position of the column in the schema if sucessful, -1 if not</returns>
    ''' <remarks></remarks>
    Private Function AddContainerColumnToOverlay(ByVal OverlayNo As Integer, ByVal ContainerOverlayName As String, _
                                                ByVal ContainerProperty As String) As Integer
        ' -1 is returned unchanged when the overlay number is negative.
        Dim ColNo As Integer = -1
        If OverlayNo >= 0 Then
            sisLib.sisGetOverlaySchema(sis, OverlayNo, "TempSchema")
            sisLib.sisLoadSchema(sis, "TempSchema")
            ' The current column count doubles as the insert position, so the formula column goes
            ' at the end; a five-column schema gets it at index 5, which is returned.
            ColNo = sisLib.sisGetInt(sis, 11, 0, "_nColumns&")
            sisLib.sisInsertSchemaColumn(sis, ContainerFormula(ContainerOverlayName, ContainerProperty), CShort(ColNo))
            sisLib.sisStoreSchema(sis, "TempSchema")
            sisLib.sisSetOverlaySchema(sis, OverlayNo, "TempSchema")
            Return ColNo
        Else
            Return ColNo
        End If

    End Function

    ''' <summary>
    ''' Builds a GIS formula naming the container overlay and its property; overlay Wards with
    ''' property Risk gives FindContainer("Wards").Risk.
    ''' </summary>
    Private Function ContainerFormula(ByVal ContainerOverlayName As String, ByVal ContainerProperty As String) As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("FindContainer(""")
        sb.Append(ContainerOverlayName)
        sb.Append(""").")
        sb.Append(ContainerProperty)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Loads the definition of acceptible life risks into an arraylist
    ''' </summary>
    ''' <param name="al">the ArrayList to hold the potential list of life risk categories</param>
    ''' <remarks></remarks>
    Private Sub LoadLifeRisks(ByVal al As ArrayList)
        Dim sql As String
        Dim ocm As OleDbCommand
        Dim dr As OleDbDataReader
        Dim key As String
        Dim mainType As String
        Dim subType As String
        sql = "SELECT MainType, SubType FROM tblLifeRisks ORDER BY MainType, SubType"
        ' The list is cleared first, so a failed query leaves it empty and the run then assigns no
        ' categories.
        al.Clear()
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        ocm = New OleDbCommand(sql, gvAccessCn)
        Try
            dr = ocm.ExecuteReader
        Catch ex As Exception
            MsgBox("Error getting Life Risks from tblLifeRisks" & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle & " / LoadLifeRisks")
            Exit Sub
        End Try
        If dr.HasRows Then
            While dr.Read
                mainType = ""
                subType = ""
                If Not IsDBNull(dr.Item(0)) Then mainType = dr.Item(0).ToString
                If Not IsDBNull(dr.Item(1)) Then subType = dr.Item(1).ToString
                ' A "*" sub type becomes empty, giving a key ending in a tab that the caller's
                ' main-type-only test can match.
                If subType = "*" Then subType = ""
                key = mainType & vbTab & subType
                al.Add(key)
            End While
        End If
        dr.Close()
        ocm.Dispose()
    End Sub
    ''' <summary>
    ''' Maps each uppercased SpatialKey to a category; rows with an empty key or category are
    ''' skipped.
    ''' </summary>
    Private Sub LoadLifeRiskAreas(ByVal ht As Hashtable)
        Dim sql As String
        Dim ocm As OleDbCommand
        Dim dr As OleDbDataReader
        Dim SpatialKey As String
        Dim LifeRisk As String
        sql = "SELECT SpatialKey, LifeRiskCategory FROM tblLifeRiskSpatialDefinition " & _
        "ORDER BY SpatialKey, LifeRiskCategory"
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        ocm = New OleDbCommand(sql, gvAccessCn)
        Try
            dr = ocm.ExecuteReader
        Catch ex As Exception
            MsgBox("Error getting Life Risk Areas from tblLifeRiskSpatialDefinition" & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle & " / LoadLifeRiskAreas")
            Exit Sub
        End Try
        ' The table is cleared only after the query succeeds; on failure the caller's fresh table
        ' stays empty and nothing is assigned.
        ht.Clear()
        If dr.HasRows Then
            While dr.Read
                SpatialKey = ""
                LifeRisk = ""
                If Not IsDBNull(dr.Item(0)) Then SpatialKey = UCase$(dr.Item(0).ToString)
                If Not IsDBNull(dr.Item(1)) Then
                    LifeRisk = dr.Item(1).ToString
                End If
                If SpatialKey <> "" And LifeRisk <> "" Then
                    ' With duplicate keys the first row read wins, and given the ORDER BY that is
                    ' the alphabetically first category.
                    If IsNothing(ht.Item(SpatialKey)) Then
                        ht.Add(SpatialKey, LifeRisk)
                    End If
                End If
            End While
        End If
        dr.Close()
        ocm.Dispose()
    End Sub

    ''' <summary>
    ''' Outputs the count of incidents for Life Risk category
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OutputResults()
        Dim sb As New System.Text.StringBuilder
        sb.Append("Life Risk Summary")
        sb.Append(vbCrLf)
        sb.Append(vbCrLf)
        Dim sql As String
        Dim ocm As OleDbCommand
        Dim dr As OleDbDataReader

        Dim count As Integer

        ' The inner join lists only categories present in tblLifeRiskCategories, in their
        ' SortOrder; any other stored category value appears neither here nor in the null count.
        sql = "SELECT tblIncidents.LifeRiskCategory, Count(tblIncidents.LifeRiskCategory) AS CountOfLifeRiskCategory " & _
        "FROM tblIncidents INNER JOIN tblLifeRiskCategories ON tblIncidents.LifeRiskCategory = tblLifeRiskCategories.Category " & _
        "GROUP BY tblIncidents.LifeRiskCategory, tblLifeRiskCategories.SortOrder " & _
        "ORDER BY tblLifeRiskCategories.SortOrder"

        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        ocm = New OleDbCommand(sql, gvAccessCn)
        Try
            dr = ocm.ExecuteReader
        Catch ex As Exception
            MsgBox("Error counting Life Risks from tblIncidents " & vbCrLf & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle & " / OutputResults")
            Exit Sub
        End Try
        If dr.HasRows Then
            While dr.Read
                sb.Append(dr.Item(0).ToString)
                sb.Append(vbTab)
                sb.Append(dr.Item(1).ToString)
                sb.Append(vbCrLf)
            End While
        End If
        dr.Close()
        ocm.Dispose()

        ' Incidents left without a category are reported on a final "null" line.
        count = CInt(CountRecords("tblIncidents WHERE LifeRiskCategory Is Null"))

        sb.Append(vbCrLf)
        sb.Append("null")
        sb.Append(vbTab)
        sb.Append(CStr(count))

        MsgBox(sb.ToString, MsgBoxStyle.Information, gvMsgBoxTitle)
    End Sub

    ''' <summary>
    ''' Saves the ticked entries, including the not-a-life-risk entry, as the life-risk filter, in
    ''' the format that CheckItemsInList reads on the next Load.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim SelectedEntities As ArrayList = New ArrayList()
        Dim selectedRow As String
        GetCheckedItems(SelectedEntities, lvEntities)
        selectedRow = PutItemsIntoString(SelectedEntities)
        sisLib.sisSetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", selectedRow)
        Me.Close()
    End Sub
End Class
