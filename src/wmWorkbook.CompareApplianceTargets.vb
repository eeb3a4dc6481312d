' Writes one scope's block of a scenario comparison sheet in Excel: one row per attendance target,
' then "All targets", "No target" and "Total" rows, each with a base group of columns (scenario 0)
' followed by a wider group for every further scenario. Target rows take their figures from
' _getCompattRecord, falling back to _getCompattAltertiveRecord for non-base scenarios. Summary
' rows are built from Excel formulas over the rows written above them. Base values are held in
' locals across the scenario loop so that each later scenario can be coloured red or green against
' them. xlRow is advanced by reference past the block and a blank row, and then tblCompAtt rows
' for each recorded scenario/scope item are deleted through the same shared SQLiteCommand.
Imports Microsoft.Office.Interop
Imports System.Data.SQLite
Imports Talbenor.Common.GisCom
Imports Talbenor.SIS
Imports Talbenor.SIS.GisLink.Library
Imports System.Text
Imports Talbenor.Common.Exceptions
Imports System.Drawing

Partial Public Class wmWorkbook

#Region " Private Methods "

    ''' <summary>
    ''' xlRow is ByRef so the caller continues below this block. Scenarios run from 0 (the base) to
    ''' numScenarios inclusive. extraApplianceScopeColumn adds one column to each non-base group
    ''' showing the scope its figures came from.
    ''' </summary>
    Private Sub _compareAttendanceTargets_Appliances(ByVal sqlCommand As SQLiteCommand, ByVal xlws As Excel.Worksheet, ByRef xlRow As Integer, _
                                                     ByVal scopeType As String, _
                                                     ByVal baseTargets As List(Of attendanceTarget), ByVal otherTargets As List(Of attendanceTarget), _
                                                     ByVal numScenarios As Integer, ByVal scope As String, _
                                                     Optional ByVal extraApplianceScopeColumn As Boolean = False)

        ' This is the width of each non-base scenario group: value, count, variance, second count,
        ' variance, attainment, variance, efficiency and variance make nine columns, or ten with
        ' the scope column. The base group fills columns 4 to 8 with no variance columns, so the
        ' first scenario group starts at column 9.
        Dim wsColBase As Integer = 9
        If extraApplianceScopeColumn Then
            wsColBase += 1
        End If

        ' Collects the scenario/scope items read while rows are built; they drive the tblCompAtt
        ' deletes once every target row has been written.
        Dim existingWorkbookItems As New List(Of processedItem)

        ' Base targets come first and the other targets follow, which fixes the row order on the
        ' sheet.
        Dim tgts As New List(Of attendanceTarget)
        tgts.AddRange(baseTargets)
        If otherTargets.Count > 0 Then
            tgts.AddRange(otherTargets)
        End If

        ' The walk goes backwards so that a removal does not shift entries still to be visited.
        ' Incoming "Total" and "No target" entries (any case) are dropped so that these summary
        ' rows come only from the three appended below.
        For i As Integer = tgts.Count - 1 To 0 Step -1
            If tgts(i).Name.ToUpper = "TOTAL" Or tgts(i).Name.ToUpper = "NO TARGET" Then
                tgts.Remove(tgts(i))
            End If
        Next
        'Add items for all targets, no target and the total
        tgts.Add(New attendanceTarget("All targets", -1))
        ' The order matters. "All targets" sums every row from allStartRow up to its own row, so
        ' it covers only the real targets. "No target" follows it, and "Total" sums the two rows
        ' directly above it. Position -1 keeps column 3 blank for all three.
        tgts.Add(New attendanceTarget("No target", -1))
        tgts.Add(New attendanceTarget("Total", -1))

        ' First sheet row of this block; the "All targets" formulas span from here to the row
        ' above them.
        Dim allStartRow As Integer = xlRow

        For Each tgt As attendanceTarget In tgts

            Dim isOverall As Boolean = False
            ' An "Overall" target gets no row at all unless scopeType is "APPLIANCE".
            If tgt.Name.ToUpper = "OVERALL" And scopeType.ToUpper <> "APPLIANCE" Then
                isOverall = True
            End If
            If Not isOverall Then

                ' This is called with the same arguments for every target. A zero count writes no
                ' row and leaves xlRow unchanged. The "Total" formulas assume that the "All
                ' targets" and "No target" rows sit directly above.
                Dim scopeCount As Integer = _getCompattScopeCount(sqlCommand, scope)
                If scopeCount > 0 Then
                    If Not String.IsNullOrWhiteSpace(scope) Then _
                        xlws.Cells(xlRow, 1) = scope
                    xlws.Cells(xlRow, 2) = tgt.Name
                    If tgt.Position > 0 Then xlws.Cells(xlRow, 3) = tgt.Position
                    ' val, intval, intval2, ratio, oddHold and oddIsHours hold the base scenario's
                    ' results. They are declared outside the scenario loop so that later
                    ' iterations can compare against them; -1 and -999 mean no value.
                    Dim val As Double = -1
                    Dim intval As Integer = -1
                    Dim intval2 As Integer = -1
                    Dim ratio As Double = -1

                    Dim oddHold As Double = -999
                    Dim oddIsHours As Boolean = False

                    ' iSc = 0 is the base scenario. isEvenColumn shades groups 0, 2, 4 and so on,
                    ' alternating the groups visually.
                    For iSc As Integer = 0 To numScenarios
                        Dim isEvenColumn As Boolean = iSc Mod 2 = 0
                        ' Per-scenario values are reset on each pass. val3, intval5, intval6,
                        ' calculated2, calcHold and cellText are passed to the record readers
                        ' below, and the code after reads them as the record's fields; any left
                        ' unset keeps these defaults.
                        Dim val2 As Double = -1
                        Dim intval3 As Integer = -1
                        Dim intval4 As Integer = -1
                        Dim ratio2 As Double = -1
                        Dim cellText As String = ""

                        Dim val3 As Double = -1
                        Dim intval5 As Integer = -1
                        Dim intval6 As Integer = -1
                        Dim calculated2 As Boolean = False
                        Dim calcHold As Double = -999

                        ' The "Total" and "All targets" rows read nothing from the database. They
                        ' keep the defaults and get formulas or copied values instead.
                        If Not tgt.Name.ToUpper = "TOTAL" And Not tgt.Name.ToUpper = "ALL TARGETS" Then
                            Dim curApplianceItem As New processedItem(iSc, scope, "APPLIANCE")
                            If Not existingWorkbookItems.Contains(curApplianceItem) Then
                                existingWorkbookItems.Add(curApplianceItem)
                            End If
                            ' Reads this target's record for scenario iSc in the given scope.
                            _getCompattRecord(sqlCommand, tgt, iSc, scopeType, scope, cellText, val3, intval5, intval6, calculated2, calcHold)
                            ' The fallback applies only to non-base scenarios with no record text.
                            ' When it returns text, that scope is recorded too, so its tblCompAtt
                            ' rows are deleted at the end.
                            If cellText = "" And iSc <> 0 Then
                                _getCompattAltertiveRecord(sqlCommand, tgt, iSc, scopeType, scope, cellText, val3, intval5, intval6, calculated2, calcHold)
                                If Not String.IsNullOrWhiteSpace(cellText) Then
                                    Dim altApplianceItem As New processedItem(iSc, cellText, "APPLIANCE")
                                    If Not existingWorkbookItems.Contains(altApplianceItem) Then
                                        existingWorkbookItems.Add(altApplianceItem)
                                    End If
                                End If
                            End If
                        End If

                        'Appliance
                        Dim colCount As Integer = 4
                        ' The base group starts at column 4. For example, without the extra column
                        ' iSc = 3 gives 9 + 2 * 9 = 27; with it, iSc = 3 gives 9 + 2 * 10 = 29.
                        If iSc > 0 Then colCount = 9 + ((iSc - 1) * wsColBase)
                        If extraApplianceScopeColumn Then
                            If iSc > 0 Then
                                ' Shows the scope that supplied the record, or blank when nothing
                                ' was found.
                                xlws.Cells(xlRow, colCount) = cellText
                                If tgt.Name.ToUpper = "TOTAL" Or tgt.Name.ToUpper = "ALL TARGETS" Then
                                    ' Summary rows copy the scope text from the row above, and
                                    ' cellText is reloaded from it so that the colour test below
                                    ' uses the copied value.
                                    xlws.Cells(xlRow, colCount) = xlws.Cells(xlRow - 1, colCount)
                                    cellText = xlws.Cells(xlRow - 1, colCount).value
                                End If
                                If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                                ' Dark blue marks figures that came from a scope other than this
                                ' block's own, as when the alternative record was used.
                                If cellText <> scope Then
                                    xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.DarkBlue)
                                End If
                                colCount += 1
                            End If
                        End If
                        ' Each cell is cleared first, so a branch that writes nothing leaves it
                        ' empty.
                        xlws.Cells(xlRow, colCount) = ""
                        If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"

                        ' -1 means no value. When calculated2 is set the value is written as text
                        ' with an "R" prefix, so it is right-aligned explicitly to sit like a
                        ' number.
                        If val3 > -1 Then
                            If tgt.Name.ToUpper = "TOTAL" Or tgt.Name.ToUpper = "ALL TARGETS" Then
                                xlws.Cells(xlRow, colCount) = xlws.Cells(xlRow - 1, colCount)
                            Else
                                If calculated2 Then
                                    xlws.Cells(xlRow, colCount) = "R" & val3
                                    xlws.Cells(xlRow, colCount).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                                Else
                                    xlws.Cells(xlRow, colCount) = val3
                                End If
                            End If
                            ' The base pass stores the value and its "R" flag for comparison by
                            ' later scenarios.
                            If iSc = 0 Then
                                val = val3
                                oddIsHours = calculated2
                            Else
                                val2 = val3
                                'VARIANCE hours * minutes
                                If val > -1 And ((val <> val2) Or (oddIsHours <> calculated2)) Then
                                    xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)
                                End If
                            End If
                        End If
                        colCount += 1

                        xlws.Cells(xlRow, colCount) = ""
                        If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"

                        ' First count column. "Total" sums the two rows above it; for example,
                        ' with targets on rows 10 and 11, "All targets" on row 12 sums rows 10 to
                        ' 11, "No target" sits on row 13, and "Total" on row 14 sums rows 12 to
                        ' 13.
                        If tgt.Name.ToUpper = "TOTAL" Then
                            xlws.Range(Globals.ExcelColRef(colCount) & xlRow.ToString).Formula = _
                                String.Format("=Sum({0}{1}:{0}{2})", Globals.ExcelColRef(colCount), xlRow - 2, xlRow - 1)
                            xlws.Range(Globals.ExcelColRef(colCount) & xlRow.ToString).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                Excel.XlLineStyle.xlContinuous

                            If iSc = 0 Then
                                ' On the base pass the summary row takes column 1 from the row
                                ' above, repeating the scope label.
                                xlws.Cells(xlRow, 1) = xlws.Cells(xlRow - 1, 1)
                            End If

                        ElseIf tgt.Name.ToUpper = "ALL TARGETS" Then
                            xlws.Range(Globals.ExcelColRef(colCount) & xlRow.ToString).Formula = _
                                String.Format("=Sum({0}{1}:{0}{2})", Globals.ExcelColRef(colCount), allStartRow, xlRow - 1)
                            xlws.Range(Globals.ExcelColRef(colCount) & xlRow.ToString).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                Excel.XlLineStyle.xlContinuous

                            If iSc = 0 Then
                                xlws.Cells(xlRow, 1) = xlws.Cells(xlRow - 1, 1)
                            End If

                        Else
                            ' A count of -1 leaves the cell blank. The base count goes to intval
                            ' and a scenario count to intval3 for the variance column.
                            If intval5 <> -1 Then
                                xlws.Cells(xlRow, colCount) = intval5
                                If iSc = 0 Then
                                    intval = intval5
                                Else
                                    intval3 = intval5
                                End If
                            End If
                        End If
                        colCount += 1

                        'Variance
                        If iSc > 0 Then
                            ' Variance columns exist only in non-base groups.
                            xlws.Cells(xlRow, colCount) = ""
                            If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                            If tgt.Name.ToUpper = "TOTAL" Then
                                _sumAndColour(xlws, xlRow - 2, xlRow, colCount, True)
                            ElseIf tgt.Name.ToUpper = "ALL TARGETS" Then
                                _sumAndColour(xlws, allStartRow, xlRow, colCount, True)
                            Else
                                ' Scenario minus base: a higher count is red and a lower one
                                ' green. For example, base 40 and scenario 46 shows 6 in red.
                                If intval3 <> -1 Then
                                    If intval > -1 Then
                                        xlws.Cells(xlRow, colCount) = intval3 - intval
                                        If intval3 > intval Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)
                                        If intval3 < intval Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                    End If
                                End If
                            End If
                            colCount += 1
                        End If

                        xlws.Cells(xlRow, colCount) = ""
                        If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                        ' Second count column. The "Total" row leaves it blank because its formula
                        ' covers only the first count column, while "All targets" sums the target
                        ' rows.
                        If tgt.Name.ToUpper <> "TOTAL" Then
                            If tgt.Name.ToUpper = "ALL TARGETS" Then
                                xlws.Range(Globals.ExcelColRef(colCount) & xlRow.ToString).Formula = _
                                    String.Format("=Sum({0}{1}:{0}{2})", Globals.ExcelColRef(colCount), allStartRow, xlRow - 1)
                                xlws.Range(Globals.ExcelColRef(colCount) & xlRow.ToString).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                    Excel.XlLineStyle.xlContinuous
                            Else
                                If intval6 <> -1 Then
                                    xlws.Cells(xlRow, colCount) = intval6
                                    If iSc = 0 Then
                                        intval2 = intval6
                                    Else
                                        intval4 = intval6
                                    End If
                                Else
                                    xlws.Cells(xlRow, colCount) = ""
                                End If
                            End If

                        End If
                        colCount += 1

                        'Variance
                        If iSc > 0 Then
                            xlws.Cells(xlRow, colCount) = ""
                            If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                            ' "Total" also gets no variance in this column.
                            If tgt.Name.ToUpper <> "TOTAL" Then
                                If tgt.Name.ToUpper = "ALL TARGETS" Then
                                    _sumAndColour(xlws, allStartRow, xlRow, colCount, False)
                                Else
                                    ' The colour sense is the reverse of the first count: a higher
                                    ' second count is green. For example, base 30 and scenario 27
                                    ' shows -3 in red.
                                    If intval4 <> -1 Then
                                        If intval2 > -1 Then
                                            xlws.Cells(xlRow, colCount) = intval4 - intval2
                                            If intval4 > intval2 Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                            If intval4 < intval2 Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)
                                        End If
                                    End If
                                End If
                            End If
                            colCount += 1
                        End If

                        'Attainment
                        xlws.Cells(xlRow, colCount) = ""
                        If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                        ' Attainment is the second count divided by the first.
                        xlws.Cells(xlRow, colCount).numberformat = "0.00%"
                        ' For "All targets" the value is a formula over the same row's summed
                        ' counts. In the base group those are columns 6 and 5. In a scenario group
                        ' they sit at offsets -2 and -4 because two variance columns lie between.
                        ' A zero denominator writes 0 instead of a division.
                        If tgt.Name.ToUpper = "ALL TARGETS" Then
                            If iSc = 0 Then
                                If xlws.Cells(xlRow, colCount - 2).value = 0 Then
                                    xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).value = 0
                                Else
                                    xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Formula = _
                                        String.Format("={0}{1}/{2}{1}", Globals.ExcelColRef(colCount - 1), xlRow, Globals.ExcelColRef(colCount - 2))
                                End If
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                    Excel.XlLineStyle.xlContinuous
                            Else
                                If xlws.Cells(xlRow, colCount - 4).value = 0 Then
                                    xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).value = 0
                                Else
                                    xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Formula = _
                                        String.Format("={0}{1}/{2}{1}", Globals.ExcelColRef(colCount - 2), xlRow, Globals.ExcelColRef(colCount - 4))
                                End If
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                    Excel.XlLineStyle.xlContinuous
                            End If
                        ElseIf iSc = 0 Then
                            If intval <> -1 And intval2 <> -1 Then
                                If intval = 0 And intval2 = 0 Then
                                    ratio = 0
                                Else
                                    ' For example, intval 40 and intval2 30 give 0.75, written as
                                    ' "0.7500". If either count is -1, nothing is written and
                                    ' ratio stays -1, which also skips the variance below.
                                    ratio = CDbl(intval2) / CDbl(intval)
                                End If
                                xlws.Cells(xlRow, colCount) = String.Format("{0:0.0000}", ratio)
                            End If
                        Else
                            If intval3 <> -1 And intval4 <> -1 Then
                                If intval3 = 0 And intval4 = 0 Then
                                    ratio2 = 0
                                Else
                                    ratio2 = CDbl(intval4) / CDbl(intval3)
                                End If
                                xlws.Cells(xlRow, colCount) = String.Format("{0:0.0000}", ratio2)
                            End If
                        End If
                        colCount += 1

                        'Variance
                        If iSc > 0 Then
                            xlws.Cells(xlRow, colCount) = ""
                            If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                            xlws.Cells(xlRow, colCount).numberformat = "0.00%"
                            If tgt.Name.ToUpper = "ALL TARGETS" Then
                                ' For "All targets" this is the difference from the base
                                ' attainment, which always sits in column 7. The computed value is
                                ' read back to choose the colour.
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Formula = _
                                    String.Format("={0}{1}-{2}{1}", Globals.ExcelColRef(colCount - 1), xlRow, Globals.ExcelColRef(7))
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                    Excel.XlLineStyle.xlContinuous
                                Dim result As Double = xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).value
                                If result > 0 Then xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                If result < 0 Then xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Font.Color = ColorTranslator.ToOle(Color.Red)

                            Else
                                ' ratio comes from the base pass and ratio2 from this pass; both
                                ' must be present for a variance to be written.
                                If ratio2 > -1 And ratio > -1 Then
                                    xlws.Cells(xlRow, colCount) = String.Format("{0:0.0000}", ratio2 - ratio)
                                    If ratio2 > ratio Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                    If ratio2 < ratio Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)
                                End If
                            End If
                            colCount += 1
                        End If

                        'APPLIED EFFICIENCY
                        xlws.Cells(xlRow, colCount) = ""
                        If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"
                        If tgt.Name.ToUpper = "ALL TARGETS" Then
                            ' The "All targets" efficiency is an average weighted by the first
                            ' count: c1 is the count column and c2 is this efficiency column. Base
                            ' uses columns 5 and 8. In a scenario group, colCount - 6 is the
                            ' group's first count column.
                            Dim c1 As Integer = 0
                            Dim c2 As Integer = 0
                            If iSc = 0 Then
                                c1 = 5
                                c2 = 8
                            Else
                                c1 = colCount - 6
                                c2 = colCount
                            End If
                            xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                            ' The formula is built only when this row's summed count is above
                            ' zero, which keeps the denominator non-zero.
                            If xlws.Cells(xlRow, c1).Value > 0 Then
                                Dim strF As New System.Text.StringBuilder("=(")
                                Dim strD As New System.Text.StringBuilder("/(")

                                For ir As Integer = allStartRow To xlRow - 1
                                    If ir > allStartRow Then strF.Append("+") : strD.Append("+")
                                    ' For example, counts 10 and 30 with times 0.01 and 0.02 give
                                    ' (0.1 + 0.6) / 40 = 0.0175.
                                    strF.AppendFormat("({0}{1}*{2}{1})", Globals.ExcelColRef(c1), ir, Globals.ExcelColRef(c2))
                                    strD.AppendFormat("{0}{1}", Globals.ExcelColRef(c1), ir)
                                Next
                                strF.Append(")")
                                strD.Append(")")
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Formula = strF.ToString & strD.ToString
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous

                                ' The calculated result is read back so it can be formatted and
                                ' compared with the base.
                                calcHold = xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Value()
                                If iSc = 0 Then
                                    oddHold = calcHold
                                End If

                                ' Excel times are fractions of a day, so 1/24 is one hour. For
                                ' example, 0.0175 days is about 25 minutes and is shown as mm:ss.
                                If calcHold >= (1 / 24) Then
                                    xlws.Cells(xlRow, colCount).NumberFormat = "hh:mm:ss"
                                Else
                                    xlws.Cells(xlRow, colCount).NumberFormat = "mm:ss"
                                End If

                                If iSc > 0 Then
                                    ' A shorter time than the base is green and a longer one red.
                                    If oddHold > calcHold Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                    If oddHold < calcHold Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)
                                End If
                            End If

                        Else
                            ' The base time from the record is kept in oddHold for later
                            ' scenarios; -999 means none was returned.
                            If iSc = 0 Then
                                oddHold = calcHold
                                If oddHold <> -999 Then
                                    FormatTime(xlws, xlRow, colCount, oddHold)
                                End If
                            Else
                                If calcHold <> -999 Then
                                    FormatTime(xlws, xlRow, colCount, calcHold)
                                    If Not IsNothing(oddHold) Then
                                        If oddHold > calcHold Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                        If oddHold < calcHold Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)
                                    End If
                                End If
                            End If
                        End If
                        colCount += 1

                        'Variance
                        If iSc > 0 Then
                            xlws.Cells(xlRow, colCount) = ""
                            If isEvenColumn Then xlws.Cells(xlRow, colCount).Style = "shadedCell"

                            If tgt.Name.ToUpper = "ALL TARGETS" Then
                                ' For "All targets" the difference is taken against the base
                                ' efficiency in column 8. Because the shown value is absolute, the
                                ' colour alone gives the direction.
                                Dim val1 As Double = xlws.Range(Globals.ExcelColRef(colCount - 1) & CStr(xlRow)).Value()
                                Dim baseVal As Double = xlws.Range(Globals.ExcelColRef(8) & CStr(xlRow)).Value()
                                FormatTime(xlws, xlRow, colCount, Math.Abs(val1 - baseVal))
                                xlws.Range(Globals.ExcelColRef(colCount) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous

                                If baseVal > val1 Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                If baseVal < val1 Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)

                            Else
                                ' A side that is missing counts as 0. For example, no base time
                                ' and a scenario time of 0.02 shows 0.02 in red.
                                If oddHold <> -999 Or calcHold <> -999 Then
                                    Dim oddCmp As Double = If(oddHold = -999, 0, oddHold)
                                    If calcHold = -999 Then calcHold = 0
                                    FormatTime(xlws, xlRow, colCount, Math.Abs(calcHold - oddCmp))
                                    If oddCmp > calcHold Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Green)
                                    If oddCmp < calcHold Then xlws.Range(xlws.Cells(xlRow, colCount), xlws.Cells(xlRow, colCount)).Font.Color = ColorTranslator.ToOle(Color.Red)

                                End If
                            End If
                            colCount += 1
                        End If

                    Next
                    ' Each written target row moves to the next sheet row; skipped targets leave
                    ' xlRow unchanged.
                    xlRow += 1
                End If


            End If
        Next

        ' A blank separator row follows the block, and xlRow is left below it for the next scope.
        xlws.Cells(xlRow, 1) = "" 'now blank line for next scope
        xlRow += 1
        ' The deletes run only after every row is written. The statement has no target column, so
        ' each one clears a scope's rows for all targets at once.
        For Each i2 As processedItem In existingWorkbookItems
            Try
                sqlCommand.CommandText = "DELETE FROM tblCompAtt WHERE workBookId=@workBookId AND ScopeType=@scopeType AND Scope=@scope"
                ' sqlCommand is shared with the record readers, so its parameters are cleared
                ' before and after each use.
                sqlCommand.Parameters.Clear()
                sqlCommand.Parameters.AddWithValue("@workBookId", i2.WorkBookId)
                sqlCommand.Parameters.AddWithValue("@scopeType", i2.ScopeType)
                sqlCommand.Parameters.AddWithValue("@scope", i2.Scope)
                sqlCommand.ExecuteNonQuery()
                sqlCommand.Parameters.Clear()
            Catch ex As Exception
                ' A failed delete is reported, and the loop goes on to the next item.
                topMostMsgBox("SQLite error encountered: " & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            End Try
        Next
    End Sub

#End Region


End Class
