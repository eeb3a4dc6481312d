' Builds Excel reports that compare a base case with scenarios, using data already stored in
' SQLite comparison tables. The attendance comparison routine merges the target categories of
' every scenario into one list. It then writes a title sheet and a "Brigade" sheet through header,
' body and border helpers, saves the workbook and shuts Excel down. The unit-usage routine fills a
' given worksheet with an hour-by-station grid of scenario-minus-base differences, then per-hour
' totals, per-station maxima and a colour key. The query helpers reuse one SQLiteCommand by
' overwriting its CommandText, and each closes its reader before returning, so calls must run one
' after another.
Imports System.Data.SQLite
Imports Microsoft.Office.Interop

Partial Public Class wmWorkbook
#Region "Private methods"

    ''' <summary>
    ''' Scenario ids are taken as 1 to scenarios.Count, while the unit helpers below use workBookId
    ''' 0 for the base case. Every scenario's categories are added to coalescedScenarioAttTargets,
    ''' so the sheet body works from one merged list rather than one list per scenario.
    ''' </summary>
    Private Sub _compareAttendanceTargetsCoalesced(sqlCommand As SQLiteCommand, scenarios As List(Of wmWorkbook), outputFile As String)
        'diff the attendance targets included in the workloads

        'get the target categories for each scenario
        'and coalesce them into a single list

        Dim coalescedScenarioAttTargets As List(Of attendanceTarget) = New List(Of attendanceTarget)

        Dim scenarioCount As Integer = scenarios.Count
        For sid As Integer = 1 To scenarioCount
            'get the target categories and add them to the list
            _addTargetCategoriesToList(sqlCommand, "tblCompAttCoalesced", sid, _
                                       coalescedScenarioAttTargets, _baseCaseAttendanceTargets)
        Next

        Dim myAppDefinition As Excel.Application
        ' Starts a separate late-bound Excel instance, which the end of this method closes, quits
        ' and releases.
        Dim oXL As Excel.Application = CreateObject("Excel.Application")
        Dim oWb As Excel.Workbook = oXL.Workbooks.Add
        Dim ownersWs, scenarioWs As Excel.Worksheet
        ' Adding with no arguments puts the title sheet before the active sheet; the scenario
        ' sheet is then added after it.
        ownersWs = oWb.Worksheets.Add()
        WriteCompareTitlePage(ownersWs, scenarios)

        'scenario worksheet
        scenarioWs = oWb.Worksheets.Add(, ownersWs)
        'define custom styles
        Dim stShade As Excel.Style = oWb.Styles.Add("shadedCell")
        ' The "shadedCell" style is registered on this workbook and later assigned by name in
        ' _compareUus and _addUuStationKey, so it exists only in workbooks that ran this line.
        stShade.Interior.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.LightGray)

        ' The same counter is passed to each writer in turn. Its value after the body, minus one,
        ' is used as the last row when the borders are drawn.
        Dim scenarioRowCount As Integer = 1
        scenarioWs.Name = "Brigade"
        _writeCompareAttendanceMainHeader(scenarioWs, scenarios, scenarioRowCount, False, True)
        _writeCompareAttendanceColumnTitles(scenarioWs, scenarios.Count, scenarioRowCount, False, True)
        _compareAttendanceTargetsCoalesced_1(sqlCommand, scenarioWs, scenarioRowCount, _baseCaseAttendanceTargets, _
                                  coalescedScenarioAttTargets, scenarios.Count)
        _writeCompareAttendanceBorders(scenarioWs, scenarios.Count, 1, scenarioRowCount - 1, False, True)
        scenarioWs.Columns.AutoFit()


        'activate the second sheet in the workbook
        oWb.Worksheets(2).activate
        'delete any unwanted sheets
        DeleteUnwantedSheets(oWb)
        'save and close the file
        'Test output format based on extension 
        'If xlsx then create a newer format file, otherwise an Excel 5 format file
        If (outputFile.EndsWith(".xlsx")) Then
            ' EndsWith here is case-sensitive, so "out.xlsx" is saved as Open XML while "out.XLSX"
            ' or "out.xls" falls to the Excel 5 branch.
            oWb.SaveAs(outputFile, Excel.XlFileFormat.xlOpenXMLWorkbook)
        Else
            oWb.SaveAs(outputFile, Excel.XlFileFormat.xlExcel5, Type.Missing, Type.Missing, Type.Missing, Type.Missing, _
                                            Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, _
                                            Type.Missing)
        End If
        ' Closing the workbook, quitting Excel, releasing the COM object and then collecting twice
        ' with a finalizer wait in between lets the runtime wrappers for the workbook and sheets
        ' be released. Without this the Excel process can stay alive after the method returns.
        oWb.Close()
        oWb = Nothing
        oXL.Quit()
        If System.Runtime.InteropServices.Marshal.IsComObject(oXL) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oXL)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Lays out column 1 for hours, then one column per station, base stations first, then a gap
    ''' column and three total columns. For example, with 3 base stations and 2 others, the stations
    ''' fill columns 2 to 6 and a double line sits on the left of column 5. Column 7 stays empty and
    ''' the totals go in columns 8, 9 and 10. Cell values are scenarioId minus base case (workBookId
    ''' 0) for the day given by dayIndex.
    ''' </summary>
    Private Sub _compareUus(ByVal sqlCommand As SQLiteCommand, ByVal xlws As Excel.Worksheet, _
                            ByVal baseStations As List(Of String), _
                            ByVal otherStations As List(Of String), _
                            ByVal scenarioId As Integer, ByVal dayIndex As Integer)
        'find the number of rows and columns in the sheet
        Dim allStations As List(Of String) = New List(Of String)
        allStations.AddRange(baseStations)
        allStations.AddRange(otherStations)
        Dim rowCount As Integer = -1
        Dim colCount As Integer = -1

        ' Row 1 holds the station-name row when that option is on; otherwise the id header starts
        ' on row 1.
        rowCount = 1
        colCount = 2

        'if output stations is enabled then populate row 1 with station names
        If ExcelFormatting.OutputStationNames = True Then
            For Each stationId As String In allStations
                Dim stName As String = ""

                ' Looks the display name up by BaseId; when no record matches, the cell is written
                ' as an empty string.
                Dim stRecords As List(Of String) = readSingleRecordFromDatabase("tblBases", "BaseName", _
                                                                         String.Format("BaseId='{0}'", stationId.Replace("'", "''")), True)
                If stRecords.Count > 0 Then
                    stName = stRecords.Item(0)
                End If


                xlws.Cells(rowCount, colCount) = stName
                xlws.Cells(rowCount, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                xlws.Cells(rowCount, colCount).orientation = Excel.XlOrientation.xlUpward
                ' Column baseStations.Count + 2 is the first station not in the base list. When
                ' otherStations is empty, no station column reaches that index, so no double line
                ' is drawn.
                If (colCount = baseStations.Count() + 2) Then
                    xlws.Range(Globals.ExcelColRef(colCount) + rowCount.ToString()).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                End If
                colCount = colCount + 1
            Next
            rowCount = rowCount + 1
        End If

        'Output hour number column plus one column per station
        xlws.Cells(rowCount, 1) = "Hour"
        colCount = 2
        For Each stationId As String In allStations
            xlws.Cells(rowCount, colCount) = stationId
            xlws.Cells(rowCount, colCount).interior.colorindex = ExcelFormatting.ChartColourIndexHeading

            If (ExcelFormatting.RotateStationIds) Then
                xlws.Cells(rowCount, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                xlws.Cells(rowCount, colCount).orientation = Excel.XlOrientation.xlUpward
            Else
                xlws.Cells(rowCount, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
            End If

            If (colCount = baseStations.Count() + 2) Then
                xlws.Range(Globals.ExcelColRef(colCount) + rowCount.ToString()).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
            End If
            colCount = colCount + 1
        Next

        'offset by one additional column
        colCount = colCount + 1
        xlws.Cells(rowCount, colCount) = "Base Units"
        colCount = colCount + 1
        xlws.Cells(rowCount, colCount) = "Scenario Units"
        colCount = colCount + 1
        xlws.Cells(rowCount, colCount) = "∆ Units"

        rowCount = rowCount + 1

        ' One row per hour, 0 to 23, directly under the header row.
        For hour As Integer = 0 To 23
            'output the hour range
            For col As Integer = 0 To allStations.Count()
                ' col 0 maps to column 1, the hour. Each later col k maps to column k+1 and to
                ' station k-1, so the loop runs one step past the last station index.
                colCount = col + 1
                If (colCount = 1) Then
                    xlws.Cells(rowCount, colCount) = hour
                Else
                    'get the number of units used in this hour and day by the base case and the scenario
                    Dim baseCaseUus As Integer = _getUustationValFromDb(sqlCommand, 0, _
                                                        dayIndex, allStations.Item(col - 1), hour)
                    Dim scenarioUus As Integer = _getUustationValFromDb(sqlCommand, scenarioId, _
                                                         dayIndex, allStations.Item(col - 1), hour)
                    ' A -2 from either side comes from the value helper's failure default and is
                    ' shown as a black cell with no number.
                    If (baseCaseUus = -2 Or scenarioUus = -2) Then
                        'at least one of the BCs is disabled then fill the cell with black and don't display a number.
                        xlws.Cells(rowCount, colCount).Style = "blackCell"
                    ElseIf (baseCaseUus = 0 And scenarioUus = 0) Then
                        xlws.Cells(rowCount, colCount).Style = "shadedCell"
                    Else
                        Dim cellDifference As Integer = scenarioUus - baseCaseUus
                        If (cellDifference <> 0) Then
                            xlws.Cells(rowCount, colCount).value = cellDifference
                            If (cellDifference > 0) Then
                                xlws.Range(xlws.Cells(rowCount, colCount), xlws.Cells(rowCount, colCount)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
                            Else
                                xlws.Range(xlws.Cells(rowCount, colCount), xlws.Cells(rowCount, colCount)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)

                            End If
                        End If
                    End If
                End If

                ' Re-applies the divider on every hour row, so the double line runs down the whole
                ' table.
                If (colCount = baseStations.Count() + 2) Then
                    xlws.Range(Globals.ExcelColRef(colCount) + rowCount.ToString()).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                End If
            Next

            'output the totals
            Dim baseCaseTotal As Integer = _getUustationRowTotal(sqlCommand, 0, dayIndex, hour)
            ' These totals sum every station row stored for that day and hour in tblCompUus, not
            ' only the stations listed in this sheet. A failed read leaves -2, which is written as
            ' is and used in the difference.
            Dim scenarioTotal As Integer = _getUustationRowTotal(sqlCommand, scenarioId, dayIndex, hour)
            Dim difference As Integer = scenarioTotal - baseCaseTotal
            ' After the station loop colCount is allStations.Count + 1, so adding 2 skips the gap
            ' column and lands on "Base Units", matching the header.
            colCount = colCount + 2
            xlws.Cells(rowCount, colCount).value = baseCaseTotal
            colCount = colCount + 1
            xlws.Cells(rowCount, colCount).value = scenarioTotal
            colCount = colCount + 1
            xlws.Cells(rowCount, colCount).value = difference
            If (difference > 0) Then
                xlws.Range(xlws.Cells(rowCount, colCount), xlws.Cells(rowCount, colCount)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
            ElseIf difference < 0 Then
                xlws.Range(xlws.Cells(rowCount, colCount), xlws.Cells(rowCount, colCount)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
            End If

            rowCount = rowCount + 1
        Next

        'output the Maxima
        rowCount = rowCount + 1
        ' The maxima block starts after one blank row, with a "Max" label row and then Base, Scen
        ' and difference rows.
        xlws.Cells(rowCount, 1) = "Max"
        rowCount = rowCount + 1
        xlws.Cells(rowCount, 1) = "Base"
        xlws.Cells(rowCount + 1, 1) = "Scen"
        ' Labels the difference row in the maxima block.
        xlws.Cells(rowCount + 2, 1) = ChrW(8710).ToString()
        For col As Integer = 0 To allStations.Count() - 1
            colCount = col + 2
            'for each station find the maximum value across rows, also take into account disabled base cases
            Dim baseCaseMax As Integer = _getUustationColumnMax(sqlCommand, 0, dayIndex, allStations.Item(col))
            ' A station with no stored rows gets -2 here and is shown as "-". The hourly grid
            ' shows the same station as 0, because the value helper returns 0 when no row matches.
            Dim scenarioMax As Integer = _getUustationColumnMax(sqlCommand, scenarioId, dayIndex, allStations.Item(col))
            Dim difference As Integer = scenarioMax - baseCaseMax
            Dim diffApplicable As Boolean = True
            ' The difference is written only when both maxima are real values; a "-" on either
            ' side also puts "-" in the difference row.
            If baseCaseMax <> -2 Then
                xlws.Cells(rowCount, colCount).value = baseCaseMax

            Else
                xlws.Cells(rowCount, colCount).value = "-"
                xlws.Cells(rowCount, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                diffApplicable = False

            End If
            If scenarioMax <> -2 Then
                xlws.Cells(rowCount + 1, colCount).value = scenarioMax
            Else
                xlws.Cells(rowCount + 1, colCount).value = "-"
                xlws.Cells(rowCount + 1, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                diffApplicable = False
            End If
            If diffApplicable Then
                xlws.Cells(rowCount + 2, colCount).value = difference
                If difference > 0 Then
                    xlws.Range(xlws.Cells(rowCount + 2, colCount), xlws.Cells(rowCount + 2, colCount)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
                ElseIf difference < 0 Then
                    xlws.Range(xlws.Cells(rowCount + 2, colCount), xlws.Cells(rowCount + 2, colCount)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
                End If
            Else
                xlws.Cells(rowCount + 2, colCount).value = "-"
                xlws.Cells(rowCount + 2, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            End If

            If colCount = baseStations.Count() + 2 Then
                ' The divider spans all three maxima rows at once.
                xlws.Range(xlws.Cells(rowCount, colCount), xlws.Cells(rowCount + 2, colCount)).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
            End If
        Next
        ' rowCount still points at the Base row, so adding 2 moves it to the difference row. The
        ' second add leaves one blank row before the key.
        rowCount = rowCount + 2
        xlws.Columns.AutoFit()
        rowCount = rowCount + 2
        'for scenarios add a key to the excel sheets to explain the colours and double lines
        _addUuStationKey(xlws, rowCount, otherStations.Count > 0)
    End Sub

    ''' <summary>
    ''' explains the meaning of the different coloured cells and the double line
    ''' </summary>
    ''' <param name="xlws">The worksheet on which the table should be populated</param>
    ''' <param name="keyRow">The first row to populate with the key</param>
    ''' <param name="doubleBarExplanation">Is a double bar used in the Excel file?</param>
    Private Sub _addUuStationKey(ByVal xlws As Excel.Worksheet, ByVal keyRow As Integer, ByVal doubleBarExplanation As Boolean)
        ' "Key" goes in column 2. Sample cells start two rows lower in column 2, with their
        ' meanings in column 3.
        Dim currentRow As Integer = keyRow
        xlws.Cells(currentRow, 2).value = "Key"

        'underline "Key" text
        xlws.Range(Globals.ExcelColRef(2) + currentRow.ToString()).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous

        currentRow = currentRow + 2
        'output the "shaded cell" and explain that there were no units used
        xlws.Cells(currentRow, 2).Style = "shadedCell"
        ' An empty sample cell stands for equal usage, matching the empty grid cells written when
        ' the difference is 0.
        xlws.Cells(currentRow + 1, 2).value = ""
        
        xlws.Cells(currentRow + 2, 2).value = "1"
        xlws.Range(xlws.Cells(currentRow + 2, 2), xlws.Cells(currentRow + 2, 2)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)

        xlws.Cells(currentRow + 3, 2).value = "-1"
        xlws.Range(xlws.Cells(currentRow + 3, 2), xlws.Cells(currentRow + 3, 2)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
        ' Draws a box around the four sample cells so the empty one is still visible.
        xlws.Range(xlws.Cells(currentRow, 2), xlws.Cells(currentRow + 3, 2)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
        xlws.Cells(currentRow, 3).value = "Neither the Base nor the Scenario used any units"


        xlws.Cells(currentRow + 1, 3).value = "Same number of units used in Base and Scenario"
        xlws.Cells(currentRow + 2, 3).value = "Red - Scenario used more units than Base"
        xlws.Cells(currentRow + 3, 3).value = "Green - Scenario used Less units than Base"

        If (doubleBarExplanation) Then
            'current row is currently third line, increment to 8th line
            currentRow = currentRow + 5
            ' A double right edge on two rows of column 2 copies the divider used between base and
            ' other stations. It sits at keyRow + 7 and + 8, with the explanation split over those
            ' rows in column 3.
            xlws.Range(xlws.Cells(currentRow, 2), xlws.Cells(currentRow + 1, 2)).Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            xlws.Cells(currentRow, 3).value = "Stations to the right of the double line"
            xlws.Cells(currentRow + 1, 3).value = "do not appear in the Base case"
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored hourValue for one station, hour and day of a workbook id. It returns 0
    ''' when no row matches and keeps -2 if the query or read throws, which _compareUus treats as a
    ''' disabled cell. When several rows match, only the first is read.
    ''' </summary>
    Private Function _getUustationValFromDb(ByVal sqlCommand As SQLiteCommand, ByVal workBookId As Integer, ByVal dayIndex As Integer, _
                                        ByVal stationName As String, ByVal hourNumber As Integer) As Integer
        _getUustationValFromDb = -2
        Dim sqlReader As SQLiteDataReader = Nothing
        Try

            sqlCommand.CommandText = String.Format("SELECT hourValue FROM tblCompUus WHERE workBookId={0} AND dayName='{1}' " + _
                                                   "AND stationName='{2}' AND hourNumber={3}", _
                                                    workBookId, _daySheetName(dayIndex), stationName.Replace("'", "''"), hourNumber)
            sqlReader = sqlCommand.ExecuteReader()
            If sqlReader.HasRows = True Then
                sqlReader.Read()
                _getUustationValFromDb = sqlReader.GetInt32(0)
            Else
                'there are no uus for a given station
                _getUustationValFromDb = 0
            End If

        Catch ex As Exception
        End Try

        ' Closes the reader so the shared command can run the next query.
        If Not (IsNothing(sqlReader)) Then
            If sqlReader.IsClosed = False Then sqlReader.Close()
        End If
    End Function

    ''' <summary>
    ''' Sums hourValue across all stations for one hour. With no matching rows SUM is NULL, GetInt32
    ''' throws, and the -2 default is returned.
    ''' </summary>
    Private Function _getUustationRowTotal(ByVal sqlCommand As SQLiteCommand, ByVal workBookId As Integer, ByVal dayIndex As Integer, _
                    ByVal hourNumber As Integer) As Integer
        _getUustationRowTotal = -2
        Dim sqlReader As SQLiteDataReader = Nothing
        Try

            sqlCommand.CommandText = String.Format("SELECT SUM(hourValue) FROM tblCompUus WHERE workBookId={0} AND dayName='{1}' " + _
                                                   "AND hourNumber={2}", _
                                                   workBookId, _daySheetName(dayIndex), hourNumber)
            sqlReader = sqlCommand.ExecuteReader()
            sqlReader.Read()
            _getUustationRowTotal = sqlReader.GetInt32(0)
        Catch ex As Exception
        End Try

        If Not (IsNothing(sqlReader)) Then
            If sqlReader.IsClosed = False Then sqlReader.Close()
        End If
    End Function

    ''' <summary>
    ''' Returns the highest hourValue for one station across all hours of the day. A NULL MAX,
    ''' meaning no matching rows, or an exception leaves -2.
    ''' </summary>
    Private Function _getUustationColumnMax(ByVal sqlCommand As SQLiteCommand, ByVal workBookId As Integer, ByVal dayIndex As Integer, _
                ByVal stationName As String) As Integer
        _getUustationColumnMax = -2
        Dim sqlReader As SQLiteDataReader = Nothing
        Try

            sqlCommand.CommandText = String.Format("SELECT MAX(hourValue) FROM tblCompUus WHERE workBookId={0} AND dayName='{1}' " + _
                                                  "AND stationName='{2}'", _
                                                  workBookId, _daySheetName(dayIndex), stationName.Replace("'", "''"))
            sqlReader = sqlCommand.ExecuteReader()
            sqlReader.Read()
            If Not sqlReader.IsDBNull(0) Then _getUustationColumnMax = sqlReader.GetInt32(0)

        Catch ex As Exception
        End Try

        If Not (IsNothing(sqlReader)) Then
            If sqlReader.IsClosed = False Then sqlReader.Close()
        End If

    End Function

    ''' <summary>
    ''' Counts tblCompAtt rows whose ScopeType is APPLIANCE and whose Scope equals the given value,
    ''' with quotes doubled. COUNT never yields NULL, so 0 remains only when the query fails.
    ''' </summary>
    Private Function _getCompattScopeCount(ByVal sqlCommand As SQLiteCommand, ByVal scope As String) As Integer
        'Rowcount for average table needs to be increased for each appliance in -Vehicle worload
        _getCompattScopeCount = 0

        Dim sqlReader As SQLiteDataReader = Nothing
        Try
            sqlCommand.CommandText = String.Format("SELECT COUNT(*) FROM tblCompAtt WHERE ScopeType='{0}' AND Scope='{1}'", _
                                                   "APPLIANCE", scope.Replace("'", "''"))
            sqlReader = sqlCommand.ExecuteReader()
            sqlReader.Read()
            If Not sqlReader.IsDBNull(0) Then _getCompattScopeCount = sqlReader.GetInt32(0)
        Catch ex As Exception
        End Try

        If Not (IsNothing(sqlReader)) Then
            If sqlReader.IsClosed = False Then sqlReader.Close()
        End If
    End Function
#End Region

End Class
