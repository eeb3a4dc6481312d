' Part of the Excel stand-in (Microsoft.Office.Interop.Excel and Microsoft.Office.Core): the
' enumerations the plug-in names, with Excel's values.
Namespace Microsoft.Office.Interop.Excel
    Public Enum XlFileFormat
        xlExcel5 = 39
        xlOpenXMLWorkbook = 51
    End Enum
    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum
    Public Enum XlLineStyle
        xlContinuous = 1
        xlDouble = -4119
    End Enum
    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
    End Enum
    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignRight = -4152
        xlHAlignLeft = -4131
    End Enum
    Public Enum XlVAlign
        xlVAlignCenter = -4108
        xlVAlignTop = -4160
    End Enum
    Public Enum Constants
        xlCenter = -4108
    End Enum
    Public Enum XlOrientation
        xlUpward = -4171
    End Enum
    Public Enum XlRowCol
        xlColumns = 2
    End Enum
    Public Enum XlDataLabelsType
        xlDataLabelsShowNone = -4142
        xlDataLabelsShowValue = 2
    End Enum
    Public Enum XlChartType
        xlLine = 4
        xlColumnClustered = 51
    End Enum
    Public Enum XlLegendPosition
        xlLegendPositionRight = -4152
    End Enum
    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum
    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum
    Public Enum XlTickLabelOrientation
        xlTickLabelOrientationUpward = -4171
    End Enum
End Namespace

Namespace Microsoft.Office.Core
    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
    End Enum
    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum
    Public Enum MsoLineDashStyle
        msoLineSolid = 1
        msoLineRoundDot = 3
        msoLineSysDash = 10
    End Enum
End Namespace
