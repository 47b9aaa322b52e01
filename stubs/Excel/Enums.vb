' Stand-in for Excel's interop library (Microsoft.Office.Interop.Excel): the enumerations the add-in uses, with Excel's values.
Namespace Microsoft.Office.Interop.Excel
    Public Enum Constants
        xlAutomatic = -4105
        xlBoth = 1
        xlBottom = -4107
        xlContext = -5002
        xlGeneral = 1
        xlNone = -4142
        xlRight = -4152
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
    End Enum

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    ''' <summary>
    ''' Excel also defines xlLocationAsNewSheet = 1 and xlLocationAutomatic = 3; with only this
    ''' member here, Location can be asked for nothing but embedding.
    ''' </summary>
    Public Enum XlChartLocation
        xlLocationAsObject = 2
    End Enum

    Public Enum XlChartType
        xlLine = 4
        xlColumnClustered = 51
        xlStockHLC = 88
        xlStockOHLC = 89
    End Enum

    Public Enum XlConditionValueTypes
        xlConditionValueLowestValue = 1
        xlConditionValueHighestValue = 2
        xlConditionValuePercentile = 5
    End Enum

    Public Enum XlDataBarAxisPosition
        xlDataBarAxisAutomatic = 0
    End Enum

    Public Enum XlDataBarBorderType
        xlDataBarBorderSolid = 1
    End Enum

    Public Enum XlDataBarFillType
        xlDataBarFillGradient = 1
    End Enum

    Public Enum XlDataBarNegativeColorType
        xlDataBarColor = 0
    End Enum

    Public Enum XlDirection
        xlDown = -4121
    End Enum

    Public Enum XlFormatConditionOperator
        xlGreater = 5
        xlLess = 6
    End Enum

    Public Enum XlFormatConditionType
        xlCellValue = 1
    End Enum

    Public Enum XlLegendPosition
        xlLegendPositionTop = -4160
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlDot = -4118
    End Enum

    Public Enum XlPlacement
        xlMove = 2
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
        xlR1C1 = -4150
    End Enum

    Public Enum XlTrendlineType
        xlExponential = 5
        xlLinear = -4132
        xlLogarithmic = -4133
        xlMovingAvg = 6
        xlPolynomial = 3
        xlPower = 4
    End Enum

    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
    End Enum
End Namespace
