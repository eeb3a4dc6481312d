' Writes one comparison block to an Excel worksheet for the attendance targets of one scope. Each
' target gets a row: the base scenario's figures come first, then each further scenario's figures,
' each followed by its difference from base and coloured green or red. Per-target figures are read
' from the SQLite table tblCompAtt, where the workBookId column holds the scenario index. The "All
' targets", "No target" and "Total" rows are built from Excel formulas over the rows above them.
' xlRow is passed by reference, so after the call the caller continues below the block and its
' trailing blank row.
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Interop
Imports System.Text

Partial Public Class wmWorkbook

#Region " Compare attendance targets"

    ''' <summary>
    ''' Scenario 0 is the base, and scenarios 1 to numScenarios follow it, so numScenarios = 0 gives
    ''' only the base columns. Writing starts at xlRow and one row is used per reported target.
    ''' Cells use the workbook style named "shadedCell", and the method relies on the class's
    ''' ExcelColRef, FormatTime and _sumAndColour helpers. No de-duplication is done across
    ''' baseTargets and otherTargets, so a target that appears in both lists gets a row for each.
    ''' </summary>
    Private Sub _compareAttendanceTargets_1(sqlCommand As System.Data.SQLite.SQLiteCommand, xlws As Excel.Worksheet, ByRef xlRow As Integer, _
                                            scopeType As String, baseTargets As List(Of attendanceTarget), _
                                            otherTargets As List(Of attendanceTarget), _
                                            numScenarios As Integer, scope As String)

        'scopeType and scope are specific scope type and scope to report
        'blank scope means 'all'
        Dim targets As New List(Of attendanceTarget)
        ' A fresh list is built so that the removals and additions below leave the caller's lists
        ' unchanged.
        targets.AddRange(baseTargets)

        'add on any extra targets from the other scenarios
        If otherTargets.Count > 0 Then
            targets.AddRange(otherTargets)
        End If

        ' The loop walks backwards so that each Remove only shifts items already visited. Incoming
        ' "TOTAL" and "NO TARGET" entries are dropped, compared without regard to case, so that
        ' the summary rows appended next appear once, last, and in a fixed order.
        For i = targets.Count - 1 To 0 Step -1
            If (targets.Item(i).Name.ToUpper = "TOTAL") Or (targets.Item(i).Name.ToUpper = "NO TARGET") Then
                targets.Remove(targets.Item(i))
            End If
        Next
        ' The order matters for the formulas below. "Total" sums the two rows directly above it
        ' ("All targets" and "No target"), while "All targets" sums every real target row above
        ' it. Position -1 leaves column 3 blank and keeps TargetPosition out of the query.
        targets.Add(New attendanceTarget("All targets", -1))
        targets.Add(New attendanceTarget("No target", -1))
        targets.Add(New attendanceTarget("Total", -1))

        ' This is the row of the first real target. Every "All targets" formula covers the range
        ' from here down to the row just above "All targets".
        Dim firstTargetRow As Integer = xlRow
        For Each target As attendanceTarget In targets
            Dim suppress As Boolean = False
            ' An "OVERALL" target is reported only when the scope type is "APPLIANCE". A
            ' suppressed target gets no row, and xlRow is not advanced for it.
            If (target.Name.ToUpper = "OVERALL") And (scopeType.ToUpper <> "APPLIANCE") Then
                suppress = True
            End If
            If suppress = False Then
                'the static stuff - should now get a generic MDS that can just be copied and then filled in (I hope!)
                If String.IsNullOrWhiteSpace(scope) = False Then
                    xlws.Cells(xlRow, 1) = scope
                End If
                xlws.Cells(xlRow, 2) = target.Name
                If target.Position > 0 Then
                    xlws.Cells(xlRow, 3) = target.Position
                End If

                'and the things that may (well, should) vary by scenario...
                Dim baseScope As Double = -1
                Dim baseCallouts As Integer = -1
                Dim baseInTarget As Integer = -1
                Dim baseMean As Double = -1
                Dim baseTargetRelative As Boolean = False
                Dim baseSLPercent As Double = -999

                ' Every scenario pass writes the same kinds of figures across the same row. Only
                ' scenario passes (sc > 0) add a difference column after four of them.
                For sc = 0 To numScenarios 'when sc = 0, consider this the base scenario
                    ' With sc = 0, 1, 2, 3, the passes for 0 and 2 are shaded and those for 1 and
                    ' 3 are not.
                    Dim shadeThisCell As Boolean = (sc Mod 2 = 0) 'shade every other scenario, viz, the base and no.2 and no.4

                    ' These are redeclared on every pass, so a value found for one scenario never
                    ' leaks into the next. Any sentinel left in place means the figure was not
                    ' found.
                    Dim scenarioScope As Double = -1
                    Dim scenarioCallouts As Integer = -1
                    Dim scenarioInTarget As Integer = -1
                    Dim scenarioMean As Double = -1
                    Dim thisScope As String = ""
                    Dim thisTargetValue As Double = -1
                    Dim thisNumInTarget As Integer = -1
                    Dim thisNumOutofTarget As Integer = -1
                    Dim thisTargetIsRelative As Boolean = False
                    Dim thisMean As Double = -999
                    ' The two summary rows never query the table; their cells are filled by
                    ' worksheet formulas instead.
                    If (target.Name.ToUpper <> "TOTAL") And (target.Name.ToUpper <> "ALL TARGETS") Then

                        sqlCommand.Parameters.Clear()
                        ' The scenario index goes into the SQL text as workBookId, and
                        ' TargetPosition is added the same way below. Both are integers, while the
                        ' text values are bound as parameters.
                        Dim sqlBuilder As New StringBuilder(String.Format("SELECT Scope, TargetValue, NumCallouts, InTarget, TargetType, Mean FROM tblCompAtt WHERE workBookId={0} AND ScopeType=@scopeType AND TargetName=@targetName", sc))
                        sqlCommand.Parameters.AddWithValue("@scopeType", scopeType)
                        sqlCommand.Parameters.AddWithValue("@targetName", target.Name)

                        If target.Position > 0 Then
                            sqlBuilder.Append(String.Format(" AND TargetPosition={0}", target.Position))
                        End If
                        ' A blank scope adds no Scope filter. Several rows may then match, but
                        ' only the first one is read.
                        If String.IsNullOrWhiteSpace(scope) = False Then
                            sqlBuilder.Append(" AND Scope=@scope")
                            sqlCommand.Parameters.AddWithValue("@scope", scope)
                        End If
                        sqlCommand.CommandText = sqlBuilder.ToString
                        Dim reader As SQLite.SQLiteDataReader = sqlCommand.ExecuteReader

                        ' Only the first row is used. Fields that are null keep their sentinels.
                        ' Fields are read by ordinal: ordinal 2 (NumCallouts) fills
                        ' thisNumInTarget and ordinal 3 (InTarget) fills thisNumOutofTarget.
                        If reader.HasRows Then
                            reader.Read()
                            If reader.IsDBNull(0) = False Then
                                thisScope = reader.GetString(0)
                            End If
                            If reader.IsDBNull(1) = False Then
                                thisTargetValue = reader.GetDouble(1)
                            End If
                            If reader.IsDBNull(2) = False Then
                                thisNumInTarget = reader.GetInt32(2)
                            End If
                            If reader.IsDBNull(3) = False Then
                                thisNumOutofTarget = reader.GetInt32(3)
                            End If
                            If reader.IsDBNull(4) = False Then
                                ' The target counts as relative only when TargetType is exactly
                                ' "Relative", compared with case.
                                thisTargetIsRelative = (reader.GetString(4) = "Relative")
                            End If
                            If reader.IsDBNull(5) = False Then
                                thisMean = reader.GetDouble(5)
                            End If

                        End If
                        ' The reader is closed and the parameters are cleared so that the shared
                        ' command can be reused cleanly on the next pass or target.
                        reader.Close()
                        sqlCommand.Parameters.Clear()

                    End If


                    ' A scope read from the table overwrites column 1, which fills it when no
                    ' scope was passed. Every scenario pass that finds a scope rewrites the cell.
                    If thisScope <> "" Then
                        xlws.Cells(xlRow, 1) = thisScope
                    End If

                    ' The base uses columns 4 to 8 and each scenario uses 9 columns. For example,
                    ' scenario 1 uses 9 to 17 and scenario 2 uses 18 to 26. The layout is: target
                    ' value, in-target, diff, out-of-target, diff, out-of-target ratio, diff,
                    ' mean, diff. The diff columns exist only for scenarios.
                    Dim startCol As Integer = 4 'start with target value (break out scope)
                    If sc > 0 Then
                        startCol = 9 + ((sc - 1) * 9) '9 columns per scenario (after base)
                    End If

                    xlws.Cells(xlRow, startCol) = "" '""Auto Offset Time""
                    If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                    ' A target value of -1 or below is treated as absent and left blank.
                    If thisTargetValue > -1 Then
                        If thisTargetIsRelative = True Then
                            xlws.Cells(xlRow, startCol) = "R" & thisTargetValue
                            xlws.Cells(xlRow, startCol).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                        Else
                            xlws.Cells(xlRow, startCol) = thisTargetValue
                        End If
                        If sc = 0 Then
                            baseScope = thisTargetValue
                            baseTargetRelative = thisTargetIsRelative
                        Else
                            scenarioScope = thisTargetValue
                            ' The scenario's target value turns red when its value or its relative
                            ' flag differs from the base. The check is skipped if the base had no
                            ' target value.
                            If (baseScope > -1) And ((baseScope <> scenarioScope) Or (baseTargetRelative <> thisTargetIsRelative)) Then
                                CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                    System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                            End If
                        End If
                    End If
                    startCol += 1
                    xlws.Cells(xlRow, startCol) = "" '"No in target"
                    If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                    ' For example, with real targets in rows 10 to 12, "All targets" is in row 13
                    ' and "No target" in row 14. "Total" in row 15 then gets =Sum(E13:E14) in the
                    ' base in-target column E.
                    If target.Name.ToUpper = "TOTAL" Then
                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & xlRow.ToString).Formula = _
                            String.Format("=Sum({0}{1}:{0}{2})", ExcelColRef(startCol), xlRow - 2, xlRow - 1)
                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & xlRow.ToString).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                            Excel.XlLineStyle.xlContinuous
                        If sc = 0 Then
                            ' This copies the scope down so that the summary rows show the same
                            ' scope as the targets above them.
                            xlws.Cells(xlRow, 1) = xlws.Cells(xlRow - 1, 1) 'copy the scope value down to the "Total" row
                        End If
                    ElseIf target.Name.ToUpper = "ALL TARGETS" Then
                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & xlRow.ToString).Formula = _
                            String.Format("=Sum({0}{1}:{0}{2})", ExcelColRef(startCol), firstTargetRow, xlRow - 1)
                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & xlRow.ToString).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                            Excel.XlLineStyle.xlContinuous
                        If sc = 0 Then
                            xlws.Cells(xlRow, 1) = xlws.Cells(xlRow - 1, 1) 'copy the scope value down to the "All targets" row
                        End If
                    Else
                        ' On ordinary rows the count is shown only if it was read. It is kept as
                        ' the base or scenario value for the difference and ratio steps that
                        ' follow.
                        If thisNumInTarget <> -1 Then
                            xlws.Cells(xlRow, startCol) = thisNumInTarget
                            If sc = 0 Then
                                baseInTarget = thisNumInTarget
                            Else
                                scenarioInTarget = thisNumInTarget
                            End If
                        End If
                    End If
                    startCol += 1
                    ' The diff column exists only for scenarios. startCol advances only inside
                    ' this block, which is why the base occupies 5 columns and each scenario 9.
                    If sc > 0 Then 'Auto vs target = 0
                        xlws.Cells(xlRow, startCol) = "" '"Diff"
                        If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                        If target.Name.ToUpper = "TOTAL" Then
                            _sumAndColour(xlws, xlRow - 2, xlRow, startCol, True)
                        ElseIf target.Name.ToUpper = "ALL TARGETS" Then
                            _sumAndColour(xlws, firstTargetRow, xlRow, startCol, True)
                        Else
                            ' The diff is scenario minus base. It is red when the scenario has
                            ' more in target and green when it has fewer, the opposite colouring
                            ' to the out-of-target diff below. It is skipped unless both counts
                            ' were read.
                            If (scenarioInTarget <> -1) AndAlso (baseInTarget > -1) Then
                                xlws.Cells(xlRow, startCol) = scenarioInTarget - baseInTarget
                                If scenarioInTarget > baseInTarget Then
                                    CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                                End If
                                If scenarioInTarget < baseInTarget Then
                                    CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                                End If
                            End If
                        End If
                        startCol += 1
                    End If
                    xlws.Cells(xlRow, startCol) = "" '"No outwith target"
                    If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                    ' The "Total" row's out-of-target cell is left blank.
                    If target.Name.ToUpper <> "TOTAL" Then
                        If target.Name.ToUpper = "ALL TARGETS" Then
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & xlRow.ToString).Formula = _
                                String.Format("=Sum({0}{1}:{0}{2})", ExcelColRef(startCol), firstTargetRow, xlRow - 1)
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & xlRow.ToString).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                Excel.XlLineStyle.xlContinuous
                        Else
                            ' When no value was read, the cell is explicitly blanked and the base
                            ' or scenario sentinel stays -1, so the later diffs and ratio are
                            ' skipped.
                            If thisNumOutofTarget <> -1 Then
                                xlws.Cells(xlRow, startCol) = thisNumOutofTarget
                                If sc = 0 Then
                                    baseCallouts = thisNumOutofTarget
                                Else
                                    scenarioCallouts = thisNumOutofTarget
                                End If
                            Else
                                xlws.Cells(xlRow, startCol) = ""
                            End If
                        End If
                    End If
                    startCol += 1
                    If sc > 0 Then 'Auto vs target Out
                        xlws.Cells(xlRow, startCol) = "" '"Diff"
                        If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                        If target.Name.ToUpper <> "TOTAL" Then
                            If target.Name.ToUpper = "ALL TARGETS" Then
                                _sumAndColour(xlws, firstTargetRow, xlRow, startCol, False)
                            Else
                                ' Here a larger out-of-target count is coloured green and a
                                ' smaller one red.
                                If (scenarioCallouts <> -1) AndAlso (baseCallouts > -1) Then
                                    xlws.Cells(xlRow, startCol) = scenarioCallouts - baseCallouts
                                    If scenarioCallouts > baseCallouts Then
                                        CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                            System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                                    End If
                                    If scenarioCallouts < baseCallouts Then
                                        CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                            System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                                    End If
                                End If
                            End If
                        End If
                        startCol += 1
                    End If
                    xlws.Cells(xlRow, startCol) = "" 'Out of target %
                    If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                    ' The format is set before the cell is filled, whichever branch below fills
                    ' it.
                    xlws.Cells(xlRow, startCol).numberformat = "0.00%"
                    If target.Name.ToUpper = "ALL TARGETS" Then
                        'Out of target % for ALL TARGETS = Sum(Out of target * Target value)/Sum(In target + 0ut of target at that value
                        'So...we only do this for sc = 0
                        If sc = 0 Then
                            ' For the base, startCol is 7. The formula divides column F (the
                            ' summed out-of-target count) by column E (the summed in-target
                            ' count). The zero test reads the value of the Sum formula written two
                            ' columns to the left.
                            If xlws.Cells(xlRow, startCol - 2).value = 0 Then
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Value = 0 '0 auto targets set so swer must be 0, not dividy by zero error
                            Else
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Formula = _
                                    String.Format("={0}{1}/{2}{1}", ExcelColRef(startCol - 1), xlRow, ExcelColRef(startCol - 2)) '% out of target: =H124/G124
                            End If
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                        Else
                            ' For scenarios, startCol - 4 is the in-target column and startCol - 2
                            ' the out-of-target column. For scenario 1 (columns 9 to 17) the cell
                            ' is N and the formula is =L/J.
                            If xlws.Cells(xlRow, startCol - 4).value = 0 Then
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Value = 0 '0 auto targets set so swer must be 0, no divide by zero error
                            Else
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Formula = _
                                    String.Format("={0}{1}/{2}{1}", ExcelColRef(startCol - 2), xlRow, ExcelColRef(startCol - 4)) '% out of target: =J124/I124
                            End If
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = _
                                Excel.XlLineStyle.xlContinuous
                        End If
                    Else
                        ' On ordinary rows the ratio is out-of-target over in-target, written as
                        ' text with four decimals. When both counts are 0 the result is 0. VB's /
                        ' on Integers yields a Double, so in = 0 with out > 0 gives infinity
                        ' instead of an error. The "Total" row never has counts, so its cell stays
                        ' blank.
                        If sc = 0 Then
                            If (baseInTarget <> -1) And (baseCallouts <> -1) Then
                                If (baseInTarget = 0) And (baseCallouts = 0) Then
                                    baseMean = 0
                                Else
                                    baseMean = baseCallouts / baseInTarget
                                End If
                                xlws.Cells(xlRow, startCol) = String.Format("{0:0.0000}", baseMean)
                            End If
                        Else
                            If (scenarioInTarget <> -1) And (scenarioCallouts <> -1) Then
                                If (scenarioInTarget = 0) And (scenarioCallouts = 0) Then
                                    scenarioMean = 0
                                Else
                                    scenarioMean = scenarioCallouts / scenarioInTarget
                                End If
                                xlws.Cells(xlRow, startCol) = String.Format("{0:0.0000}", scenarioMean)
                            End If
                        End If
                    End If
                    startCol += 1
                    If sc > 0 Then 'Auto vs target Out% Diff
                        xlws.Cells(xlRow, startCol) = "" '"Diff"
                        If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                        xlws.Cells(xlRow, startCol).numberformat = "0.00%"
                        ' The formula is this scenario's ratio, one column to the left, minus the
                        ' base ratio in column G. Its value is then read back to choose the
                        ' colour: green when it rose and red when it fell.
                        If target.Name.ToUpper = "ALL TARGETS" Then
                            'All targets call ups is in G, the diff is in H, B/L is at I
                            'Sc1/2 % diff = Sum(H*I)/Sum(I) from the 1st to last targets
                            'Easier just to do it as change in % out of target as all targets is just a %.  No can't
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Formula = _
                                String.Format("={0}{1}-{2}{1}", ExcelColRef(startCol - 1), xlRow, ExcelColRef(7)) 'the % value, minus the baseline value, ie, G
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                            Dim allTargsDiff = CType(CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Value, Double)
                            If allTargsDiff > 0 Then
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                            End If
                            If allTargsDiff < 0 Then
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                            End If
                        Else
                            ' Both ratios must exist, so the "Total" row, which never has them,
                            ' stays blank. The text difference is green when the scenario's ratio
                            ' is higher and red when it is lower.
                            If (scenarioMean > -1) And (baseMean > -1) Then
                                xlws.Cells(xlRow, startCol) = String.Format("{0:0.0000}", scenarioMean - baseMean)
                                If scenarioMean > baseMean Then
                                    CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                                End If
                                If scenarioMean < baseMean Then
                                    CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                                End If
                            End If
                        End If
                        startCol += 1
                    End If
                    xlws.Cells(xlRow, startCol) = "" 'Mean Offset Time
                    If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                    ' The "All targets" mean is weighted by the in-target counts of the target
                    ' rows.
                    If target.Name.ToUpper = "ALL TARGETS" Then
                        'For target value Sum(Target Val * Callout)/sum(Target val)
                        'Sc1/2 weighted by Target value col
                        Dim thisValCol As Integer = 0
                        Dim thisMeanCol As Integer = 0
                        If sc = 0 Then
                            ' For the base, E holds the in-target counts and H the means. For a
                            ' scenario, startCol - 6 is its in-target column and startCol is its
                            ' own mean column in the rows above. For rows 10 and 11 the base
                            ' formula is =((E10*H10)+(E11*H11))/(E10+E11).
                            thisValCol = 5
                            thisMeanCol = 8
                        Else
                            thisValCol = startCol - 6 'target column
                            thisMeanCol = startCol 'the mean column
                        End If
                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Borders.Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                        ' The formula is written only when the summed in-target count is positive,
                        ' which avoids dividing by zero. Otherwise the cell stays blank and
                        ' baseSLPercent keeps -999 for the base.
                        If xlws.Cells(xlRow, thisValCol).Value > 0 Then
                            Dim sBuild As New StringBuilder("=(")
                            Dim divBuild As New StringBuilder("/(")
                            For r As Integer = firstTargetRow To xlRow - 1
                                If r > firstTargetRow Then
                                    sBuild.Append("+")
                                    divBuild.Append("+")
                                End If
                                sBuild.AppendFormat("({0}{1}*{2}{1})", ExcelColRef(thisValCol), r, ExcelColRef(thisMeanCol))
                                divBuild.AppendFormat("{0}{1}", ExcelColRef(thisValCol), r)
                            Next
                            sBuild.Append(")")
                            divBuild.Append(")")
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Formula = sBuild.ToString & divBuild.ToString
                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Borders.Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                            ' The computed value is read back from Excel to pick the time format
                            ' and to compare against the base.
                            thisMean = CType(CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Value, Double)
                            If sc = 0 Then
                                baseSLPercent = thisMean
                            End If
                            ' Excel stores times as fractions of a day, so 1/24 is one hour. Means
                            ' of an hour or more get an hours field.
                            If thisMean >= (1 / 24) Then 'cope with whacky means (1 day can happen sometimes)
                                xlws.Cells(xlRow, startCol).NumberFormat = "hh:mm:ss"
                            Else
                                xlws.Cells(xlRow, startCol).NumberFormat = "mm:ss"
                            End If
                            If sc > 0 Then
                                If baseSLPercent > thisMean Then
                                    'Lower mean between scenarios is better, so colour green
                                    CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                                End If
                                If baseSLPercent < thisMean Then
                                    CType(xlws, Excel._Worksheet).Range(xlws.Cells(xlRow, startCol), xlws.Cells(xlRow, startCol)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                                End If
                            End If
                        End If
                    Else
                        ' Here thisMean is the table's Mean column, or -999 when none was read.
                        ' "Total" never queries, so its cell stays blank. The base value is kept
                        ' for the comparisons in later passes.
                        If sc = 0 Then
                            baseSLPercent = thisMean
                            If baseSLPercent <> -999 Then
                                FormatTime(xlws, xlRow, startCol, baseSLPercent)
                            End If
                        Else
                            If thisMean <> -999 Then
                                FormatTime(xlws, xlRow, startCol, thisMean)
                                If baseSLPercent <> -999 Then
                                    If baseSLPercent > thisMean Then
                                        'Lower mean between scenarios is better, so colour green
                                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = _
                                            System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                                    End If
                                    If baseSLPercent < thisMean Then
                                        CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = _
                                            System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    startCol += 1
                    If sc > 0 Then 'Auto vs target % offset Diff
                        xlws.Cells(xlRow, startCol) = "" '"Diff"
                        If shadeThisCell Then xlws.Cells(xlRow, startCol).Style = "shadedCell"
                        ' tvCol is this scenario's weighted mean, in the cell just written, and
                        ' popout is the base weighted mean in column H. Only the size of the gap
                        ' is shown, and the colour carries its direction: green when the
                        ' scenario's mean is lower.
                        If target.Name.ToUpper = "ALL TARGETS" Then
                            'Target values col is startCol - 1 (works for 2 & 4, will prolly be some offset for 3...)
                            'The diff is startCol (which is startCol -1 in sc 0)
                            'The % calls out is one more to the left.
                            'So: all targets diff column is: Sum(% out of target)*diff) / sum(% out of target)
                            Dim tvCol As Double = CDbl(CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol - 1) & CStr(xlRow)).Value)
                            Dim popout As Double = CDbl(CType(xlws, Excel._Worksheet).Range(ExcelColRef(8) & CStr(xlRow)).Value)
                            FormatTime(xlws, xlRow, startCol, Math.Abs(tvCol - popout))

                            CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Borders.Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
                            If popout > tvCol Then
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                            End If
                            If popout < tvCol Then
                                CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                            End If
                        Else
                            ' A missing side is counted as 0. For example, a base of -999 with a
                            ' scenario of 0.01 shows 0.01 in red. Resetting thisMean here affects
                            ' only this pass.
                            If (baseSLPercent <> -999) Or (thisMean <> -999) Then
                                Dim diffBase As Double = baseSLPercent
                                If diffBase = -999 Then diffBase = 0
                                If thisMean = -999 Then thisMean = 0
                                FormatTime(xlws, xlRow, startCol, Math.Abs(thisMean - diffBase))
                                If diffBase > thisMean Then
                                    'Lower mean between scenarios is better, so colour green
                                    CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Green)
                                End If
                                If diffBase < thisMean Then
                                    CType(xlws, Excel._Worksheet).Range(ExcelColRef(startCol) & CStr(xlRow)).Font.Color = _
                                        System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
                                End If
                            End If
                        End If
                        startCol += 1
                    End If

                Next
                ' The row advances once per reported target, after all of its scenario columns are
                ' written.
                xlRow += 1

            End If
        Next
        ' Column 1 of the next row is blanked to leave a blank separator row. xlRow returns
        ' pointing past it, ready for the caller's next block.
        xlws.Cells(xlRow, 1) = ""
        xlRow += 1
    End Sub


#End Region

End Class
