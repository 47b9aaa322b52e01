' Stand-in for Office's core interop library (Microsoft.Office.Core): the enumerations the add-in uses, with Office's values.
Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    Public Enum MsoThemeColorIndex
        msoThemeColorAccent1 = 5
        msoThemeColorBackground1 = 14
        msoThemeColorText2 = 15
    End Enum

    Public Enum MsoLineStyle
        msoLineSingle = 1
    End Enum

    Public Enum MsoLineDashStyle
        msoLineSolid = 1
    End Enum

    Public Enum MsoShadowType
        msoShadow21 = 21
        msoShadow28 = 28
    End Enum

    Public Enum MsoShadowStyle
        msoShadowStyleOuterShadow = 2
    End Enum
End Namespace
