' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' Only the members the project uses, with Excel's values.
    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlVAlign
        xlVAlignTop = -4160
    End Enum

    Public Enum XlPattern
        xlPatternSolid = 1
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
    End Enum

    Public Enum XlBordersIndex
        xlEdgeBottom = 9
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
    End Enum

    Public Enum XlEnableSelection
        xlNoSelection = -4142
    End Enum

End Namespace
