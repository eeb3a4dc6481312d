' Builds the attendance comparison worksheet, where a base case block of columns sits beside one
' block per scenario workbook. The header, ruler, title, border and width routines each work out
' the same layout. The base case block starts at column 4 and is 5 columns wide, each scenario
' block is 9 wide, or 10 with the extra appliance scope column, and coalesced targets move every
' block one column left and make each one narrower. Row writers take rowNo ByRef and advance it,
' so calls follow each other down the sheet. Small classes compare items by value, and helpers
' query SQLite and write durations.
Imports Talbenor.SIS.GisLink.Library
Imports System.Data.SQLite
Imports Microsoft.Office.Interop
Imports System.Text

Partial Public Class wmWorkbook

    ''' <summary>
    ''' Writes two rows, a title row ("Base Case", "Scenario n") and a file name row beneath it,
    ''' each block merged across its columns, and leaves rowNo two rows lower. With no options and
    ''' three scenarios, the base case covers columns 4 to 8, and scenario i starts at 4 + 5 + (i −
    ''' 1) × 9, giving columns 9, 18 and 27.
    ''' </summary>
    Private Sub _writeCompareAttendanceMainHeader(ByVal xlws As Excel.Worksheet, ByVal scenarios As List(Of wmWorkbook),
                                                  ByRef rowNo As Integer,
                                                  Optional ByVal extraApplianceScopeColumn As Boolean = False,
                                                  Optional ByVal coalescedTargets As Boolean = False)
        'Need to write the basecase Title and File names 
        'Depending on the options we have: Appliance scope & Targets
        ' appliance-scope-extra-column (" f ") option
        ' target (" e ")
        ' target-coalesce (" e " &" f ")
        ' appliance-scope-extra-column + target-coalesce (" e " &" f ")
        Dim colNo As Integer = 4
        ' Base case block width: Target, Callouts, In Target, % and Mean, the same titles
        ' _writeCompareAttendanceColumnTitles writes for i = 0.
        Dim scenarioTargetsSpan As Integer = 5
        ' Scenario block width: the five base case columns plus four delta columns.
        Dim scenariosSpan As Integer = 9
        If extraApplianceScopeColumn Then
            scenariosSpan += 1
        End If
        ' These values adjust all three, keeping the extra-column increase above.
        If coalescedTargets Then
            ' Coalesced targets drop the Position column (column 3) and the Target column, so
            ' blocks start one column earlier and are each one column narrower.
            colNo = 3
            scenarioTargetsSpan -= 1
            scenariosSpan -= 1
        End If

        'First the basecase/fileName of current workbookobject
        xlws.Cells(rowNo, colNo) = "Base Case"
        xlws.Cells(rowNo, colNo).Style = "shadedCell"
        xlws.Range(Globals.ExcelColRef(colNo) & rowNo.ToString).Font.Bold = True
        xlws.Range(xlws.Cells(rowNo, colNo), xlws.Cells(rowNo, colNo + scenarioTargetsSpan - 1)).Merge()
        For i As Integer = 1 To scenarios.Count
            ' The base case is always shaded and only even scenarios are, so shaded and plain
            ' blocks alternate across the sheet.
            Dim shadeCell As Boolean = (((i Mod 2) = 0)) ' shade even numbers
            Dim scenarioNumber = i
            Dim colNumber As Integer = colNo + scenarioTargetsSpan + ((scenarioNumber - 1) * scenariosSpan)
            xlws.Cells(rowNo, colNumber) = String.Format("Scenario {0}", scenarioNumber)
            If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
            xlws.Range(Globals.ExcelColRef(colNumber) & rowNo.ToString).Font.Bold = True
            xlws.Range(xlws.Cells(rowNo, colNumber), xlws.Cells(rowNo, colNumber + (scenariosSpan - 1))).Merge()
        Next

        'Now the filenames of all scenario workbooks
        rowNo += 1 'next row

        ' Only the file name part of each workbook's path is written, and scenarios are held from
        ' index zero, hence scenarioNumber − 1.
        xlws.Cells(rowNo, colNo) = Utils.GetFileNameFromFullPath(_fileLocation)
        xlws.Cells(rowNo, colNo).Style = "shadedCell"
        xlws.Range(Globals.ExcelColRef(colNo) & rowNo.ToString).Font.Bold = True
        xlws.Range(xlws.Cells(rowNo, colNo), xlws.Cells(rowNo, colNo + scenarioTargetsSpan - 1)).Merge()
        For i As Integer = 1 To scenarios.Count
            Dim shadeCell As Boolean = (((i Mod 2) = 0)) ' shade even numbers
            Dim scenarioNumber = i
            Dim colNumber As Integer = colNo + scenarioTargetsSpan + ((scenarioNumber - 1) * scenariosSpan)
            xlws.Cells(rowNo, colNumber) = Utils.GetFileNameFromFullPath(scenarios(scenarioNumber - 1)._fileLocation)
            If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
            xlws.Range(Globals.ExcelColRef(colNumber) & rowNo.ToString).Font.Bold = True
            xlws.Range(xlws.Cells(rowNo, colNumber), xlws.Cells(rowNo, colNumber + (scenariosSpan - 1))).Merge()
        Next
        rowNo += 1 ' next row
    End Sub
    ''' <summary>
    ''' Labels the row "Not matched to base case" in merged columns 1 to 3 and draws a double top
    ''' border from column 1 to maxCol. It then moves rowNo down two rows, leaving one blank row.
    ''' maxCol counts from column 8, the last base case column: two scenarios of span 9 give 8 + 18
    ''' = 26. There is no coalesced option here, so the width is always worked out from column 8.
    ''' </summary>
    Private Sub _writeCompareAttendanceBasecaseRuler(ByVal xlws As Excel.Worksheet,
                                                     ByVal numScenarios As Integer,
                                                     ByRef rowNo As Integer,
                                                     Optional ByVal extraApplianceScopeColumn As Boolean = False)
        'Have to include the options and target combos
        'target-basic = scenariosSpan = 9
        'extraApplianceScopeColumn = add 1 more col
        Dim scenariosSpan As Integer = 9
        If extraApplianceScopeColumn Then
            scenariosSpan += 1
        End If
        Dim maxCol As Integer = 8 + (numScenarios * scenariosSpan)
        xlws.Cells(rowNo, 1) = "Not matched to base case"

        xlws.Range(xlws.Cells(rowNo, 1), xlws.Cells(rowNo, maxCol)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlDouble
        xlws.Range(xlws.Cells(rowNo, 1), xlws.Cells(rowNo, 3)).Merge()
        rowNo += 2
    End Sub
    ''' <summary>
    ''' Writes one row of titles: Scope, Target Category and, unless targets are coalesced, Position
    ''' in columns 1 to 3, then the titles for each block. Block i = 0 is the base case and gets no
    ''' delta (∆) or extra Scope columns, while blocks 1 to numScenarios get both. The number of
    ''' titles per block must equal the spans the header and border routines use, or the columns
    ''' will not line up.
    ''' </summary>
    Private Sub _writeCompareAttendanceColumnTitles(ByVal xlws As Excel.Worksheet,
                                                    ByVal numScenarios As Integer,
                                                    ByRef rowNo As Integer,
                                                    Optional ByVal extraApplianceScopeColumn As Boolean = False,
                                                    Optional ByVal coalescedTargets As Boolean = False)

        'There could be (1+NumcenarioScenariosSpans)-1 
        'Scope (string)
        '' There is also the appliance-scope-extra-column option
        'Target (int)
        '' There is also the target-coalesce option
        'Callouts/Incidents (int)
        'Delta Callouts (int)
        'In Target (int)
        'Delta In Target (int)
        '% (numeric 2 dp)
        'Delta % (numeric 2dp)
        'Mean (string - timespan not compatible with excel 
        'Delta Mean (string  - timespan not compatible with excel)
        'Starting column
        Dim colNo As Integer = 4
        Dim scenarioTargetsSpan As Integer = 5
        Dim scenariosSpan As Integer = 9
        If extraApplianceScopeColumn Then
            scenariosSpan += 1
        End If
        If coalescedTargets Then
            colNo = 3
            scenarioTargetsSpan -= 1
            scenariosSpan -= 1
        End If
        ' Coalesced rows count incidents rather than callouts, so the two count titles change with
        ' the option.
        Dim calloutText As String = "Callouts"
        If coalescedTargets Then calloutText = "Incidents"
        xlws.Cells(rowNo, 1) = "Scope"
        xlws.Cells(rowNo, 2) = "Target Category"

        'Position
        If Not coalescedTargets Then xlws.Cells(rowNo, 3) = "Position"

        For i As Integer = 0 To numScenarios
            ' Here i = 0 is the base case, so the shading covers the base case and even scenarios,
            ' the same as the header rows.
            Dim shadeCell As Boolean = (((i Mod 2) = 0)) ' shade even numbers
            Dim colNumber As Integer = colNo
            ' Same start column formula as the header; colNumber then moves right by one for each
            ' title written.
            If i > 0 Then colNumber = colNo + scenarioTargetsSpan + (((i - 1) * scenariosSpan))

            ' The extra Scope title is the first column of each scenario block and is not used for
            ' the base case.
            If extraApplianceScopeColumn AndAlso i > 0 Then
                'This is an extra scope option 
                xlws.Cells(rowNo, colNumber) = "Scope"
                If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
                colNumber += 1
            End If
            'Target
            If Not coalescedTargets Then
                xlws.Cells(rowNo, colNumber) = "Target"
                If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
                colNumber += 1
            End If
            'Callouts
            xlws.Cells(rowNo, colNumber) = calloutText
            If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
            colNumber += 1
            'Delta Calloutrs i=0 meeans no delta
            If i > 0 Then
                xlws.Cells(rowNo, colNumber) = "∆ " & calloutText
                If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
                colNumber += 1
            End If
            'In Target
            xlws.Cells(rowNo, colNumber) = "In Target"
            If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
            colNumber += 1
            'Delta In Target i=0 means no delta
            If i > 0 Then
                xlws.Cells(rowNo, colNumber) = "∆ In Target"
                If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
                colNumber += 1
            End If
            '%
            xlws.Cells(rowNo, colNumber) = "%"
            If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
            xlws.Cells(rowNo, colNumber).HorizontalAlignment = Excel.Constants.xlCenter
            colNumber += 1
            'Delta %
            If i > 0 Then
                xlws.Cells(rowNo, colNumber) = "∆ %"
                If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
                xlws.Cells(rowNo, colNumber).HorizontalAlignment = Excel.Constants.xlCenter
                colNumber += 1
            End If
            'Mean
            xlws.Cells(rowNo, colNumber) = "Mean"
            If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
            xlws.Cells(rowNo, colNumber).HorizontalAlignment = Excel.Constants.xlCenter
            colNumber += 1
            'Delta Mean
            If i > 0 Then
                xlws.Cells(rowNo, colNumber) = "∆ Mean"
                If shadeCell Then xlws.Cells(rowNo, colNumber).Style = "shadedCell"
                xlws.Cells(rowNo, colNumber).HorizontalAlignment = Excel.Constants.xlCenter
                colNumber += 1
            End If
        Next
        rowNo += 1 ' next row
    End Sub
    ''' <summary>
    ''' Outlines each block with a continuous border from startRowNo down to endRowNo − 1, since
    ''' endRowNo is exclusive. With no options, block 0 covers columns 4 to 8 and block 1 covers
    ''' columns 9 to 17.
    ''' </summary>
    Private Sub _writeCompareAttendanceBorders(ByVal xlws As Excel.Worksheet, ByVal numScenarios As Integer, ByVal startRowNo As Integer, ByVal endRowNo As Integer,
                                               Optional ByVal extraApplianceScopeColumn As Boolean = False,
                                               Optional ByVal coalescedTargets As Boolean = False)
        'The options here
        Dim colNo As Integer = 4
        Dim scenarioTargetsSpan As Integer = 5
        Dim scenariosSpan As Integer = 9
        If extraApplianceScopeColumn Then
            scenariosSpan += 1
        End If
        If coalescedTargets Then
            colNo = 3
            scenarioTargetsSpan -= 1
            scenariosSpan -= 1
        End If
        'Draw a border around each workbook
        For i As Integer = 0 To numScenarios
            Dim colNumber As Integer = colNo

            If i > 0 Then colNumber = colNo + scenarioTargetsSpan + (((i - 1) * scenariosSpan))

            ' Builds an A1-style range address: start column and startRowNo, a colon, then the end
            ' column and endRowNo − 1.
            Dim rngAdd As New StringBuilder()
            rngAdd.Append(Globals.ExcelColRef(colNumber))
            rngAdd.Append(startRowNo.ToString)
            rngAdd.Append(":")
            ' Scenario blocks end scenariosSpan − 1 columns after their start, and the base case
            ' ends scenarioTargetsSpan − 1 columns after its start.
            If i > 0 Then
                rngAdd.Append(Globals.ExcelColRef(colNumber + scenariosSpan - 1))
            Else
                rngAdd.Append(Globals.ExcelColRef(colNumber + scenarioTargetsSpan - 1))
            End If
            rngAdd.Append((endRowNo - 1).ToString)
            xlws.Range(rngAdd.ToString).BorderAround2(Excel.XlLineStyle.xlContinuous)
        Next
    End Sub
    ''' <summary>
    ''' Acts only when column 1 is wider than 20: it caps column 1 at 20 and sets each column 8 + i
    ''' × span to 20 for i = 0 to numScenarios. Without coalesced targets these are the last column
    ''' of each block, which is Mean for the base case and ∆ Mean for scenarios. This routine takes
    ''' no coalesced option.
    ''' </summary>
    Private Sub _writeCompareAttendanceColumnAdjust(ByVal xlws As Excel.Worksheet, ByVal numScenarios As Integer, ByVal extraApplianceScopeColumn As Boolean)
        Dim scenariosSpan = 9
        If extraApplianceScopeColumn Then scenariosSpan = 10
        If CInt(xlws.Columns(1).columnWidth) > 20 Then
            xlws.Columns(1).columnWidth = 20
            For i As Integer = 0 To numScenarios
                ' Sets columns 8, 8 + span, 8 + 2 * span and so on. For example, two scenarios of
                ' span 9 give columns 8, 17 and 26.
                Dim colNo = 8 + (i * scenariosSpan)
                xlws.Columns(colNo).columnWidth = 20
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sum the column cell values and change colour to red if positiveIsRed is true else green
    ''' </summary>
    ''' <param name="xlws">The Excel worksheet</param>
    ''' <param name="startRow">Range start row (inclusive)</param>
    ''' <param name="endRow">Range end row (exclusive)</param>
    ''' <param name="colno">Column number to sum</param>
    ''' <param name="positiveIsRed">Set to true if positive value denotes legger call outs (aka negative), 
    ''' and set to false if positive value denotes fewer callouts</param>
    ''' <remarks></remarks>
    Private Sub _sumAndColour(ByVal xlws As Excel.Worksheet, ByVal startRow As Integer, ByVal endRow As Integer, ByVal colno As Integer, positiveIsRed As Boolean)
        ' endRow is the row just below the data, so the formula sums startRow to endRow − 1. For
        ' example, startRow 5 and endRow 10 in column 3 put the sum of rows 5 to 9 into row 10.
        xlws.Range(Globals.ExcelColRef(colno) & endRow).Formula = String.Format("=Sum({0}{1}:{0}{2})", Globals.ExcelColRef(colno), startRow, endRow - 1)
        xlws.Range(Globals.ExcelColRef(colno) & endRow).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
        Try
            ' Reads the total back from the cell. If CInt cannot convert it, the exception is
            ' caught and ignored, and the font keeps its default colour. A total of exactly zero
            ' is left uncoloured as well.
            Dim cellValue As Integer = CInt(xlws.Cells(endRow, colno).value)
            If cellValue > 0 Then
                If positiveIsRed Then
                    xlws.Range(xlws.Cells(endRow, colno), xlws.Cells(endRow, colno)).Font.Color = System.Drawing.ColorTranslator.ToOle(Color.Red)
                Else
                    xlws.Range(xlws.Cells(endRow, colno), xlws.Cells(endRow, colno)).Font.Color = System.Drawing.ColorTranslator.ToOle(Color.Green)
                End If

            End If
            If cellValue < 0 Then
                If positiveIsRed Then
                    xlws.Range(xlws.Cells(endRow, colno), xlws.Cells(endRow, colno)).Font.Color = System.Drawing.ColorTranslator.ToOle(Color.Green)
                Else
                    xlws.Range(xlws.Cells(endRow, colno), xlws.Cells(endRow, colno)).Font.Color = System.Drawing.ColorTranslator.ToOle(Color.Red)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Compares targets by value: two instances are equal when Name and Position both match and
    ''' both are exactly this type. The constructor sets the read-only auto-properties through their
    ''' backing fields _Name and _Position. VB names are case-insensitive, so it can write them as
    ''' _name and _position.
    ''' </summary>
    Private Class attendanceTarget
        Sub New(ByVal targetName As String, ByVal targetPosition As Integer)
            _name = targetName
            _position = targetPosition
        End Sub
        Public ReadOnly Property Name As String = Nothing
        Public ReadOnly Property Position As Integer = 0
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If Not Me.GetType() Is obj.GetType() Then
                Return False
            End If
            Dim castedObj As attendanceTarget = DirectCast(obj, attendanceTarget)
            Return (Me.Name = castedObj.Name) And (Me.Position = castedObj.Position)
        End Function
    End Class
    ''' <summary>
    ''' Compares items by value: equal only when WorkBookId, Scope and ScopeType all match and the
    ''' types are identical. WorkBookId is −1 unless the constructor sets it.
    ''' </summary>
    Private Class processedItem
        Sub New(ByVal workBookId As Integer, ByVal scope As String, ByVal scopeType As String)
            _workBookId = workBookId
            _scope = scope
            _scopeType = scopeType
        End Sub
        Public ReadOnly Property Scope As String = Nothing
        Public ReadOnly Property ScopeType As String = Nothing
        Public ReadOnly Property WorkBookId As Integer = -1
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If Not Me.GetType() Is obj.GetType() Then
                Return False
            End If
            Dim castedObj As processedItem = DirectCast(obj, processedItem)
            Return (Me.WorkBookId = castedObj.WorkBookId) And (Me.Scope = castedObj.Scope) And (Me.ScopeType = castedObj.ScopeType)
        End Function
    End Class

    ''' <summary>
    ''' Returns 0 if scenario historic
    ''' 1 if scenario is model
    ''' 2 if scenario contains mixture or historic and model appliances
    ''' -1 if an error has occurred
    ''' </summary>
    ''' <param name="sqlCommand"></param>
    ''' <param name="workBookId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _workBookApplianceHistoric(ByVal sqlCommand As SQLiteCommand, ByVal workBookId As Integer) As Integer
        ' Stays −1 when the query returns no rows, or a single value that is neither HISTORIC nor
        ' MODEL.
        Dim result As Integer = (-1)
        ' GROUP BY returns each ApplianceHistoric value once, so retValues ends up holding the
        ' distinct values for this workbook's APPLIANCE rows.
        sqlCommand.CommandText = "SELECT ApplianceHistoric FROM tblCompAtt WHERE workBookId=@workBookId AND ScopeType='APPLIANCE' GROUP BY ApplianceHistoric"
        ' The parameter is added on each call and removed in Finally, so the shared command can be
        ' reused without a leftover @workBookId.
        Dim workBookIdParameter As SQLiteParameter = sqlCommand.Parameters.AddWithValue("@workBookId", workBookId)
        Dim retValues As New List(Of String)
        Dim dataReader As SQLiteDataReader = sqlCommand.ExecuteReader()
        Try
            If dataReader.HasRows Then
                While dataReader.Read()
                    If Not retValues.Contains(dataReader.GetString(0)) Then retValues.Add(dataReader.GetString(0))
                End While
            End If
        Finally
            ' The reader is closed before the command's parameters are changed or the command runs
            ' again.
            dataReader.Close()
            sqlCommand.Parameters.Remove(workBookIdParameter)
        End Try
        If retValues.Count = 1 AndAlso retValues(0) = "HISTORIC" Then result = 0
        If retValues.Count = 1 AndAlso retValues(0) = "MODEL" Then result = 1
        ' Any two or more distinct values count as a mixture, whatever the values are.
        If (retValues.Count > 1) Then result = 2
        Return result
    End Function

    ''' <summary>
    ''' Writes a duration given in fractional days as time text and picks the hh:mm:ss or mm:ss
    ''' display format. For example, 0.01 days is 864 seconds with Hours 0, so the cell gets the
    ''' mm:ss format and the text 00:14:24.
    ''' </summary>
    Private Sub FormatTime(ByVal xlws As Excel.Worksheet, ByVal rowNo As Integer, ByVal ColNo As Integer, ByVal DecimalDays As Double)

        Dim tSpan As TimeSpan = TimeSpan.FromDays(DecimalDays)
        ' TimeSpan.Hours is the hour part left after whole days are taken out (0 to 23), and it
        ' alone decides which format is used.
        If tSpan.Hours > 0 Then
            xlws.Cells(rowNo, ColNo).NumberFormat = "hh:mm:ss"
            xlws.Cells(rowNo, ColNo) = String.Format("{0:00}:{1:00}:{2:00}", tSpan.Hours, tSpan.Minutes, tSpan.Seconds)
        Else
            xlws.Cells(rowNo, ColNo).NumberFormat = "mm:ss"
            xlws.Cells(rowNo, ColNo) = String.Format("00:{0:00}:{1:00}", tSpan.Minutes, tSpan.Seconds)
        End If
    End Sub

End Class
