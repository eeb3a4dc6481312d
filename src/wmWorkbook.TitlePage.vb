' Builds the "Title" worksheet of a comparison workbook. Each compared property gets its own
' block, with a base-case row for the current workbook followed by one numbered row per scenario
' workbook. A single row counter walks down the sheet, so each block starts where the previous one
' stopped, and inserting or removing a block shifts everything below it. Scenario cells whose
' value differs from the base case are coloured red, which makes the sheet a quick diff of how the
' workbooks were produced. Columns are autofitted last, after all text is in place.
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Partial Public Class wmWorkbook

    ''' <summary>
    ''' Writes into the supplied worksheet starting at row 1, with Me as the base case and each list
    ''' entry numbered from 1 in list order; an empty list still yields every block, holding
    ''' base-case rows only.
    ''' </summary>
    Private Sub WriteCompareTitlePage(ByVal xlws As Microsoft.Office.Interop.Excel.Worksheet, ByVal scenarios As List(Of wmWorkbook))

        ' Write the generic Excel header for scenarios only

        Dim colTo As Integer = 6

        ' Sheet name
        xlws.Name = "Title"

        ' Title
        Dim row As Integer = 1

        ' Only three workbook types have a comparison title; the heading chosen here is the only
        ' type-specific text apart from the start block below.
        Select Case Me.workbookType
            Case wmWorkbookType.AnalysisAttendanceByTargets
                xlws.Cells(row, 1) = "Comparison of Attendance Analysis By Targets workbooks"
            Case wmWorkbookType.UtilisationByStation
                xlws.Cells(row, 1) = "Comparison of Unit Utilisation by Station workbooks"
            Case wmWorkbookType.AnalysisAttendanceByCoalescedTargets
                xlws.Cells(row, 1) = "Comparison of Attendance Analysis By Coalesced Targets workbooks"
            Case Else
                ' For any other type the sheet is left named "Title" with just this message in A1,
                ' and nothing is merged or autofitted.
                xlws.Cells(row, 1) = "Unknown comparison method"
                Exit Sub
        End Select

        xlws.Range(xlws.Cells(row, 1), xlws.Cells(row, colTo)).Merge()

        ' Date and time
        row = row + 1

        xlws.Cells(row, 1) = "Date:"
        ' Now is read separately for the date and the time, so the two cells come from two clock
        ' readings taken a moment apart.
        xlws.Cells(row, 2) = FormatDateTime(Now, DateFormat.LongDate)

        row = row + 1

        xlws.Cells(row, 1) = "Time:"
        xlws.Cells(row, 2) = FormatDateTime(Now, DateFormat.LongTime)

        ' The two increments leave row 4 blank and put the column headers on row 5, above the base
        ' case on row 6.
        row = row + 1
        row = row + 1

        xlws.Cells(row, 2) = "Table"
        xlws.Cells(row, 3) = "Workbook"

        ' Base case
        row = row + 1

        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.modelName
        ' The workbook path can be long, so it spans columns 3 to colTo while the table name stays
        ' in column 2.
        xlws.Cells(row, 3) = _fileLocation
        xlws.Range(xlws.Cells(row, 3), xlws.Cells(row, colTo)).Merge()

        ' Scenarios
        row = row + 1
        ' Scenario counter; it is reset to 1 before each later block so the same scenario keeps
        ' the same number throughout the sheet.
        Dim i As Integer = 1

        ' After this loop, row points at the first unused row; with two scenarios they fill rows 7
        ' and 8 and row becomes 9.
        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.modelName
            xlws.Cells(row, 3) = sc._fileLocation
            xlws.Range(xlws.Cells(row, 3), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Start from?
        If Me.workbookType = wmWorkbookType.AnalysisAttendanceByCoalescedTargets Then

            ' This increment leaves one blank row; continuing the two-scenario example, "Start"
            ' goes on row 10, the base case on 11 and the scenarios on 12 and 13.
            row = row + 1
            xlws.Cells(row, 2) = "Start"

            row = row + 1
            xlws.Cells(row, 1) = "Base case:"
            xlws.Cells(row, 2) = Me.StartFrom

            row = row + 1
            i = 1

            For Each sc In scenarios

                xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
                xlws.Cells(row, 2) = sc.StartFrom

                ' Red flags a scenario whose start value differs from the base case, so a reader
                ' sees where runs began differently.
                If sc.StartFrom <> Me.StartFrom Then
                    xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
                End If
                row = row + 1
                i = i + 1

            Next

        End If

        ' Inputs?
        Dim bShowModelInputs As Boolean = False

        ' The inputs table is shown when the base case has callouts set, or otherwise when at
        ' least one scenario has a table name; other base-case fields play no part in this
        ' decision.
        If Not IsNothing(Me.ModelCallouts) Then
            bShowModelInputs = True
        Else
            ' Look for any scenarios having a loaded model
            For Each sc In scenarios
                If Not IsNothing(sc.modelName) Then
                    bShowModelInputs = True
                End If
            Next
        End If

        If bShowModelInputs Then

            ' With two scenarios and no start block, the headers land on row 10, the base case on
            ' 11 and the scenarios on 12 and 13, leaving row at 14.
            row = row + 1

            xlws.Cells(row, 1) = "Inputs"
            xlws.Cells(row, 2) = "Table"
            xlws.Cells(row, 3) = "Callouts"
            xlws.Cells(row, 4) = "Appliances"
            xlws.Cells(row, 5) = "Stations"
            xlws.Cells(row, 6) = "Routing"

            row = row + 1

            xlws.Cells(row, 1) = "Base case:"

            ' Base-case cells are written only when a value is present, so a missing input leaves
            ' its cell empty.
            If Not IsNothing(Me.modelName) Then
                xlws.Cells(row, 2) = Me.modelName
            End If
            If Not IsNothing(Me.ModelCallouts) Then
                xlws.Cells(row, 3) = Me.ModelCallouts
            End If
            If Not IsNothing(Me.ModelAppliances) Then
                xlws.Cells(row, 4) = Me.ModelAppliances
            End If
            If Not IsNothing(Me.ModelStations) Then
                xlws.Cells(row, 5) = Me.ModelStations
            End If
            If Not IsNothing(Me.ModelRouting) Then
                xlws.Cells(row, 6) = Me.ModelRouting
            End If

            row = row + 1
            i = 1


            For Each sc In scenarios

                xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
                ' Unlike in the base case, the scenario table name is written without a presence
                ' check.
                xlws.Cells(row, 2) = sc.modelName

                If Not IsNothing(sc.ModelCallouts) Then
                    xlws.Cells(row, 3) = sc.ModelCallouts
                    ' Each input column is compared with the base-case value in the same column
                    ' and coloured red on a mismatch; a scenario with no value for a column is
                    ' neither written nor compared.
                    If ModelCallouts <> sc.ModelCallouts Then
                        xlws.Range(xlws.Cells(row, 3), xlws.Cells(row, 3)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
                    End If
                End If
                If Not IsNothing(sc.ModelAppliances) Then
                    xlws.Cells(row, 4) = sc.ModelAppliances
                    If ModelAppliances <> sc.ModelAppliances Then
                        xlws.Range(xlws.Cells(row, 4), xlws.Cells(row, 4)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
                    End If
                End If
                If Not IsNothing(sc.ModelStations) Then
                    xlws.Cells(row, 5) = sc.ModelStations
                    If ModelStations <> sc.ModelStations Then
                        xlws.Range(xlws.Cells(row, 5), xlws.Cells(row, 5)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
                    End If
                End If
                If Not IsNothing(sc.ModelRouting) Then
                    xlws.Cells(row, 6) = sc.ModelRouting
                    If ModelRouting <> sc.ModelRouting Then
                        xlws.Range(xlws.Cells(row, 6), xlws.Cells(row, 6)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
                    End If
                End If

                row = row + 1
                i = i + 1

            Next
        End If

        ' Filters
        row = row + 1
        ' Every filter block below follows one pattern: a blank row, a label in column 1, a
        ' base-case row, then one row per scenario, each value merged across columns 2 to colTo.
        xlws.Cells(row, 1) = "Filters"

        ' Date range
        row = row + 1
        ' The second increment leaves a blank row between the "Filters" heading and the first
        ' label; continuing the example with row at 14, "Filters" lands on row 15 and "Date range"
        ' on row 17, with the base case on 18.
        row = row + 1

        xlws.Cells(row, 1) = "Date range"
        row = row + 1

        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.FilterDateRange
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterDateRange
            ' The colour is applied to column 2 before the merge; column 2 is the top-left cell of
            ' the merged area, so its red text shows in the merged cell.
            If sc.FilterDateRange <> Me.FilterDateRange Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            ' Merging gives the filter text, which may be long, the combined width of columns 2 to
            ' colTo.
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Spatial filter
        row = row + 1
        xlws.Cells(row, 1) = "Spatial filter"

        row = row + 1
        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.FilterSpatial
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterSpatial
            If sc.FilterSpatial <> Me.FilterSpatial Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Incident type filter
        row = row + 1
        ' Actual and original incident type filters are written as separate blocks, so each is
        ' compared against the base case on its own.
        xlws.Cells(row, 1) = "Actual Incident Type"

        row = row + 1
        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.FilterActualIncidentType
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterActualIncidentType
            If sc.FilterActualIncidentType <> Me.FilterActualIncidentType Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Incident type filter
        row = row + 1
        xlws.Cells(row, 1) = "Original Incident Type"

        row = row + 1
        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.FilterOriginalIncidentType
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterOriginalIncidentType
            If sc.FilterOriginalIncidentType <> Me.FilterOriginalIncidentType Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Appliance type filter
        row = row + 1
        xlws.Cells(row, 1) = "Appliance Type"

        row = row + 1
        xlws.Cells(row, 1) = "Base case:"
        ' The block is labelled "Appliance Type" but shows the vehicle-class filter value.
        xlws.Cells(row, 2) = Me.FilterVehicleClass
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterVehicleClass
            If sc.FilterVehicleClass <> Me.FilterVehicleClass Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Station filter
        row = row + 1
        xlws.Cells(row, 1) = "Stations"

        row = row + 1
        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.FilterStations
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterStations
            If sc.FilterStations <> Me.FilterStations Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            row = row + 1
            i = i + 1

        Next

        ' Life risk filter
        row = row + 1
        xlws.Cells(row, 1) = "Life Risk"

        row = row + 1
        xlws.Cells(row, 1) = "Base case:"
        xlws.Cells(row, 2) = Me.FilterLifeRisks
        xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

        row = row + 1
        i = 1

        For Each sc In scenarios

            xlws.Cells(row, 1) = String.Format("Scenario {0}:", i)
            xlws.Cells(row, 2) = sc.FilterLifeRisks
            If sc.FilterLifeRisks <> Me.FilterLifeRisks Then
                xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, 2)).Font.Color = ColorTranslator.ToOle(Drawing.Color.Red)
            End If
            xlws.Range(xlws.Cells(row, 2), xlws.Cells(row, colTo)).Merge()

            ' After this final loop, row sits one past the last scenario line; nothing more is
            ' written before the columns are autofitted.
            row = row + 1
            i = i + 1

        Next

        ' Autofit
        xlws.Columns.AutoFit()


    End Sub


End Class
