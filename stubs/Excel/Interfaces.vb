' Stand-in for Excel's interop library (Microsoft.Office.Interop.Excel): the interfaces, shaped like Excel's
' (COM-imported, so C# sees their parameterized properties), with the members the add-in calls.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000001")>
    Public Interface _Application
        ReadOnly Property Application As Application
        ReadOnly Property ActiveWorkbook As Workbook
        ReadOnly Property ActiveSheet As Object
        ReadOnly Property ActiveChart As Chart
        ReadOnly Property Worksheets As Sheets
        ReadOnly Property Charts As Sheets
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        ReadOnly Property WorksheetFunction As WorksheetFunction
        ReadOnly Property Version As String
        Property Visible As Boolean
        Property ScreenUpdating As Boolean
        Property ReferenceStyle As XlReferenceStyle
        Function ConvertFormula(Formula As Object, FromReferenceStyle As XlReferenceStyle, Optional ToReferenceStyle As Object = Nothing,
                                Optional ToAbsolute As Object = Nothing, Optional RelativeTo As Object = Nothing) As Object
        Function Run(Optional Macro As Object = Nothing, Optional Arg1 As Object = Nothing, Optional Arg2 As Object = Nothing,
            Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing, Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing,
            Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing, Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing,
            Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing, Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing,
            Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing, Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing,
            Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing, Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing,
            Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing, Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing,
            Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing, Optional Arg29 As Object = Nothing,
            Optional Arg30 As Object = Nothing) As Object
    End Interface

    ''' <summary>
    ''' Excel's Application also inherits AppEvents_Event and names ApplicationClass as its coclass,
    ''' so there it can be made with New and raises events such as WorkbookOpen; this one does
    ''' neither.
    ''' </summary>
    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000002")>
    Public Interface Application
        Inherits _Application
    End Interface

    ''' <summary>
    ''' Members sit here directly; in Excel's interop they belong to _Workbook, which Workbook
    ''' inherits together with its events interface.
    ''' </summary>
    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000003")>
    Public Interface Workbook
        ReadOnly Property Name As String
        ReadOnly Property CodeName As String
        ReadOnly Property VBProject As Microsoft.Vbe.Interop.VBProject
        ReadOnly Property Worksheets As Sheets
        ReadOnly Property ActiveSheet As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000004")>
    Public Interface Sheets
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As Object
        ReadOnly Property _Default(Index As Object) As Object
        Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing,
                     Optional Type As Object = Nothing) As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000005")>
    Public Interface _Worksheet
        Property Name As String
        ReadOnly Property CodeName As String
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        ReadOnly Property Cells As Range
        ReadOnly Property Shapes As Shapes
        Sub Activate()
    End Interface

    ''' <summary>
    ''' Excel's Worksheet also inherits DocEvents_Event, which brings events such as Change and
    ''' SelectionChange; this one brings none.
    ''' </summary>
    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000006")>
    Public Interface Worksheet
        Inherits _Worksheet
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000007")>
    Public Interface Range
        Default ReadOnly Property _Default(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
        ReadOnly Property Cells As Range
        ReadOnly Property Rows As Range
        ReadOnly Property Columns As Range
        ReadOnly Property EntireColumn As Range
        ReadOnly Property Count As Integer
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
        ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing,
                                  Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing,
                                  Optional RelativeTo As Object = Nothing) As String
        ''' <summary>
        ''' A plain property here; in Excel's interop, Value takes an optional RangeValueDataType
        ''' argument, and Value2 is the plain property.
        ''' </summary>
        Property Value As Object
        Property Formula As Object
        ReadOnly Property [End](Direction As XlDirection) As Range
        ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
        ReadOnly Property Font As Font
        ReadOnly Property Interior As Interior
        ReadOnly Property Borders As Borders
        ReadOnly Property FormatConditions As FormatConditions
        Property NumberFormat As Object
        Property ColumnWidth As Object
        Property HorizontalAlignment As Object
        Property VerticalAlignment As Object
        Property WrapText As Object
        Property Orientation As Object
        Property AddIndent As Object
        Property IndentLevel As Object
        Property ShrinkToFit As Object
        Property MergeCells As Object
        Property ReadingOrder As Integer
        ReadOnly Property Top As Object
        ReadOnly Property Left As Object
        ReadOnly Property Width As Object
        Function Clear() As Object
        Function AutoFit() As Object
        Function AutoFilter() As Object
        Function [Select]() As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000008")>
    Public Interface Borders
        Default ReadOnly Property _Default(Index As XlBordersIndex) As Border
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000009")>
    Public Interface Border
        Property LineStyle As Object
        Property Weight As Object
        Property ColorIndex As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000000A")>
    Public Interface Interior
        Property Pattern As Object
        Property TintAndShade As Object
        Property PatternTintAndShade As Object
        Property ColorIndex As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000000B")>
    Public Interface Font
        Property Background As Object
        Property Bold As Object
        Property Color As Object
        Property ColorIndex As Object
        Property FontStyle As Object
        Property Italic As Object
        Property Name As Object
        Property OutlineFont As Object
        Property Shadow As Object
        Property Size As Object
        Property Strikethrough As Object
        Property Subscript As Object
        Property Superscript As Object
        Property TintAndShade As Object
        Property Underline As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000000C")>
    Public Interface FormatConditions
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Object) As Object
        Sub Delete()
        Function AddDatabar() As Object
        Function AddColorScale(ColorScaleType As Integer) As Object
        Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing) As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000000D")>
    Public Interface _Chart
        Property ChartType As XlChartType
        Property HasTitle As Boolean
        Property HasLegend As Boolean
        ReadOnly Property ChartTitle As ChartTitle
        ReadOnly Property ChartArea As ChartArea
        ReadOnly Property PlotArea As PlotArea
        ReadOnly Property Legend As Legend
        ''' <summary>
        ''' Read-only here, while Excel lets code set a chart's name as well.
        ''' </summary>
        ReadOnly Property Name As String
        ReadOnly Property Parent As Object
        Function SeriesCollection(Optional Index As Object = Nothing) As Object
        Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Object
        Function ChartGroups(Optional Index As Object = Nothing) As Object
        Sub Refresh()
        Sub Deselect()
        Function Location(Where As XlChartLocation, Optional Name As Object = Nothing) As Chart
    End Interface

    ''' <summary>
    ''' Excel's Chart also inherits ChartEvents_Event, so handlers for events such as Activate
    ''' attach there, not here.
    ''' </summary>
    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000000E")>
    Public Interface Chart
        Inherits _Chart
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000000F")>
    Public Interface ChartTitle
        Property Text As String
        ReadOnly Property Font As Font
        Property Left As Double
        Property Top As Double
        Property AutoScaleFont As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000010")>
    Public Interface ChartArea
        ReadOnly Property Format As ChartFormat
        Property Width As Double
        Property Height As Double
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000011")>
    Public Interface PlotArea
        ReadOnly Property Format As ChartFormat
        ReadOnly Property Border As Border
        Property Top As Double
        Property Left As Double
        Property Height As Double
        Property Width As Double
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000012")>
    Public Interface Legend
        Property Position As XlLegendPosition
        Property Top As Double
        Property Left As Double
        Property Width As Double
        ReadOnly Property Border As Border
        Property Shadow As Boolean
        ReadOnly Property Font As Font
        Function LegendEntries(Optional Index As Object = Nothing) As Object
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000013")>
    Public Interface ChartFormat
        ReadOnly Property Fill As FillFormat
        ReadOnly Property Line As LineFormat
        ReadOnly Property Shadow As ShadowFormat
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000014")>
    Public Interface FillFormat
        ReadOnly Property ForeColor As ColorFormat
        Property Transparency As Single
        Property Visible As MsoTriState
        Sub Solid()
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000015")>
    Public Interface ColorFormat
        Property ObjectThemeColor As MsoThemeColorIndex
        Property TintAndShade As Single
        Property Brightness As Single
        Property RGB As Integer
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000016")>
    Public Interface LineFormat
        Property Visible As MsoTriState
        ReadOnly Property ForeColor As ColorFormat
        Property Transparency As Single
        Property Style As MsoLineStyle
        Property DashStyle As MsoLineDashStyle
        Property Weight As Single
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000017")>
    Public Interface ShadowFormat
        Property Type As MsoShadowType
        Property Visible As MsoTriState
        Property Style As MsoShadowStyle
        Property Blur As Single
        Property OffsetX As Single
        Property OffsetY As Single
        Property RotateWithShape As MsoTriState
        ReadOnly Property ForeColor As ColorFormat
        Property Transparency As Single
        Property Size As Single
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000018")>
    Public Interface Trendline
        Property Type As XlTrendlineType
        Property Forward As Double
        Property Order As Integer
        Property Period As Integer
        ReadOnly Property Format As ChartFormat
    End Interface

    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-000000000019")>
    Public Interface WorksheetFunction
        Function Count(Arg1 As Object, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing,
            Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing, Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing,
            Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing, Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing,
            Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing, Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing,
            Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing, Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing,
            Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing, Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing,
            Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing, Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing,
            Optional Arg29 As Object = Nothing, Optional Arg30 As Object = Nothing) As Double
        Function Max(Arg1 As Object, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing,
            Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing, Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing,
            Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing, Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing,
            Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing, Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing,
            Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing, Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing,
            Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing, Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing,
            Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing, Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing,
            Optional Arg29 As Object = Nothing, Optional Arg30 As Object = Nothing) As Double
        Function Min(Arg1 As Object, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing,
            Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing, Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing,
            Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing, Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing,
            Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing, Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing,
            Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing, Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing,
            Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing, Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing,
            Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing, Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing,
            Optional Arg29 As Object = Nothing, Optional Arg30 As Object = Nothing) As Double
    End Interface

    ''' <summary>
    ''' Enumeration is all it offers; Excel's Shapes also has Count, Item and methods such as
    ''' AddShape and AddPicture.
    ''' </summary>
    <ComImport, Guid("3C9A7E10-5B2D-4F00-8E61-00000000001A")>
    Public Interface Shapes
        Inherits IEnumerable
    End Interface
End Namespace
