' Exports a map overlay's attribute rows to a CSV text file or an Excel workbook, and supplies the
' Access database helpers used for attendance-response analysis. The export copies the overlay's
' schema into a temporary schema and opens a cursor with one formula per column. It then walks the
' cursor row by row, optionally showing a progress form with a cancel button. The analysis helpers
' build the source query, create a results table, insert one row per appliance attendance, then
' fill vehicle class, base and shift with a single update. Incident-type mappings and
' in-attendance times are read through the shared OleDb connection, which is opened when found
' closed.
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Text
Imports Talbenor.SIS.GisLink.Library

Partial Module Globals
#Region "Export To Excel"

    ''' <summary>
    ''' Returns True once the CSV is written or the Excel path finishes, and False when overlayNo is
    ''' not below the overlay count reported by sis or the CSV file cannot be created. The file name
    ''' decides the format: a name ending .CSV in any case writes text, and anything else drives
    ''' Excel through COM. A message box then reports completion or cancellation.
    ''' </summary>
    Public Function exportOverlayToExcel(ByVal sis As MapManager, _
                                        ByVal overlayNo As Integer, _
                                        ByVal ExcelFileName As String, _
                                        ByVal addEastingAndNorthingColumns As Boolean, _
                                        ByVal ExcelSheetName As String) As Boolean
        exportOverlayToExcel = False
        Dim ok As Boolean
        Dim fieldCount As Integer = 0
        ' An overlay index at or above the count skips all work, and the function returns False.
        If overlayNo < sis.GetInt(4, 0, "_nOverlay&") Then

            '---Ensure overlay has easting and nothing columns
            '   This is for tall model attributed data, or transient data where the columns may
            '   not have been added during preparation (and hence setup attributes and have incorrect locations)
            If addEastingAndNorthingColumns = True Then
                ' The schema is copied into a named temporary schema so its columns can be
                ' inspected and, if needed, extended before it is stored back on the overlay.
                sis.GetOverlaySchema(overlayNo, "TempSchema")
                sis.LoadSchema("TempSchema")
                fieldCount = sis.GetInt(11, 0, "_nColumns&")
                Dim EastExists As Boolean = False
                For col As Integer = 0 To fieldCount - 1
                    ' Only a column whose formula is _ox# counts as existing, so an overlay that
                    ' already has _oy# but no _ox# still gets both columns added.
                    If sis.GetStr(12, col, "_formula$") = "_ox#" Then
                        EastExists = True
                        Exit For
                    End If
                Next
                ' Inserting at fieldCount appends after the last existing column, and the northing
                ' goes one place further: with 5 existing columns they land at indexes 5 and 6.
                If EastExists = False Then

                    '---Add X column
                    sis.InsertSchemaColumn("_ox#", fieldCount)
                    sis.SetStr(12, fieldCount, "_description$", "Easting")

                    '---Add Y Column
                    sis.InsertSchemaColumn("_oy#", fieldCount + 1)
                    sis.SetStr(12, fieldCount + 1, "_description$", "Northing")

                    '---Save schema
                    sis.StoreSchema("TempSchema")

                    '---Prepare the overlay
                    sis.SetOverlaySchema(overlayNo, "TempSchema")
                End If
            End If

            '---Check progress bar requirements
            Dim ShowProgressBar As Boolean = False
            Dim RowsPerProgressBarUpdate As Integer = 0
            Dim ProgBarUpdate As Integer = 0
            ' The progress form is shown only for the two dataset classes tested below; every
            ' other dataset exports with no progress form and no way to cancel.
            Dim DsNo As Integer = sis.GetInt(5, overlayNo, "_nDataset&")
            Dim DsClass As String = sis.GetStr(6, DsNo, "_class$")
            If DsClass = "AInternalDts" Or DsClass = "ABdsDts" Then
                '---Updating these has a considerable performance impact
                Dim DsItems As Integer = sis.GetInt(6, DsNo, "_nItems&")
                ShowProgressBar = DsItems > 0
                ' The bar moves one percent per hundredth of the items, so with 2,500 items it
                ' advances every 25 rows. With fewer than 100 items this is 0, and the loops never
                ' update the bar or check for cancel.
                RowsPerProgressBarUpdate = DsItems \ 100
                ProgBarUpdate = 1
            End If

            Dim pb As frmProcessing = Nothing
            If ShowProgressBar = True Then

                ' The form is made topmost, and DoEvents lets it paint before the long loop
                ' starts.
                pb = New frmProcessing()
                pb.StartPosition = FormStartPosition.CenterScreen
                pb.Text = "Exporting..."
                pb.Show()
                pb.prgBar.Minimum = 0
                pb.prgBar.Maximum = 100
                pb.prgBar.Value = 0
                pb.TopMost = True
                Application.DoEvents()
            End If

            ' Set when the user cancels, so the final message can say the output was truncated.
            Dim tb As Boolean = False
            Dim stpTimer As New System.Diagnostics.Stopwatch
            stpTimer.Start()

            '*** EXPORT TO CSV
            If ExcelFileName.ToUpper.EndsWith(".CSV") Then
                'The following code is adapted from http://support.microsoft.com/kb/306022

                '   The CSV1And2 function is adapted from http://support.microsoft.com/kb/168609

                Dim swExcelSheet As StreamWriter = Nothing
                'Get handle to new file

                Try
                    ' CreateText overwrites an existing file. If the file cannot be opened, the
                    ' error is shown and False is returned at once.
                    swExcelSheet = File.CreateText(ExcelFileName)
                Catch ex As Exception
                    topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    ok = False
                    Return ok
                End Try

                sis.GetOverlaySchema(overlayNo, "TempSchema")
                sis.LoadSchema("TempSchema")
                fieldCount = sis.GetInt(11, 0, "_nColumns&")
                ' Holds one flag per column, plus one spare slot, saying whether that column's
                ' values are wrapped in quotes, as decided by Utils.IsSimpleStringProperty on its
                ' formula.
                Dim used(fieldCount) As Boolean
                Dim sbHeader As New StringBuilder
                Dim sbValues As New StringBuilder
                ' Two lists are built in step: the header row from the column descriptions joined
                ' by commas, and the cursor's field list from the column formulas joined by tabs.
                ' Field i of each cursor row therefore lines up with header i.
                For a As Integer = 0 To fieldCount - 1
                    If a > 0 Then
                        sbValues.Append(vbTab)
                        sbHeader.Append(",")
                    End If
                    Dim formula As String = sis.GetStr(12, a, "_formula$")
                    sbValues.Append(formula)
                    sbHeader.Append(sis.GetStr(12, a, "_description$"))
                    used(a) = Utils.IsSimpleStringProperty(formula)
                Next
                swExcelSheet.WriteLine(sbHeader.ToString)

                sis.OpenOverlayCursor("exportCursor", overlayNo, sbValues.ToString, -1)
                Dim count As Integer = 0
                Dim rc As Integer
                '---We write to file as we go along, writing all to memory may throw an exception
                Do
                    ' The same builder that held the formula list is reused for each row's text.
                    sbValues.Clear()
                    ' Values come back joined by tabs, with the token NULL for missing values.
                    ' NULL becomes an empty CSV field, so three columns with a missing middle
                    ' value give a,,c.
                    Dim res As String() = sis.GetCursorFieldValues("exportCursor", vbTab, "NULL").Split(vbTab)
                    For i As Integer = 0 To res.GetUpperBound(0)
                        If i > 0 Then
                            sbValues.Append(",")
                        End If
                        If res(i) <> "NULL" Then
                            ' Quoted values have their embedded quotes doubled: He said "hi" is
                            ' written as "He said ""hi""". Other values are written exactly as
                            ' returned.
                            If used(i) Then
                                'Add speech marks
                                sbValues.AppendFormat("""{0}""", res(i).Replace("""", """"""))
                            Else
                                sbValues.Append(res(i))
                            End If
                        End If
                    Next

                    swExcelSheet.WriteLine(sbValues.ToString)
                    count += 1
                    ' Progress and cancel are handled only every RowsPerProgressBarUpdate rows to
                    ' limit repainting cost. The bar value is capped so it never passes its
                    ' maximum of 100.
                    If RowsPerProgressBarUpdate > 0 AndAlso count Mod RowsPerProgressBarUpdate = 0 Then
                        If ShowProgressBar = True Then
                            If pb.prgBar.Value <= 100 - ProgBarUpdate Then
                                pb.prgBar.Value += ProgBarUpdate
                            End If
                            Application.DoEvents()
                            ' Cancelling stops reading, but the rows already written stay in the
                            ' file, which is then closed normally.
                            If pb.CancelClicked = True Then
                                tb = True
                                Exit Do
                            End If
                        End If
                    End If
                    ' Any return other than 1 ends the loop, and because the test comes after the
                    ' write, the current row is written before each move.
                    rc = sis.MoveCursor("exportCursor", 1)
                Loop Until rc <> 1
                sis.CloseCursor("exportCursor")

                'close file
                swExcelSheet.Close()
                swExcelSheet.Dispose()
                ok = True

            Else

                ' The label is changed only when a progress form exists, since pb is Nothing
                ' otherwise.
                If ShowProgressBar = True Then
                    pb.lblProg.Text = "Progress.. (Exporting to CSV is faster!)"
                End If

                ' CreateObject starts a new Excel instance, and a fresh worksheet is added to a
                ' new workbook to receive all the data.
                Dim oExcel As Excel.Application
                Dim oBooks As Excel.Workbooks
                Dim oBook As Excel.Workbook
                Dim oSheet As Excel.Worksheet

                'Start Excel and get Application object.
                oExcel = CreateObject("Excel.Application")

                oBooks = oExcel.Workbooks

                'Create new Excel workbook.
                oBook = oBooks.Add()

                'Create new worksheet.
                oSheet = oBook.Worksheets.Add()

                ' Excel rejects sheet names longer than 31 characters, so longer names are cut to
                ' their first 31.
                If ExcelSheetName.Length > 31 Then
                    oSheet.Name = ExcelSheetName.Substring(0, 31)
                Else
                    oSheet.Name = ExcelSheetName
                End If

                sis.GetOverlaySchema(overlayNo, "TempSchema")
                sis.LoadSchema("TempSchema")

                fieldCount = sis.GetInt(11, 0, "_nColumns&")
                ' Excel cells are 1-based: row 1 holds the descriptions and data starts at row 2,
                ' while sheet column i takes schema column i - 1.
                Dim excelRowNo As Integer = 1
                Dim QueryValues As New Text.StringBuilder

                For i As Integer = 1 To fieldCount
                    oSheet.Cells(excelRowNo, i) = sis.GetStr(12, CInt(i - 1), "_description$")

                    If i > 1 Then
                        QueryValues.Append(vbTab)
                    End If
                    QueryValues.Append(sis.GetStr(12, CInt(i - 1), "_formula$"))
                Next

                sis.OpenOverlayCursor("exportCursor", overlayNo, QueryValues.ToString(), -1)

                Dim rc As Integer
                Dim count As Integer = 0
                Do
                    Dim res As String() = sis.GetCursorFieldValues("exportCursor", vbTab, "NULL").Split(vbTab)

                    excelRowNo += 1
                    For colIdx As Integer = 1 To res.GetUpperBound(0) + 1
                        ' A NULL value leaves its cell empty instead of writing the token.
                        If res(colIdx - 1) <> "NULL" Then
                            oSheet.Cells(excelRowNo, colIdx) = res(colIdx - 1)
                        End If
                    Next

                    count += 1
                    If RowsPerProgressBarUpdate > 0 AndAlso count Mod RowsPerProgressBarUpdate = 0 Then
                        If ShowProgressBar = True Then
                            If pb.prgBar.Value <= 100 - ProgBarUpdate Then
                                pb.prgBar.Value += ProgBarUpdate
                            End If
                            Application.DoEvents()
                            If pb.CancelClicked = True Then
                                tb = True
                                Exit Do
                            End If
                        End If
                    End If

                    rc = sis.MoveCursor("exportCursor", 1)
                Loop Until rc <> 1

                sis.CloseCursor("exportCursor")

                DeleteUnwantedSheets(oBook)

                Dim IsOK As Boolean = True
                ' In batch mode an existing target file is deleted first. If the deletion fails,
                ' the save is skipped, but the workbook is still closed and True is still
                ' returned.
                If gvRunMode = RunMode.Batch Then
                    If File.Exists(ExcelFileName) Then
                        Try
                            File.Delete(ExcelFileName)
                        Catch ex As Exception
                            modellingCommonCode.writeExclamation(ex.Message, MessageBoxIcon.Exclamation)
                            IsOK = False
                        End Try
                    End If
                End If

                If IsOK = True Then
                    ' This test is case-sensitive: a name ending .xlsx is saved as Open XML, and
                    ' any other name, including one ending .XLSX, is saved in the Excel 5 format.
                    If ExcelFileName.EndsWith(".xlsx") Then
                        oBook.SaveAs(ExcelFileName, Excel.XlFileFormat.xlOpenXMLWorkbook)
                        'remember extension for next export - no reliable way of detecting the Excel version on user's desktop
                        sisLib.sisSetProfileStr(sis, "WorkloadModeller::Excel::Extension$", "xlsx")
                    Else
                        oBook.SaveAs(ExcelFileName, Excel.XlFileFormat.xlExcel5)
                        'remember extension for next export - no reliable way of detecting the Excel version on user's desktop
                        sisLib.sisSetProfileStr(sis, "WorkloadModeller::Excel::Extension$", "xls")
                    End If

                End If

                'Close Excel.

                oBook.Close()

                oBook = Nothing
                ok = True

            End If

            ' The progress form is closed on both paths before the result message is shown.
            If ShowProgressBar = True Then
                pb.Close()
                pb = Nothing
            End If
            stpTimer.Stop()
            ' The current cursor is saved and reset to the default arrow while the message box is
            ' up, then restored.
            Dim xc As Windows.Forms.Cursor = Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If tb = True Then
                topMostMsgBox("Export cancelled. Data truncated", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Else
                topMostMsgBox("Export complete", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
            End If
            System.Windows.Forms.Cursor.Current = xc
        End If
        ' Stays False when the overlay index was out of range, because ok is never assigned on
        ' that path.
        exportOverlayToExcel = ok
    End Function

#End Region

#Region "Performance monitoring"

    ''' <summary>
    ''' Holds one response target: a category, the appliance position it applies to, the target time
    ''' and whether that time is relative. The parameterless constructor leaves every field at its
    ''' default.
    ''' </summary>
    Public Class ResponseTarget
        Public Category As String = ""
        Public Position As Integer = 0
        Public Target As Double = 0.0
        Public IsRelative As Boolean = False
        ''' <summary>
        ''' Defaults to 1; nothing in this module reads or sets it.
        ''' </summary>
        Public PrecedingAbsolutePosition As Integer = 1
        Public ResponseCategory As String = ""

        Public Sub New()

        End Sub

        ''' <summary>
        ''' IsRelative becomes True only when TargetType equals RELATIVE ignoring case; Nothing or
        ''' any other text leaves it False.
        ''' </summary>
        Public Sub New(ByVal Category As String, ByVal Position As Integer, ByVal Target As Double, ByVal TargetType As String, ByVal ResponseCategory As String)
            Me.Category = Category
            Me.Position = Position
            Me.Target = Target
            If Not IsNothing(TargetType) Then
                Me.IsRelative = TargetType.ToUpper = "RELATIVE"
            End If
            Me.ResponseCategory = ResponseCategory
        End Sub
    End Class

    ''' <summary>
    ''' Rows are ordered by incident and then by arrival time, so each incident's appliances come
    ''' together in the order they arrived. View is placed as given into the FROM clause.
    ''' </summary>
    Public Function MakeSqlForAttendanceResponseAnalysis(ByVal View As String) As String
        Dim sb As New System.Text.StringBuilder

        sb.Append("SELECT IncidentNo, Assigned, Mobilised, InAttendance, Released, AssignedDayOfWeek, AssignedDate, AssignedTime, ReleasedDayOfWeek, ReleasedDate, ReleasedTime, LifeRiskCategory, IncidentTypeOriginal, VehicleId FROM ")
        sb.Append(View)
        sb.Append(" ORDER BY IncidentNo, InAttendance")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Returns False as soon as either statement fails. If the index fails, the table created by
    ''' the first statement is left in place.
    ''' </summary>
    Public Function CreateAttendanceResponseResultsTable(ByVal tableName As String) As Boolean
        '---table
        Dim strSQL As String
        ' Disambiguator is an auto-numbered COUNTER primary key, needed because one incident has
        ' many rows and IncidentNo cannot be unique. VehicleClass, BaseId and ShiftName start
        ' empty and are filled later by AddVehicleAndBaseInfo.
        strSQL = String.Format("CREATE TABLE {0} (IncidentNo LONG, AppliancePosition INTEGER, ResponseCategory TEXT(255), TargetPosition INTEGER, TargetTime DOUBLE, ActualResponse DOUBLE, VehicleId TEXT(255), VehicleClass TEXT(255), BaseId TEXT(255), Assigned DATE, AssignedDate DATE, AssignedTime DATE, AssignedDayOfWeek TEXT(255), ShiftName TEXT(255), TargetType TEXT(20), InAttendance DATE, Disambiguator COUNTER, CONSTRAINT {0}_pkey PRIMARY KEY(Disambiguator) )", tableName)
        If Not ExecuteSql(strSQL, True, 0) Then
            Return False
        End If

        '---index
        strSQL = String.Format("CREATE INDEX idx_{0}_IncidentNo ON {0}(IncidentNo)", tableName)
        ' The index serves the per-incident lookups made by GetInAttendanceDateTime.
        If Not ExecuteSql(strSQL, True, 0) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Pairs an incident type with the category type it belongs to, as loaded by
    ''' LoadIncidentClassMapping.
    ''' </summary>
    Public Structure CategoryMapping
        Public Category As String
        Public IncType As String
        Public Sub New(ByVal Category As String, ByVal IncType As String)
            Me.Category = Category
            Me.IncType = IncType
        End Sub
    End Structure

    ''' <summary>
    ''' Replaces the list's contents with one CategoryMapping per incident type that has a non-null
    ''' category. The shared connection is opened if it is closed and is left open afterwards. On
    ''' error a message is shown, and the list keeps whatever rows were read before the failure.
    ''' </summary>
    Public Sub LoadIncidentClassMapping(ByVal al As ArrayList)
        '---We cannot use the pre-defined ADO Objects as the connection is "ReadOnly"
        Dim strSQL As String = ""
        al.Clear()
        strSQL = "SELECT tblIncidentTypeOriginal.IncidentType, tblIncidentCategories.IncidentCategoryType FROM tblIncidentTypeOriginal INNER JOIN tblIncidentCategories ON tblIncidentTypeOriginal.IncidentCategory = tblIncidentCategories.IncidentCategoryPk"
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If
        Try
            Dim myCmd As OleDbCommand = New OleDbCommand(strSQL, gvAccessCn)
            Dim drInfo As OleDbDataReader = myCmd.ExecuteReader()

            While drInfo.Read()
                If Not IsDBNull(drInfo.Item("IncidentCategoryType")) Then
                    Dim cm As New CategoryMapping(CStr(drInfo.Item("IncidentCategoryType")), CStr(drInfo.Item("IncidentType")))
                    al.Add(cm)
                End If

            End While

            drInfo.Close()
            myCmd.Dispose()
        Catch ex As System.Exception
            MsgBox("Error reading incident categories: " & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Searches the list in order and returns the category of the first mapping whose type matches
    ''' exactly, case included. It returns an empty string when nothing matches or the list is
    ''' empty.
    ''' </summary>
    Public Function GetIncidentCategory(ByVal al As ArrayList, ByVal IncidentType As String) As String
        Dim res As String = ""
        If IsDBNull(IncidentType) Then Return res


        For Each cm As CategoryMapping In al
            If cm.IncType = IncidentType Then
                res = cm.Category
                Exit For
            End If
        Next

        Return res
    End Function


    ''' <summary>
    ''' Inserts one result row and returns ExecuteSql's outcome. An empty Target.Category drops the
    ''' response category, target position, target time and target type, so the row records only the
    ''' actual response. Otherwise the ResponseCategory column takes Target.ResponseCategory, not
    ''' Target.Category.
    ''' </summary>
    Public Function InsertLifeRiskResult(ByVal TableName As String, _
                                ByVal IncidentNo As Long, _
                                ByVal AppliancePosition As Integer, _
                                ByVal Target As ResponseTarget, _
                                ByVal ActualResponse As Double, _
                                ByVal VehicleId As String, _
                                ByVal Assigned As Date, _
                                ByVal AssignedDate As Date, _
                                ByVal AssignedTime As Date, _
                                ByVal AssignedDayOfWeek As String, _
                                ByVal InAttendance As Date) As Boolean

        Dim strSQL As New StringBuilder("INSERT INTO ")

        strSQL.Append(TableName)

        If Target.Category <> "" Then
            strSQL.Append("(IncidentNo, AppliancePosition, ResponseCategory, TargetPosition, TargetTime, TargetType, ActualResponse, VehicleId, Assigned, AssignedDate, AssignedTime, AssignedDayOfWeek, InAttendance) VALUES (")
        Else
            strSQL.Append("(IncidentNo, AppliancePosition, ActualResponse, VehicleId, Assigned, AssignedDate, AssignedTime, AssignedDayOfWeek, InAttendance) VALUES (")
        End If

        ' For incident 42 at position 2, with a relative target of 480 and an actual response of
        ' 512.3456789, the values start 42, 2, 'cat', 2, 480, 'Relative', 512.345679.
        strSQL.Append(CStr(IncidentNo))

        strSQL.Append(", ")
        strSQL.Append(CStr(AppliancePosition))

        strSQL.Append(", ")

        If Target.Category <> "" Then
            strSQL.Append("'")
            ' Single quotes in text values are doubled so they stay inside the SQL literal:
            ' O'Brien becomes 'O''Brien'.
            strSQL.Append(Replace(Target.ResponseCategory, "'", "''"))
            strSQL.Append("', ")
            strSQL.Append(CStr(Target.Position))
            strSQL.Append(", ")
            strSQL.Append(CStr(Target.Target))
            strSQL.Append(", ")
            If Target.IsRelative Then
                strSQL.Append("'Relative'")
            Else : strSQL.Append("'Absolute'")
            End If
            strSQL.Append(", ")
        End If

        ' The response is rounded to 6 decimals before CStr. CStr and the date appends below use
        ' the current culture, so the SQL text depends on it.
        strSQL.Append(CStr(Math.Round(ActualResponse, 6)))

        strSQL.Append(", '")
        strSQL.Append(Replace(VehicleId, "'", "''"))
        strSQL.Append("'")
        strSQL.Append(", '")
        ' Dates are appended as quoted text in the current culture's default format, and Access
        ' parses them from that text.
        strSQL.Append(Assigned)
        strSQL.Append("', '")
        strSQL.Append(AssignedDate)
        strSQL.Append("', '")
        strSQL.Append(AssignedTime)
        strSQL.Append("', '")
        strSQL.Append(Replace(AssignedDayOfWeek, "'", "''"))
        strSQL.Append("' ")

        strSQL.Append(", '")
        strSQL.Append(InAttendance)
        strSQL.Append("' ")

        strSQL.Append(")")

        Return ExecuteSql(strSQL.ToString, True, 0)
    End Function

    ''' <summary>
    ''' Fills VehicleClass and BaseId, plus ShiftName on the second branch, for the results rows
    ''' with one UPDATE joined on VehicleId. The inner joins leave rows with no matching vehicle or
    ''' class unchanged.
    ''' </summary>
    Public Sub AddVehicleAndBaseInfo(ByVal ResultsTable As String)
        'when called we have the following data in the temptable:
        'incidentno, appliancepos, outcometime, responsecat, targettime, vehicleid
        'stnid radid balid baseid oevntid eventcode propertytypecategory (original incident attribute set)
        'assigned assigneddate assignedtime assignedday respcat targettype (additional attributes from vehicledeploymentview)

        '--- vehicle id at the point of attendance needs to be added (for initial implementation - deployed lookup 
        '    assumes vehicle being cross referenced arrived first - i.e. vehicle in attendance will be first on the scene - 
        '    this is not necessarily the case - add vehicleid column to table?) assume not
        '--- add class by looking up vehicleid class lookup value in lookup table
        Dim strSql As New StringBuilder

        ' The branch depends on the global ResultsTableSource. The association path takes the base
        ' from tblApplianceBaseAssociation and the class through tblAppliances.
        If ResultsTableSource = "tblIncidentApplianceAssociation" Then
            'Version 5.0 of API has additional functionality that allows joining on three tables - useful for avoiding the need for intermedite processing
            'as here
            'The implementation in 4.5 is much less convoluted than it was in 4.1 (well, in this function anyway), because SQL in Access
            '4.1 doesn't support joins with more than two tables and in-place subqueries (SELECT statements within the field list, that reference
            'other tables). Therefore you will see a view (tblApplianceBaseAssociation) being used in place of a direct subquery which
            'handles the rule about relocated vehicles being treated as "based" at the location where they were first deployed.

            strSql.Append("UPDATE (tblApplianceBaseAssociation INNER JOIN (")
            strSql.Append(ResultsTable)
            strSql.Append(" INNER JOIN tblAppliances ON ")
            strSql.Append(ResultsTable)
            strSql.Append(".VehicleId = tblAppliances.VehicleId) ON tblApplianceBaseAssociation.VehicleId = ")
            strSql.Append(ResultsTable)
            strSql.Append(".VehicleId) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk")
            strSql.Append(" SET ")
            strSql.Append(ResultsTable)
            strSql.Append(".VehicleClass = [tblVehicleClasses.VehicleClass], ")
            strSql.Append(ResultsTable)
            strSql.Append(".BaseId = [tblApplianceBaseAssociation.BaseId]")
        Else


            ' The alias is the source name with its fifth character replaced by R, because Mid$ is
            ' 1-based: abcdXfgh becomes abcdRfgh. That object must carry VehicleId, VehicleClass,
            ' BaseId and ShiftId.
            Dim vdvAlias As String = ResultsTableSource
            Mid$(vdvAlias, 5, 1) = "R"
            strSql.Append("UPDATE ((")
            strSql.Append(ResultsTable)
            strSql.Append(" INNER JOIN ")
            strSql.Append(vdvAlias)
            strSql.Append(" ON ")
            strSql.Append(ResultsTable)
            strSql.Append(".VehicleId = ")
            strSql.Append(vdvAlias)
            strSql.Append(".VehicleId) INNER JOIN tblVehicleClasses ON ")
            strSql.Append(vdvAlias)
            strSql.Append(".VehicleClass = tblVehicleClasses.VehicleClassPk)")
            ' The LEFT JOIN keeps vehicles with no matching shift, so those rows are still updated
            ' and get a Null ShiftName.
            strSql.Append(" LEFT JOIN tblShiftSystems ON ")
            strSql.Append(vdvAlias)
            strSql.Append(".ShiftId = tblShiftSystems.ShiftId ")
            strSql.Append(" SET ")
            strSql.Append(ResultsTable)
            strSql.Append(".VehicleClass = [tblVehicleClasses.VehicleClass], ")
            strSql.Append(ResultsTable)
            strSql.Append(".BaseId = [")
            strSql.Append(vdvAlias)
            strSql.Append(".BaseId], ")
            strSql.Append(ResultsTable)
            strSql.Append(".ShiftName = [tblShiftSystems].[ShiftName]")
        End If



        ExecuteSql(strSql.ToString, True, 0)
    End Sub

    ''' <summary>
    ''' Returns in InAttendance the arrival time of the appliance at AppliancePosition for the
    ''' incident. The function returns True when that time is later than the default Date value.
    ''' </summary>
    Public Function GetInAttendanceDateTime(ByVal TableName As String, ByVal IncidentNo As Long, ByVal AppliancePosition As Integer, ByRef InAttendance As Date) As Boolean
        InAttendance = Nothing
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        '---Set to maximum inattendance date/time...
        Dim strSql As String = String.Format("SELECT TOP 1 InAttendance FROM ( SELECT TOP {2}  InAttendance FROM {0} WHERE IncidentNo={1} ORDER BY InAttendance ASC ) ORDER BY InAttendance DESC", TableName, IncidentNo, AppliancePosition)

        ' The inner query keeps the first AppliancePosition arrivals in time order, and the outer
        ' query takes the latest of those, which is the Nth arrival. With arrivals 10:02, 10:05
        ' and 10:09 and position 2, the result is 10:05. With only the first two arrivals and
        ' position 3, the result is the last one, 10:05.
        Dim myCmd As OleDbCommand = New OleDbCommand(strSql, gvAccessCn)

        InAttendance = CDate(myCmd.ExecuteScalar())

        myCmd.Dispose()
        Return InAttendance > Nothing

    End Function

#End Region

    ''' <summary>
    ''' Keeps number/text pairs in insertion order, never stores the same pair twice, and looks up
    ''' text by number.
    ''' </summary>
    Public Class listOfNumberedItems

        Private Class numberedItem
            Private _number As Integer = Nothing
            Private _text As String = ""

            Public Sub New(ByVal number As Integer, ByVal text As String)
                _number = number
                _text = text
            End Sub
            Public Property Text() As String
                Get
                    Return _text
                End Get
                Set(ByVal value As String)
                    _text = value
                End Set
            End Property
            Public Property number() As Integer
                Get
                    Return _number
                End Get
                Set(ByVal value As Integer)
                    _number = value
                End Set
            End Property
        End Class


        Private _items As New System.Collections.Generic.List(Of numberedItem)


        ''' <summary>
        ''' Returns the index of the first matching item, or -1. The values -1 and an empty string
        ''' mean "not given": text alone matches on text, number alone on number, and both on the
        ''' pair. With neither given it returns -1 without searching.
        ''' </summary>
        Private Function _itemInList(Optional ByVal number As Integer = -1, Optional ByVal text As String = "") As Integer
            If number = -1 And text = "" Then
                Return -1
            End If

            Dim currentpos As Integer = 0
            For Each ni As numberedItem In _items
                If number = -1 AndAlso text = ni.Text Then
                    Return currentpos
                ElseIf text = "" AndAlso number = ni.number Then
                    Return currentpos
                ElseIf number = ni.number And text = ni.Text Then
                    Return currentpos
                End If
                currentpos += 1
            Next
            Return -1

        End Function

        ''' <summary>
        ''' Only the exact pair is checked for duplicates: adding (3, "B") after (3, "A") stores
        ''' both, and TextForNumber(3) then returns "A". With number -1 only the text is compared,
        ''' so (-1, "A") is skipped when any item has the text "A".
        ''' </summary>
        Public Sub AddItem(ByVal number As Integer, ByVal text As String)
            If _itemInList(number, text) = -1 Then
                Dim ni As New numberedItem(number, text)
                _items.Add(ni)
            End If

        End Sub

        Public Sub Clear()
            _items.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the text of the first item with this number, or an empty string when there is
        ''' none. Passing -1 always gives an empty string, since the search then has nothing to
        ''' match on.
        ''' </summary>
        Public Function TextForNumber(ByVal number As Integer) As String
            Dim pos As Integer = _itemInList(number)
            If pos >= 0 Then Return _items(pos).Text
            Return ""
        End Function

    End Class

    ''' <summary>
    ''' In this module only Batch is tested: it makes the Excel export delete an existing target
    ''' file before saving.
    ''' </summary>
    Public Enum RunMode As Integer
        User = 0
        Batch = 1
        BatchSetup = 2
        BatchEdit = 3
    End Enum

End Module
