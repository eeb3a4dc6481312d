Imports Talbenor.SIS.GisLink
Imports System.Text
Imports Microsoft.Office.Interop.Excel
Imports System.Math

Partial Public Class wmWorkbook

#Region " Private Subroutines "

    ''' <summary>
    ''' Writes one row per target, then "All targets", "No target" and "Total", starting at xlRow.
    ''' Counts come from tblCompAttCoalesced, keyed by workbook id and target name.
    ''' </summary>
    Private Sub _compareAttendanceTargetsCoalesced_1(
                                   ByVal sqlCommand As SQLite.SQLiteCommand,
                                   ByVal xlws As Worksheet,
                                   ByRef xlRow As Integer,
                                   ByVal baseTargets As List(Of wmWorkbook.attendanceTarget),
                                   ByVal otherTargets As List(Of wmWorkbook.attendanceTarget),
                                   ByVal numScenarios As Integer)

        '//Possible targets may differ between scenarios so combine all results
        '//for all targets into a single list
        Dim uniqueTargets As New List(Of attendanceTarget)
        uniqueTargets.AddRange(baseTargets)

        If otherTargets.Count > 0 Then
            For Each otherTarget As attendanceTarget In otherTargets
                Dim otherName As String = otherTarget.Name
                If Not uniqueTargets.Exists(Function(u) u.Name = otherName) Then
                    uniqueTargets.Add(otherTarget)
                End If
            Next
        End If

        '//Remove "total" and "no target" rows as these will also break the code below
        For i As Integer = uniqueTargets.Count - 1 To 0 Step -1
            ' Matching is case-insensitive. Existing "Total" and "No target" entries are dropped
            ' so they are added back once, below, in a fixed order. Walking backwards keeps the
            ' remaining indices valid during removal. A target present in both lists is added
            ' once, from the baseline list, and gives a single row.
            If (uniqueTargets(i).Name.ToUpper = "TOTAL" Or uniqueTargets(i).Name.ToUpper = "NO TARGET") Then
                uniqueTargets.Remove(uniqueTargets(i))
            End If
        Next

        '//Add "All targets", "No target" and "Total" line 
        '//values for this will be sums of the above
        uniqueTargets.Add(New attendanceTarget("All targets", -1))
        uniqueTargets.Add(New attendanceTarget("No target", -1))
        uniqueTargets.Add(New attendanceTarget("Total", -1))

        '// Record the starting row for the first target for excel formulas
        Dim firstTargetRow As Integer = xlRow

        '//Examples of data 
        '//TargetName       WorkbookId      NumIncidents
        '//<per LQ Target> 0 <number of incidents/tasks>
        For Each target As attendanceTarget In uniqueTargets
            Dim skipTarget As Boolean = False

            ' An "Overall" target writes no row and does not advance xlRow.
            If target.Name.ToUpper = "OVERALL" Then
                skipTarget = True
            End If

            If Not skipTarget Then
                xlws.Cells(xlRow, 1) = "Brigade"
                xlws.Cells(xlRow, 2) = target.Name

                ' Baseline values belong to this target and survive the scenario loop, so each
                ' scenario is compared with the baseline of the same target. A value of -1 means
                ' no baseline value was found, which relies on stored counts never being negative.
                Dim baseScenTotal As Integer = -1
                Dim baseScenAttendance As Integer = -1
                Dim baseScenAttP As Double = -1
                '//for each scenario get result if there is one and set values in xl
                'First column is Target name all other columns are values 
                For stepCount As Integer = 0 To numScenarios
                    ' Shading follows the workbook index, so the baseline and every second
                    ' scenario (0, 2, 4 and so on) are shaded across all their columns.
                    Dim IsEven As Boolean = (stepCount Mod 2) = 0

                    '//results for an individual scenario for a particular target
                    Dim otherScenTotal As Integer = -1
                    Dim otherScenAttendance As Integer = -1
                    Dim scenarioAttAttP As Double = -1

                    '//"total" and "all targets" will have values which are sums of all the 
                    '//other targets in the same column and so do not need getting here
                    Dim wbNumAttendance As Integer = -1
                    ' Despite its name this holds the InTarget count, a whole number of incidents,
                    ' not a percentage.
                    Dim wbNumAttAttainedPerc As Integer = -1
                    If (target.Name.ToUpper <> "TOTAL" And target.Name.ToUpper <> "ALL TARGETS") Then
                        Dim SQLquery As StringBuilder = New StringBuilder("SELECT NumIncidents, InTarget FROM tblCompAttCoalesced WHERE workBookId=@workBookId AND TargetName=@targetName")
                        sqlCommand.CommandText = SQLquery.ToString
                        sqlCommand.Parameters.Clear()
                        ' The loop counter doubles as the workbook id. Id 0 is the baseline and 1
                        ' to numScenarios are the scenarios, so numScenarios + 1 column blocks are
                        ' written.
                        sqlCommand.Parameters.AddWithValue("@workBookId", stepCount)
                        sqlCommand.Parameters.AddWithValue("@targetName", target.Name)

                        Dim dr As SQLite.SQLiteDataReader = sqlCommand.ExecuteReader
                        ' Only the first matching row is read. With no row or a NULL field the
                        ' value stays -1, its cell is left blank, and every difference that needs
                        ' it is skipped.
                        If dr.HasRows Then
                            dr.Read()
                            If dr.IsDBNull(0) = False Then
                                'Get the number of incidents for this target in the workbook
                                wbNumAttendance = dr.GetInt32(0)
                            End If

                            If dr.IsDBNull(1) = False Then
                                'Get the number of incidents in target for this target in the workbook
                                wbNumAttAttainedPerc = dr.GetInt32(1)
                            End If
                        End If
                        ' The reader is closed on every pass because the same command is reused
                        ' for each target and scenario.
                        dr.Close()
                        sqlCommand.Parameters.Clear()

                    End If

                    '// Firstly add the incident/Task values
                    Dim xlColNum As Integer = 3
                    If stepCount > 0 Then
                        ' Column layout: the baseline uses columns 3 to 5 (incidents, in target,
                        ' share) and has no difference columns. Scenario n starts at column 6 + (n
                        ' - 1) * 6 and uses six columns, each value followed by its difference. So
                        ' scenario 1 spans columns 6 to 11 and scenario 2 spans 12 to 17.
                        xlColNum = ((6 + ((stepCount - 1) * 6)))
                    End If

                    '//add a blank space so that length is not affected
                    '//shade the colour everytime the scenario number is even 0,2,4
                    xlws.Cells(xlRow, xlColNum) = ""
                    If IsEven Then
                        xlws.Cells(xlRow, xlColNum).Style = "shadedCell"
                    End If

                    '//Add the inc/task number formula or get the number to put in cell
                    '//this total
                    If target.Name.ToUpper = "TOTAL" Then
                        ' "Total" is always the last row and sits two below "All targets", so
                        ' summing the two rows above adds "All targets" and "No target". For
                        ' example, on row 17 it sums rows 15 and 16.
                        xlws.Range(Globals.ExcelColRef(xlColNum) & xlRow.ToString).Formula =
                                   String.Format("=Sum({0}{1}:{0}{2})",
                                                 Globals.ExcelColRef(xlColNum),
                                                 xlRow - 2,
                                                 xlRow - 1)

                        xlws.Range(Globals.ExcelColRef(xlColNum) & xlRow.ToString).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous

                        '//First value totals_ need to add target column value
                        If stepCount = 0 Then
                            ' Sum rows take their column 1 value from the row above.
                            xlws.Cells(xlRow, 1) = xlws.Cells(xlRow - 1, 1)

                        End If
                    ElseIf target.Name.ToUpper = "ALL TARGETS" Then

                        ' "All targets" is added straight after the real targets and before "No
                        ' target", so this range covers exactly the target rows. For example,
                        ' targets in rows 10 to 14 give a sum over rows 10 to 14 on row 15.
                        xlws.Range(Globals.ExcelColRef(xlColNum) & xlRow.ToString).Formula =
                               String.Format("=Sum({0}{1}:{0}{2})",
                                             Globals.ExcelColRef(xlColNum),
                                             firstTargetRow,
                                             xlRow - 1)
                        xlws.Range(Globals.ExcelColRef(xlColNum) & xlRow.ToString).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous

                        '//First value totals_ need to add target column value
                        If stepCount = 0 Then
                            xlws.Cells(xlRow, 1) = xlws.Cells(xlRow - 1, 1)

                        End If
                    ElseIf wbNumAttendance <> -1 Then
                        'Add to the appropriate sheet
                        xlws.Cells(xlRow, xlColNum) = wbNumAttendance
                        ' Only the baseline pass sets the base values. Scenario values are reset
                        ' to -1 at the start of each scenario pass.
                        If stepCount = 0 Then
                            baseScenTotal = wbNumAttendance
                        Else
                            otherScenTotal = wbNumAttendance
                        End If
                    End If

                    '//add differences
                    xlColNum = xlColNum + 1
                    ' Difference columns exist only for scenarios. A difference is written only
                    ' when both the baseline and this scenario have a value. More incidents than
                    ' the baseline is red and fewer is green.
                    If stepCount > 0 Then
                        xlws.Cells(xlRow, xlColNum) = ""
                        If IsEven Then
                            xlws.Cells(xlRow, xlColNum).Style = "shadedCell"

                        End If

                        '//Add the inc/task number formula or get the number to put in cell
                        '//this total
                        If target.Name.ToUpper = "TOTAL" Then
                            '// perform sums
                            _sumAndColour(xlws, xlRow - 2, xlRow, xlColNum, True)

                        ElseIf target.Name.ToUpper = "ALL TARGETS" Then
                            '// perform sums - always colour as need to show incidents decreasing
                            _sumAndColour(xlws, firstTargetRow, xlRow, xlColNum, True)

                        ElseIf otherScenTotal <> -1 AndAlso baseScenTotal > -1 Then
                            'Add to the appropriate sheet
                            xlws.Cells(xlRow, xlColNum) = otherScenTotal - baseScenTotal

                            'Colour cell based on whether this is improved or not.
                            If (otherScenTotal > baseScenTotal) Then
                                '//increased incidents
                                xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
                            End If

                            If (otherScenTotal < baseScenTotal) Then
                                '//Decreased incidents
                                xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
                            End If

                        End If
                        xlColNum = xlColNum + 1
                    End If

                    '//Add a blank attendance incident if for target (therefore not a sum
                    '//in this workbook column)
                    '//Then add sums where name is all targets
                    '// firstly blank for all types of row
                    xlws.Cells(xlRow, xlColNum) = ""
                    If IsEven Then
                        xlws.Cells(xlRow, xlColNum).Style = "shadedCell"
                    End If
                    ' "Total" rows get no in-target count, no in-target difference and no share,
                    ' since no counts are read for them. Only the incident count and its
                    ' differences are filled.
                    If target.Name.ToUpper <> "TOTAL" Then

                        If target.Name.ToUpper = "ALL TARGETS" Then
                            '//sum for number in target
                            xlws.Range(Globals.ExcelColRef(xlColNum) & xlRow.ToString).Formula =
                                       String.Format("=Sum({0}{1}:{0}{2})",
                                                     Globals.ExcelColRef(xlColNum),
                                                     firstTargetRow,
                                                     xlRow - 1)

                            xlws.Range(Globals.ExcelColRef(xlColNum) & xlRow.ToString).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous

                        ElseIf (wbNumAttAttainedPerc <> -1) Then
                            'Add to the appropriate sheet
                            xlws.Cells(xlRow, xlColNum) = wbNumAttAttainedPerc
                            If stepCount = 0 Then
                                baseScenAttendance = wbNumAttAttainedPerc
                            Else
                                otherScenAttendance = wbNumAttAttainedPerc
                            End If
                        Else
                            xlws.Cells(xlRow, xlColNum) = ""

                        End If
                    End If

                    ' //then add diff for number in target
                    xlColNum = xlColNum + 1
                    If stepCount > 0 Then
                        xlws.Cells(xlRow, xlColNum) = ""
                        If IsEven Then
                            xlws.Cells(xlRow, xlColNum).Style = "shadedCell"

                        End If

                        If target.Name.ToUpper <> "TOTAL" Then
                            If target.Name.ToUpper = "ALL TARGETS" Then
                                _sumAndColour(xlws, firstTargetRow, xlRow, xlColNum, False)
                            ElseIf otherScenAttendance <> -1 AndAlso baseScenAttendance > -1 Then
                                'Add to the appropriate sheet
                                xlws.Cells(xlRow, xlColNum) = otherScenAttendance - baseScenAttendance

                                'Colour cell based on whether this is improved or not.
                                If (otherScenAttendance > baseScenAttendance) Then
                                    '//increased incidents in target
                                    xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
                                End If

                                ' In-target differences are coloured the opposite way to incident
                                ' differences: more in target is green and fewer is red.
                                If (otherScenAttendance < baseScenAttendance) Then
                                    '//Decreased incidents in target
                                    xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
                                End If
                            End If
                        End If
                        xlColNum = xlColNum + 1
                    End If

                    '// add the attendance results
                    xlws.Cells(xlRow, xlColNum) = ""
                    If IsEven Then
                        xlws.Cells(xlRow, xlColNum).Style = "shadedCell"
                    End If

                    '// Get the proportion as the proportion of incidents (if there are any) for this scenario which are in the target
                    xlws.Cells(xlRow, xlColNum).numberformat = "0.00%"

                    If target.Name.ToUpper = "ALL TARGETS" Then
                        If stepCount = 0 Then
                            ' When the incident sum in column 3 is 0 this writes 0, which keeps
                            ' the share formula from dividing by zero. Otherwise the share is
                            ' in-target over incidents, taken from columns 4 and 3 of this row.
                            If xlws.Cells(xlRow, xlColNum - 2).value = 0 Then
                                xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Value = 0
                            Else
                                xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Formula =
                                    String.Format("={0}{1}/{2}{1}",
                                                  Globals.ExcelColRef(xlColNum - 1),
                                                  xlRow,
                                                  Globals.ExcelColRef(xlColNum - 2))
                            End If

                            xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous

                        Else
                            ' For a scenario the share column sits two past the in-target column
                            ' and four past the incident column. For example, scenario 1's share
                            ' in column 10 divides column 8 by column 6.
                            If xlws.Cells(xlRow, xlColNum - 4).value = 0 Then
                                xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Value = 0
                            Else
                                xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Formula =
                                    String.Format("={0}{1}/{2}{1}",
                                                  Globals.ExcelColRef(xlColNum - 2),
                                                  xlRow,
                                                  Globals.ExcelColRef(xlColNum - 4))
                            End If

                            xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous

                        End If
                    ElseIf stepCount = 0 Then
                        If ((baseScenTotal <> -1) And (baseScenAttendance <> -1)) Then
                            ' When both counts are 0 the share is 0. For example, 45 in target out
                            ' of 60 incidents gives 0.75, written as the text "0.7500".
                            If baseScenTotal = 0 And baseScenAttendance = 0 Then
                                baseScenAttP = 0
                            Else
                                baseScenAttP = baseScenAttendance / baseScenTotal
                            End If

                            'Add to the appropriate sheet
                            xlws.Cells(xlRow, xlColNum) = String.Format("{0:0.0000}", baseScenAttP)

                        End If
                    ElseIf ((otherScenTotal <> -1) And (otherScenAttendance <> -1)) Then
                        If otherScenTotal = 0 And otherScenAttendance = 0 Then
                            scenarioAttAttP = 0
                        Else
                            scenarioAttAttP = otherScenAttendance / otherScenTotal
                        End If

                        'Add to the appropriate sheet
                        xlws.Cells(xlRow, xlColNum) = String.Format("{0:0.0000}", scenarioAttAttP)

                    End If

                    '//Then add difference
                    xlColNum = xlColNum + 1
                    If stepCount > 0 Then
                        xlws.Cells(xlRow, xlColNum) = ""
                        If IsEven Then
                            xlws.Cells(xlRow, xlColNum).Style = "shadedCell"
                        End If
                        xlws.Cells(xlRow, xlColNum).numberformat = "0.00%"

                        '//Add the percentage formula or get the value to put in cell
                        If target.Name.ToUpper = "ALL TARGETS" Then
                            ' The sum-row share difference is a live formula: this scenario's
                            ' share minus the baseline share in column 5. For scenario 1 that is
                            ' column 10 minus column 5.
                            xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Formula =
                                String.Format("={0}{1}-{2}{1}",
                                              Globals.ExcelColRef(xlColNum - 1),
                                              xlRow,
                                              Globals.ExcelColRef(5))
                            xlws.Range(Globals.ExcelColRef(xlColNum) & CStr(xlRow)).Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous

                            ' The names run opposite to the columns: baseAtt reads this scenario's
                            ' share and otherAtt reads the baseline share in column 5. A scenario
                            ' share above the baseline is therefore coloured green and one below
                            ' it red, as for the other share differences.
                            Dim baseAtt As Double = CDbl(xlws.Cells(xlRow, xlColNum - 1).value)
                            Dim otherAtt As Double = CDbl(xlws.Cells(xlRow, 5).value)
                            If otherAtt > baseAtt Then
                                xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
                            End If
                            If otherAtt < baseAtt Then
                                xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
                            End If
                        ElseIf (scenarioAttAttP > -1 And baseScenAttP > -1) Then
                            ' A value of -1 in either share means it was not computed, and the
                            ' cell stays blank. For example, 0.8 against a baseline of 0.75 is
                            ' written as "0.0500". A higher share is green, the reverse of the
                            ' incident colouring.
                            xlws.Cells(xlRow, xlColNum) = String.Format("{0:0.0000}", scenarioAttAttP - baseScenAttP)
                            If scenarioAttAttP > baseScenAttP Then
                                xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Green)
                            End If
                            If scenarioAttAttP < baseScenAttP Then
                                xlws.Range(xlws.Cells(xlRow, xlColNum), xlws.Cells(xlRow, xlColNum)).Font.Color = System.Drawing.ColorTranslator.ToOle(Drawing.Color.Red)
                            End If
                        End If

                        xlColNum = xlColNum + 1
                    End If
                Next

                '//Increment the row 
                xlRow += 1
            End If
        Next

        '//add blank row
        xlws.Cells(xlRow, 1) = ""
        ' xlRow is passed ByRef, so the caller carries on below this blank separator row.
        xlRow += 1


    End Sub


#End Region

End Class
