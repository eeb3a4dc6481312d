Imports Talbenor.SIS.GisLink.Library
Imports System.Data.OleDb
Imports System.Text
Imports Talbenor.Com
Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection

Partial Module Globals

    ''' <summary>
    ''' Returns the first matching ShiftId. Returns -1 when no row matches or the query fails; a
    ''' failure also shows a message. A Nothing name is sent as "".
    ''' </summary>
    Public Function getShiftId(ByVal shiftName As String) As Integer
        Dim shiftNo As Integer = -1
        If (IsNothing(gvAccessCn)) Then
            gvAccessCn = New OleDbConnection()
        End If
        If (gvAccessCn.State = ConnectionState.Closed) Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        Dim AccessCmd As OleDbCommand
        Dim AccessDR As OleDbDataReader
        Dim strSql As String
        strSql = "SELECT ShiftId FROM tblSHiftSystems WHERE ShiftName=?"
        Try
            AccessCmd = New OleDbCommand(strSql, gvAccessCn)
            AccessCmd.Parameters.AddWithValue("@ShiftName", If(shiftName, ""))
            AccessDR = AccessCmd.ExecuteReader()
        Catch ex As Exception
            topMostMsgBox("Error reading shift name" & vbNewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return shiftNo
        End Try

        If (AccessDR.HasRows) Then
            AccessDR.Read()
            shiftNo = AccessDR("ShiftId")
        End If
        AccessDR.Close()
        AccessCmd.Dispose()
        Return shiftNo
    End Function

    ''' <summary>
    ''' Builds "Table.Col,Table.Col" from the schema, matching the table name without regard to
    ''' case. For example, tblX with columns A and B gives "tblX.A,tblX.B". Returns "" when the
    ''' table has no columns in the schema.
    ''' </summary>
    Public Function getTableColumnsForSql(ByVal TableName As String) As String
        Dim returnStr As StringBuilder = New StringBuilder()
        If (IsNothing(gvAccessCn)) Then
            gvAccessCn = New OleDbConnection()
        End If
        If (gvAccessCn.State = ConnectionState.Closed) Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        'Pass a Nothing Restriction
        Dim AccessSchema As DataTable = gvAccessCn.GetSchema("Columns")
        For Idx As Integer = 0 To AccessSchema.Rows.Count - 1
            If UCase(AccessSchema.Rows(Idx)("TABLE_NAME").ToString()) = TableName.ToUpper() Then
                'Add comma before next entry and after first entry
                If (returnStr.Length > 0) Then
                    returnStr.Append(",")
                End If
                ' The caller's spelling of the table name is used, not the schema's.
                returnStr.Append(TableName)
                returnStr.Append(".")
                returnStr.Append(AccessSchema.Rows(Idx)("COLUMN_NAME"))
            End If
        Next


        Return returnStr.ToString()
    End Function

    Public Function MaterialiseView(ByVal viewname As String, Optional ByVal OrderBy As String = "") As String

        'Returns ViewName Of MatView Table Or "" If Failure

        'Generate Materialised View name
        Dim sViewName As String = "MatView" & GetViewNumber()

        'Construct SQL
        Dim sSelect As New StringBuilder
        ' SELECT INTO creates a new table, so every call needs a fresh MatView name.
        sSelect.Append("SELECT * INTO ")
        sSelect.Append(sViewName)
        sSelect.Append(" FROM ")
        sSelect.Append(viewname)
        If OrderBy <> "" Then
            sSelect.AppendFormat(" ORDER BY {0}", OrderBy)
        End If
        Dim sSql As String = sSelect.ToString()

        'Execute SQL
        If ExecuteSql(sSql, True, 0) Then
            MaterialiseView = sViewName 'True
        Else
            MaterialiseView = "" 'False
        End If

    End Function

    Public Function readSingleRecordFromDatabase(ByVal tableName As String, ByVal commaSeparatedFieldsToRead As String, ByVal whereClause As String, ByVal OutputAnyErrorMessage As Boolean) As List(Of String)
        'Returns an empty list if error or no record found
        Dim retList As New List(Of String)
        Dim strSql As New StringBuilder
        strSql.Append("SELECT ")
        strSql.Append(commaSeparatedFieldsToRead)
        strSql.Append(" FROM ")
        strSql.Append(tableName)
        If whereClause <> "" Then
            strSql.Append(" WHERE ")
            strSql.Append(whereClause)
        End If

        If (IsNothing(gvAccessCn)) Then
            gvAccessCn = New OleDbConnection()
        End If
        If (gvAccessCn.State = ConnectionState.Closed) Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Try
            Dim AccessCmd As New OleDbCommand(strSql.ToString(), gvAccessCn)
            Dim AccessDR As OleDbDataReader = AccessCmd.ExecuteReader()
            'Read the first line from the database.
            If (AccessDR.HasRows) Then
                AccessDR.Read()
                ' The field count comes from the commas in the field list, so "a, b, c" gives two
                ' commas and reads indices 0 to 2. A comma inside a field expression would add an
                ' extra index. If a read fails part way, the list keeps the fields added so far.
                For FieldIdx As Integer = 0 To CountCharacter(commaSeparatedFieldsToRead, ",")
                    If IsDBNull(AccessDR(FieldIdx)) Then
                        ' DBNull is returned as the literal text "NULL", not as Nothing or an
                        ' empty string.
                        retList.Add("NULL")
                    Else
                        retList.Add(AccessDR(FieldIdx).ToString())
                    End If
                Next
            End If
            AccessDR.Close()
            AccessCmd.Dispose()

        Catch ex As Exception
            If OutputAnyErrorMessage Then
                MsgBox("Error executing " & strSql.ToString() & vbNewLine & ex.Message,
                        MsgBoxStyle.Critical, gvMsgBoxTitle)
            End If
        End Try
        Return retList

    End Function

    ''' <summary>
    ''' Count of character occurencies
    ''' </summary>
    ''' <param name="value">: string that must be checked</param>
    ''' <param name="ch">: Character you want to count occurencies of</param>
    ''' <returns>count</returns>
    ''' <remarks></remarks>
    Public Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
        Dim cnt As Integer = 0
        For Each c As Char In value
            If c = ch Then cnt += 1
        Next
        Return cnt
    End Function

    ''' <summary>
    ''' Count a number of character present in a string
    ''' </summary>
    ''' <param name="value">: string that must be checked</param>
    ''' <param name="characters">: string containing characters to count </param>
    ''' <returns>count</returns>
    ''' <remarks></remarks>
    Public Function CountCharacters(ByVal value As String, ByVal characters As String) As Integer
        Dim cnt As Integer = 0
        For Each ch As Char In characters.ToCharArray
            For Each c As Char In value
                If c = ch Then cnt += 1
            Next
        Next
        Return cnt
    End Function

    Public Function insertModellingSetEntityName(ByVal setType As ModellingSet, ByVal entName As String, ByVal entComment As String, ByVal entParam1 As String) As Integer
        'The new ID
        Dim entityId As Integer = -1

        If (IsNothing(gvAccessCn)) Then
            gvAccessCn = New OleDbConnection()
        End If
        If (gvAccessCn.State = ConnectionState.Closed) Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim tableName As String = "Not set"
        ' Only named periods and deployment rules can be inserted here. Prioritisation falls to
        ' the error branch, although it can be looked up and deleted.
        Select Case setType
            Case ModellingSet.NamedPeriods
                tableName = "tblNamedPeriods"
            Case ModellingSet.DeploymentRules
                tableName = "tblDeploymentRules"
            Case Else
                topMostMsgBox("Modelling set not recognised in 'insertModellingSetEntityName'",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Return entityId
        End Select

        Dim strSql As New StringBuilder
        strSql.Append("INSERT INTO ")
        strSql.Append(tableName)
        strSql.Append(" (entName")
        ' Empty or Nothing values are left out of the insert, because VB string comparison treats
        ' Nothing as "". This lets the table defaults apply to those columns.
        If (entComment <> "") Then
            strSql.Append(", entComment")
        End If
        If (entParam1 <> "") Then
            strSql.Append(", entParam1")
        End If

        ' OleDb binds "?" placeholders by position, so the optional columns, their placeholders
        ' and the parameters added below must stay in the same order.
        strSql.Append(") VALUES (?")
        If (entComment <> "") Then
            strSql.Append(",?")
        End If
        If (entParam1 <> "") Then
            strSql.Append(",?")
        End If
        strSql.Append(")")

        Dim accessCmd As OleDbCommand

        Try
            accessCmd = New OleDbCommand(strSql.ToString(), gvAccessCn)
            accessCmd.Parameters.AddWithValue("@entName", If(entName, ""))
            If (entComment <> "") Then
                accessCmd.Parameters.AddWithValue("@entComment", entComment)
            End If
            If (entParam1 <> "") Then
                accessCmd.Parameters.AddWithValue("@entParam1", entParam1)
            End If
            accessCmd.ExecuteNonQuery()
        Catch ex As Exception
            topMostMsgBox("Error inserting modelling set name" & vbNewLine & ex.Message,
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return entityId
        End Try
        accessCmd.Dispose()

        'Now find and return the Primary key.
        entityId = getModellingSetEntityId(setType, entName)

        Return entityId
    End Function

    ''' <summary>
    ''' Look up the supplied name, delete the parent table entry assuming it is there AND then delete the child table rows.  
    ''' Potential orphans but where is the harm?
    ''' </summary>
    ''' <param name="setType"></param>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Function deleteModellingSetEntityByName(ByVal setType As ModellingSet, ByVal name As String) As Boolean

        If (IsNothing(gvAccessCn)) Then
            gvAccessCn = New OleDbConnection()
        End If
        If (gvAccessCn.State = ConnectionState.Closed) Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim parentTable As String = "Not set"
        Dim childTable As String = "not set"
        Select Case setType
            Case ModellingSet.NamedPeriods
                parentTable = "tblNamedPeriods"
                childTable = "tblNamedPeriodElements"
            Case ModellingSet.DeploymentRules
                parentTable = "tblDeploymentRules"
                childTable = "tblDeploymentRuleElements"
            Case ModellingSet.Prioritisation
                parentTable = "tblPrioritisationRules"
                childTable = "tblPrioritisationRuleElements"

            Case Else
                topMostMsgBox("Modelling set not recognised in 'insertModellingSetEntityName'",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Return False
        End Select

        ' -1 means the name was not found, and nothing is deleted.
        Dim parentTableEntityId As Integer = getModellingSetEntityId(setType, name)

        If parentTableEntityId <> -1 Then

            'Now delete the children
            Dim sqlDeleteChildRows As String = String.Format("DELETE FROM {0} WHERE entPK={1}",
                                                             childTable, CStr(parentTableEntityId))
            ' Child rows go first, and the parent row is deleted only if the child delete
            ' succeeds. A failed child delete therefore leaves the parent in place.
            If ExecuteSql(sqlDeleteChildRows, True, 0) Then

                Dim sqlDeleteParentRows As String = String.Format("DELETE FROM {0} WHERE entPK={1}",
                                                                  parentTable, CStr(parentTableEntityId))
                If ExecuteSql(sqlDeleteParentRows, True, 0) Then
                    AuditFileWrite("Named Period " & name & " deleted", True)
                    Return True
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns the entPK of the first row with this name, or -1 when there is none or the query
    ''' fails.
    ''' </summary>
    Public Function getModellingSetEntityId(ByVal setType As ModellingSet, ByVal entName As String) As Integer
        'The new ID
        Dim entityId As Integer = -1

        If (IsNothing(gvAccessCn)) Then
            gvAccessCn = New OleDbConnection()
        End If
        If (gvAccessCn.State = ConnectionState.Closed) Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim tableName As String = "Not set"
        Select Case setType
            Case ModellingSet.NamedPeriods
                tableName = "tblNamedPeriods"
            Case ModellingSet.DeploymentRules
                tableName = "tblDeploymentRules"
            Case ModellingSet.Prioritisation
                tableName = "tblPrioritisationRules"
            Case Else
                topMostMsgBox("Modelling set not recognised in 'getModellingSetEntityId'",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Return entityId
        End Select

        Dim strSql As String = String.Format("SELECT entPK FROM {0} WHERE entName=?", tableName)

        Dim accessCmd As OleDbCommand
        Dim accessDR As OleDbDataReader
        Try
            accessCmd = New OleDbCommand(strSql, gvAccessCn)
            accessCmd.Parameters.AddWithValue("@entName", If(entName, ""))
            accessDR = accessCmd.ExecuteReader()
        Catch ex As Exception
            topMostMsgBox("Error reading entity name" & vbNewLine & ex.Message,
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return entityId
        End Try

        If (accessDR.HasRows) Then
            accessDR.Read()
            entityId = accessDR(0)
        End If
        accessDR.Close()
        accessCmd.Dispose()
        Return entityId
    End Function

    ''' <summary>
    ''' Given a date time string, return the time of day as a fraction of a day.
    ''' </summary>
    ''' <param name="dateTimeString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function timeOnlyFromDateTimeString(ByVal dateTimeString As String) As Double
        If IsNothing(dateTimeString) Then
            Return 0
        End If
        Dim totalDaysOADate As Double = CDate(dateTimeString).ToOADate()
        Dim integerDaysOADate As Long = Int(totalDaysOADate)
        'This gives us the fractional part of the day - i.e. the time.
        Dim restOfDayAsFract As Double = totalDaysOADate - integerDaysOADate

        Return restOfDayAsFract
    End Function

    ''' <summary>
    ''' Only full English month names are accepted, in any case. Abbreviations return -1, and
    ''' Nothing throws on ToUpper.
    ''' </summary>
    Public Function monthNoFromName(ByVal monthName As String) As Integer
        Select Case monthName.ToUpper()
            Case "JANUARY"
                Return 1
            Case "FEBRUARY"
                Return 2
            Case "MARCH"
                Return 3
            Case "APRIL"
                Return 4
            Case "MAY"
                Return 5
            Case "JUNE"
                Return 6
            Case "JULY"
                Return 7
            Case "AUGUST"
                Return 8
            Case "SEPTEMBER"
                Return 9
            Case "OCTOBER"
                Return 10
            Case "NOVEMBER"
                Return 11
            Case "DECEMBER"
                Return 12
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Returns "" outside 1 to 12.
    ''' </summary>
    Public Function monthNameFromNo(ByVal monthNo As Integer) As String
        Select Case monthNo
            Case 1
                Return "January"
            Case 2
                Return "February"
            Case 3
                Return "March"
            Case 4
                Return "April"
            Case 5
                Return "May"
            Case 6
                Return "June"
            Case 7
                Return "July"
            Case 8
                Return "August"
            Case 9
                Return "September"
            Case 10
                Return "October"
            Case 11
                Return "November"
            Case 12
                Return "December"
            Case Else
                Return ""
        End Select
    End Function

    Public Function dualStaffedShiftNo() As Integer
        ' Single quotes are doubled so the name is a valid SQL literal.
        Dim shiftSql As String = String.Format("SELECT ShiftId FROM tblShiftSystems WHERE ShiftName='{0}'",
                                               Replace(gvDualStaffingText, "'", "''"))
        Dim ShiftList As List(Of String) = PopulateListFromDatabase(shiftSql, True)
        If ShiftList.Count = 0 Then
            'Don't have a dual staffing shift number for some reason
            Return -1
        End If

        ' CInt throws if the stored ShiftId is not numeric.
        Return CInt(ShiftList(0))

    End Function


    Private Sub updatetblVehicleIncidentAssociation()
        'Used to add the qualifier column that was added 6.4 onwards.
        'Safe to do at every start up.
        'Also used to be part of createDatabase and update database but no need all run by this routine
        Dim bDone1 As Boolean
        Dim bDone2 As Boolean
        Dim bDone3 As Boolean
        Dim bDone4 As Boolean
        Dim bDone5 As Boolean

        ' This block runs only while MustAccompany is missing, so later start-ups skip it.
        If Not AccessColumnExists("tblVehicleIncidentAssociation", "MustAccompany") Then

            'Drop primary key index so we can update fields
            bDone1 = ExecuteSql("DROP INDEX PrimaryKey ON tblVehicleIncidentAssociation", True, 0)

            'Add additional columns
            bDone1 = ExecuteSql("ALTER TABLE tblVehicleIncidentAssociation ADD COLUMN MustAccompany SHORT", True, 0) 'False=fine, True=Yes Must Accompany 
            bDone2 = ExecuteSql("ALTER TABLE tblVehicleIncidentAssociation ADD COLUMN Qualifier TEXT(255)", True, 0)
            bDone3 = ExecuteSql("ALTER TABLE tblVehicleIncidentAssociation ADD COLUMN Para1 TEXT(255)", True, 0)
            bDone4 = ExecuteSql("ALTER TABLE tblVehicleIncidentAssociation ADD COLUMN NamedPeriod TEXT(255)", True, 0)

            'Index is not primary key. Unique is fine
            bDone5 = ExecuteSql("DROP INDEX tblVehicleIncidentAssociation_unique_idx", False, 0) 'Not a primary key
            ' The columns added above must exist before this index is created. Rows that repeat
            ' all six indexed values are rejected from then on.
            bDone5 = ExecuteSql(
                "CREATE UNIQUE INDEX tblVehicleIncidentAssociation_unique_idx ON tblVehicleIncidentAssociation (VehicleClassPk, OriginalIncidentType, MustAccompany, Qualifier, Para1, NamedPeriod)", True, 0)

            If Not (bDone1 And bDone2 And bDone3 And bDone4 And bDone5) Then
                topMostMsgBox(
                    "An error seems to have occurred whilst updating tblVehicleIncidentAssociation" & vbNewLine & vbNewLine &
                    "Please check this table manually",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)

            End If
        End If
    End Sub

    Public Function isInteger(userInput As String) As Boolean
        If userInput Is Nothing Then
            Return False
        End If
        If String.IsNullOrWhiteSpace(userInput) Then
            Return False
        End If
        ' Only unsigned runs of digits pass, so "-5" and "1.0" fail, while "007" and values beyond
        ' Integer range pass. In .NET, \d also matches non-ASCII digits, and $ also matches before
        ' a trailing newline.
        Return Text.RegularExpressions.Regex.IsMatch(userInput, "^\d+$")
    End Function


    ''' <summary>
    ''' Items are appended without clearing the combo. The last used rule set is selected only on an
    ''' exact match; otherwise the selection is left as it was.
    ''' </summary>
    Sub populateComboDeploymentRules(sis As MapManager, cb As ComboBox)
        'Load up the combobox with the deployment rules - sets and individual rules
        Dim strLastDeploymentRuleSet As String = sisGetProfileStr(sis, "WorkloadModeller::Modelling::DeploymentRuleSet$", "")

        Dim arrListDeploymentRules As New ArrayList
        Dim tmpIndex As Integer = -1
        PopulateArrayListFromDatabase(arrListDeploymentRules, "SELECT entName FROM tblDeploymentRules ORDER BY entName")
        For i As Integer = 0 To arrListDeploymentRules.Count - 1
            cb.Items.Add(arrListDeploymentRules(i))
            If arrListDeploymentRules(i) = strLastDeploymentRuleSet Then
                tmpIndex = i
            End If
        Next
        If tmpIndex <> -1 Then
            cb.SelectedIndex = tmpIndex
        End If
    End Sub

    Sub CreateHotspotOverlay(ByVal sis As MapModeller, ByVal overlayNo As Integer)

        'This routine takes an input overlay, number. The overlay must be one of the existing model input overlays (callout / appliances or stations).
        'In theory we also insist the model to have been run BUT des not. We leave this to the calling function.
        'It then extracts all items in the input overlay all into a list and then creates a hotspot overlay formed from a grid across this item list.
        'It uses a template file to create the theme relief style from this. The template contains ten colours - randomly chosen so could include duplicates.
        'The method assumes the colours will be set up in userincident value order and will split this inncident range up appropriately.

        'Check we have an overlay with our items on

        Dim listMinX As Double
        Dim listMinY As Double
        Dim listMinZ As Double
        Dim listMaxX As Double
        Dim listMaxY As Double
        Dim listMaxZ As Double

        Dim meshSizeX As Double = 0
        Dim meshSizeY As Double = 0

        Dim sName As String = CStr(sis.GetStr(5, overlayNo, "_name$")) & " - hotspots"

        sis.CreateClassTreeFilter("PointFilter", "-Item +Point")
        ' Nothing is created when the overlay has no point items.
        If (sis.ScanOverlay("listItems", overlayNo, "PointFilter", "") > 0) Then
            'We have an overlay that has point features on it.

            ' We want to create one grid cell around every point in the overlay.
            ' Store all the point locations in an output list
            sis.ScanOverlay("listAllItems", overlayNo, "", "")
            ' Extract the extent of all the points in the list
            Dim ListExtent As String = sis.GetListExtent("listAllItems")
            'Clean up
            sis.EmptyList("listAllItems")

            ' Extract the x and y min and max values from the list extent
            '
            ' Split the list extent into separate strings in an array
            sis.SplitExtent(listMinX, listMinY, listMinZ, listMaxX,
                            listMaxY, listMaxZ, ListExtent)

            ' Use the values to calculate the meshsize of the grid
            ' - determines how many grid cells will be created.

            ' Equivalent to
            '   In the Options > Hot Spots Theme Wizard dialog box, set the Terrain extents boundaries
            '   to show the minimum and maximum coordinates of the rectangle that encloses the points
            '   to which the Hot Spots Theme Wizard is applied.

            ' In the Options > Hot Spots Theme Wizard dialog box, set an appropriate Resolution value.
            '   A large Resolution value will create a relatively small number of grid cells.
            '   A small Resolution value will create a relatively large number of grid cells.

            ' The mesh sizes are taken from the larger of the two extents of the points.
            If (listMaxY - listMinY > listMaxX - listMinX) Then
                meshSizeX = (listMaxY - listMinY) / 5000
                meshSizeY = (listMaxY - listMinY) / 50
            Else
                meshSizeX = (listMaxX - listMinX) / 5000
                meshSizeY = (listMaxX - listMinX) / 50
            End If

            ' meshSizeX is never below 10 map units, however small the extent.
            If meshSizeX < 10 Then
                meshSizeX = 10
            End If

            'Create an overlay for hotspots
            Dim iNewOverlay As Integer = sis.GetInt(4, 0, "_nOverlay&")
            sis.CreateInternalOverlay(sName, iNewOverlay)
            sisSetInt(sis, 4, 0, "_nDefaultOverlay&", iNewOverlay)

            Try

                'We don't undo the creation of an internal overlay.
                sis.CreateHotSpotGrid("listItems", "", 6, 2, 0, 0, meshSizeY, listMinX, listMinY, listMinZ, meshSizeX, meshSizeX, 1)
            Catch ex As Exception
                ' The internal overlay created above stays on the map even when the grid call
                ' fails.
                topMostMsgBox("Hot spot creation failed:" & vbNewLine & ex.Message,
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            End Try

            sis.EmptyList("listItems")

            ' Use the grid cell values to create a theme
            If sis.GetStr(0, 0, "_class$") = "Grid" Then

                'Read in the template
                Dim minCellValue = sis.GetFlt(0, 0, "_MinGridVal#")
                Dim maxCellValue = sis.GetFlt(0, 0, "_MaxGridVal#")

                Dim template As String = GetShortcutTargetFolder(Assembly.GetExecutingAssembly.GetName.Name & ".dll") & "\hotSpotColourset.json"
                If File.Exists(template) Then
                    Dim themeFile As StreamReader = File.OpenText(template)
                    Dim theme = themeFile.ReadToEnd
                    themeFile.Close()
                    'Count colours
                    Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(theme, """Value"":.*?,""Colour""")
                    'Calculate increment

                    If matches.Count = 0 Then
                        topMostMsgBox("Colour-Set contains no colours:" & vbNewLine & template,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                        Return
                    End If

                    ' Thresholds are spread evenly from the minimum cell value. For example, min
                    ' 0, max 50 and ten colours give an increment of 5 and values 0, 5, ..., 45.
                    Dim increment As Double = CDbl(maxCellValue - minCellValue) / matches.Count

                    For i As Integer = 0 To matches.Count - 1
                        Dim v As Double = CDbl(minCellValue + (i * increment))
                        Dim newValue As String = """Value"":" & v.ToString & ",""Colour"""
                        ' Replace rewrites every occurrence of the matched text, so template
                        ' entries with identical text all take the first value they meet.
                        theme = theme.Replace(matches(i).Value, newValue)
                    Next

                    sis.CreateReliefTheme(theme)
                    sis.StoreTheme("WorkloadModellerHotSpotTheme")
                    sis.InsertOverlayTheme(iNewOverlay, "WorkloadModellerHotSpotTheme", 0)


                    ' Make the grid cell borders invisible
                    sis.SetStr(5, iNewOverlay, "_pen$", "Blank")

                    'Finally as it's a hot spot overlay make it slight transparent.
                    sis.SetInt(5, iNewOverlay, "GBitmapAlphaTransparency&", 100)

                    sisGetOverlaySchema(sis, iNewOverlay, "TempSchema")
                    sisLoadSchema(sis, "TempSchema")
                    ' Map tips are switched off for every column of the new overlay.
                    For col As Integer = 0 To sisGetInt(sis, 11, 0, "_nColumns&") - 1
                        sisSetInt(sis, 12, col, "_bMapTip&", 0)
                    Next
                    sisStoreSchema(sis, "TempSchema")
                    sisSetOverlaySchema(sis, iNewOverlay, "TempSchema")
                Else
                    topMostMsgBox("Template file not found:" & vbNewLine & template,
                                       MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Return
                End If
            End If

        End If

    End Sub

    Public Sub SetSqlitePragmas(SqlCommand As SQLiteCommand)
        Try
            ' With synchronous OFF, SQLite does not wait for data to reach disk. Writes are
            ' faster, but an operating system crash or power loss can corrupt the database. The
            ' setting lasts only for the connection, and this call replaces the command's
            ' CommandText.
            SqlCommand.CommandText = "PRAGMA synchronous=OFF;"
            SqlCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "SetPragmas")
        End Try
        'Disable synchronous db updates.
    End Sub


    Public Function promptForExcelFile(sis As MapManager, title As String, LabelExcelFileName As System.Windows.Forms.Label) As Boolean
        Dim dialogResult As Boolean = True
        ' FilterIndex is 1-based against the filter below, so 1 selects xlsx and 2 selects xls.
        ' xls is used unless the profile says xlsx.
        Dim Xls As Integer = 2

        If sisGetProfileStr(sis, "WorkloadModeller::Excel::Extension$", "xls").ToLower = "xlsx" Then
            Xls = 1
        End If

        'Create the save file dialog object.
        Dim sfdSaveFileDialog As New SaveFileDialog
        ' Only manual edit asks before overwriting. Batch modes accept an existing file name
        ' silently.
        If gvRunMode = RunMode.User Then
            'Set the title
            sfdSaveFileDialog.Title = title
            'See if we should prompt the user if the file already exists.
            sfdSaveFileDialog.OverwritePrompt = True
        Else
            'Set the title
            sfdSaveFileDialog.Title = String.Format("Enter {0} for batch", title)
            'See if we should prompt the user if the file already exists.
            sfdSaveFileDialog.OverwritePrompt = False
        End If
        'Create the filters.
        sfdSaveFileDialog.Filter = "Excel Workbook|*.xlsx|Excel 97-2003 Workbook|*.xls"

        sfdSaveFileDialog.FilterIndex = Xls

        If gvRunMode = RunMode.BatchEdit Then
            'See if the user has previously chosen a modelling results file or not
            Dim backslashPos As Integer = LabelExcelFileName.Text.LastIndexOf("\")
            ' A position above 0 means the label holds a folder part, which is used to pre-fill
            ' the dialog.
            If backslashPos > 0 Then


                Dim existingFolder As String = LabelExcelFileName.Text.Substring(0, backslashPos)
                Try
                    If Directory.Exists(existingFolder) Then
                        sfdSaveFileDialog.InitialDirectory = existingFolder
                    End If
                    sfdSaveFileDialog.FileName = GetFileNameFromFullPath(LabelExcelFileName.Text)
                Catch ex As Exception

                End Try

            End If
        End If

        'Show save file dialog box.
        If (sfdSaveFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            LabelExcelFileName.Text = sfdSaveFileDialog.FileName
        Else
            dialogResult = False
            ' Only batch setup clears the label on cancel. Other modes keep the previous file
            ' name.
            If gvRunMode = RunMode.BatchSetup Then
                'Blank the text
                LabelExcelFileName.Text = ""
            End If
        End If

        Return dialogResult
    End Function

    ''' <summary>
    ''' Will return the inputs as a single string with a line feed between inputs.
    ''' Used in the treeview to disply this info. Also used in the setup dialog to populate the inputs textboxes.
    ''' if any errors then it wil simply be Nothing.  The separator, or the text itself is up to the caller.
    ''' The value after the first colon, or the whole label is the answer, 
    ''' This string needs parsing by the client.
    ''' </summary>
    ''' <param name="modelName">The model name is case sensitive therefore as long at it starts tblMO_ then input it ok.</param>
    ''' <returns></returns>
    Public Function getModelToolTip(modelName As String) As String
        Dim toolTip As String = Nothing

        Dim calloutTable As String = Nothing
        Dim appliancesTable As String = Nothing
        Dim stationsTable As String = Nothing
        Dim rcDatabase As String = Nothing

        ' Each table name must be at least seven characters long, because the first seven are cut
        ' off. Returns Nothing when the model's inputs cannot be read or a name is shorter.
        If getModelInputs(modelName, calloutTable, appliancesTable, stationsTable, rcDatabase) AndAlso
                calloutTable.Length >= 7 AndAlso appliancesTable.Length >= 7 AndAlso stationsTable.Length >= 7 Then
            toolTip = String.Format("Callouts: {1}{0}Applncs: {2}{0}Stations: {3}",
                                    vbNewLine,
                                    calloutTable.Substring(7, calloutTable.Length - 7),
                                    appliancesTable.Substring(7, appliancesTable.Length - 7),
                                    stationsTable.Substring(7, stationsTable.Length - 7))
        End If

        Return toolTip
    End Function

    Public Function getModelInputs(modelName As String, ByRef calloutTable As String,
                                   ByRef appliancesTable As String, ByRef stationsTable As String,
                                   ByRef rcDatabase As String) As Boolean
        Dim success As Boolean = False

        calloutTable = Nothing
        appliancesTable = Nothing
        stationsTable = Nothing
        rcDatabase = Nothing

        If Not String.IsNullOrWhiteSpace(modelName) Then
            Dim name As String = modelName
            'Model names are case sensitive in MSSQL so tblMO must be lower case
            If Not name.StartsWith("tblMO_") Then
                name = "tblMO_" & modelName
            End If

            Dim inputs As List(Of String) = _
                readSingleRecordFromDatabase("tblTurnoutModels",
                                             "tblART_table, tblRST_table, tblSST_table, RouteCostDatabase",
                                             String.Format("tblMO_table = '{0}'", name.Replace("'", "''")), False)
            ' True needs all four values. A NULL column still counts, because it comes back as the
            ' text "NULL".
            If inputs.Count = 4 Then
                calloutTable = inputs(0)
                appliancesTable = inputs(1)
                stationsTable = inputs(2)
                rcDatabase = inputs(3)
                success = True
            End If
        End If
        Return success
    End Function



End Module
