' Stand-in for Excel's interop library (Microsoft.Office.Interop.Excel): charts as plain objects that keep what is
' set (series, axes, titles, legend, formats, trend lines), embedded on a sheet as chart objects; nothing is drawn.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
    Public Class ChartClass
        Implements Chart
        Friend ReadOnly Book As WorkbookClass
        Friend ReadOnly SeriesList As New List(Of Series)
        Private ReadOnly _axes As New Dictionary(Of String, Axis)
        Private ReadOnly _group As New ChartGroup()
        Private _name As String
        Private _parent As Object

        Friend Sub New(book As WorkbookClass, name As String)
            Me.Book = book
            _name = name
            _parent = book
        End Sub

        Public Property ChartType As XlChartType Implements _Chart.ChartType
        Public Property HasTitle As Boolean Implements _Chart.HasTitle
        Public Property HasLegend As Boolean Implements _Chart.HasLegend
        Public ReadOnly Property ChartTitle As ChartTitle = New ChartTitleClass() Implements _Chart.ChartTitle
        Public ReadOnly Property ChartArea As ChartArea = New ChartAreaClass() Implements _Chart.ChartArea
        Public ReadOnly Property PlotArea As PlotArea = New PlotAreaClass() Implements _Chart.PlotArea
        Public ReadOnly Property Legend As Legend = New LegendClass(Me) Implements _Chart.Legend

        ''' <summary>"Chart1" for a chart sheet; "Sheet1 Chart 1" once embedded.</summary>
        Public ReadOnly Property Name As String Implements _Chart.Name
            Get
                Return _name
            End Get
        End Property

        ''' <summary>The workbook for a chart sheet, the ChartObject that holds it once embedded.</summary>
        Public ReadOnly Property Parent As Object Implements _Chart.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>All series without an index, else the series at that 1-based position or with that name.</summary>
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object Implements _Chart.SeriesCollection
            Dim all As New SeriesCollection(Me)
            Return If(Ref.IsMissing(Index), all, all(Index))
        End Function

        ''' <summary>
        ''' An axis is made on first request for any type and group, so this never fails. Excel
        ''' raises an error when the chart has no such axis, and returns the whole Axes collection
        ''' when no type is given.
        ''' </summary>
        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Object Implements _Chart.Axes
            Dim key = CStr(CInt(Type)) & "," & CInt(AxisGroup)
            If Not _axes.ContainsKey(key) Then _axes(key) = New Axis()
            Return _axes(key)
        End Function

        ''' <summary>
        ''' Index is ignored, and the same single group comes back every time. Excel returns the
        ''' chart's ChartGroups collection when no index is given, and the group at that position
        ''' otherwise.
        ''' </summary>
        Public Function ChartGroups(Optional Index As Object = Nothing) As Object Implements _Chart.ChartGroups
            Return _group
        End Function

        ''' <summary>
        ''' Does nothing; in Excel, Refresh redraws the chart at once.
        ''' </summary>
        Public Sub Refresh() Implements _Chart.Refresh
        End Sub

        Public Sub Deselect() Implements _Chart.Deselect
            If Book.App.ActiveChartValue Is Me Then Book.App.ActiveChartValue = Nothing
        End Sub

        ''' <summary>Embeds the chart on the named worksheet as a new chart object; that sheet becomes active and this the active chart.</summary>
        Public Function Location(Where As XlChartLocation, Optional Name As Object = Nothing) As Chart Implements _Chart.Location
            ' Only embedding is handled. Excel also takes xlLocationAsNewSheet, which moves the
            ' chart to a new chart sheet.
            If Where <> XlChartLocation.xlLocationAsObject Then Throw Ref.Fail()
            Dim sheet = Book.FindSheet(CStr(Name))
            Book.ChartList.Remove(Me)
            If TypeOf _parent Is ChartObject Then DirectCast(_parent, ChartObject).Delete()
            sheet.ChartCounter += 1
            Dim holder As New ChartObject(sheet, Me, "Chart " & sheet.ChartCounter)
            sheet.ChartObjects.Add(holder)
            _parent = holder
            _name = sheet.Name & " " & holder.Name
            Book.ActiveSheetValue = sheet
            Book.App.ActiveChartValue = Me
            Return Me
        End Function
    End Class

    Public Class ChartTitleClass
        Implements ChartTitle
        Public Property Text As String Implements ChartTitle.Text
        Public ReadOnly Property Font As Font = New FontClass() Implements ChartTitle.Font
        Public Property Left As Double Implements ChartTitle.Left
        Public Property Top As Double Implements ChartTitle.Top
        Public Property AutoScaleFont As Object Implements ChartTitle.AutoScaleFont
    End Class

    Public Class ChartAreaClass
        Implements ChartArea
        Public ReadOnly Property Format As ChartFormat = New ChartFormatClass() Implements ChartArea.Format
        Public Property Width As Double = 360 Implements ChartArea.Width
        Public Property Height As Double = 216 Implements ChartArea.Height
    End Class

    Public Class PlotAreaClass
        Implements PlotArea
        Public ReadOnly Property Format As ChartFormat = New ChartFormatClass() Implements PlotArea.Format
        Public ReadOnly Property Border As Border = New BorderClass() Implements PlotArea.Border
        Public Property Top As Double Implements PlotArea.Top
        Public Property Left As Double Implements PlotArea.Left
        Public Property Height As Double Implements PlotArea.Height
        Public Property Width As Double Implements PlotArea.Width
    End Class

    Public Class LegendClass
        Implements Legend
        Private ReadOnly _chart As ChartClass
        Friend Deleted As Integer

        Friend Sub New(chart As ChartClass)
            _chart = chart
        End Sub

        Public Property Position As XlLegendPosition Implements Legend.Position
        Public Property Top As Double Implements Legend.Top
        Public Property Left As Double Implements Legend.Left
        Public Property Width As Double = 60 Implements Legend.Width
        Public ReadOnly Property Border As Border = New BorderClass() Implements Legend.Border
        Public Property Shadow As Boolean Implements Legend.Shadow
        Public ReadOnly Property Font As Font = New FontClass() Implements Legend.Font

        ''' <summary>One entry per series and trend line, less those deleted; without an index, all of them.</summary>
        Public Function LegendEntries(Optional Index As Object = Nothing) As Object Implements Legend.LegendEntries
            ' Entries are only counted, never kept. Two series, one with a trend line, give (1 +
            ' 1) + (1 + 0) = 3. A Delete on any entry drops that to 2, whichever entry it was
            ' called on, where Excel removes that one entry.
            Dim all As New LegendEntries(Me, Math.Max(0, _chart.SeriesList.Sum(Function(s) 1 + s.TrendlineList.Count) - Deleted))
            Return If(Ref.IsMissing(Index), all, all(Index))
        End Function
    End Class

    Public Class LegendEntries
        Private ReadOnly _legend As LegendClass

        Friend Sub New(legend As LegendClass, count As Integer)
            _legend = legend
            Me.Count = count
        End Sub

        Public ReadOnly Property Count As Integer

        Default Public ReadOnly Property Item(Index As Object) As LegendEntry
            Get
                If Not IsNumeric(Index) OrElse CInt(Index) < 1 OrElse CInt(Index) > Count Then Throw Ref.Fail()
                Return New LegendEntry(_legend)
            End Get
        End Property
    End Class

    Public Class LegendEntry
        Private ReadOnly _legend As LegendClass

        Friend Sub New(legend As LegendClass)
            _legend = legend
        End Sub

        Public Sub Delete()
            _legend.Deleted += 1
        End Sub
    End Class

    Public Class ChartFormatClass
        Implements ChartFormat
        Public ReadOnly Property Fill As FillFormat = New FillFormatClass() Implements ChartFormat.Fill
        Public ReadOnly Property Line As LineFormat = New LineFormatClass() Implements ChartFormat.Line
        Public ReadOnly Property Shadow As ShadowFormat = New ShadowFormatClass() Implements ChartFormat.Shadow
    End Class

    Public Class FillFormatClass
        Implements FillFormat
        Public ReadOnly Property ForeColor As ColorFormat = New ColorFormatClass() Implements FillFormat.ForeColor
        Public Property Transparency As Single Implements FillFormat.Transparency
        Public Property Visible As MsoTriState = MsoTriState.msoTrue Implements FillFormat.Visible

        ''' <summary>
        ''' Keeps nothing and changes no property; in Excel, Solid makes the fill a uniform solid
        ''' colour.
        ''' </summary>
        Public Sub Solid() Implements FillFormat.Solid
        End Sub
    End Class

    Public Class ColorFormatClass
        Implements ColorFormat
        Public Property ObjectThemeColor As MsoThemeColorIndex Implements ColorFormat.ObjectThemeColor
        Public Property TintAndShade As Single Implements ColorFormat.TintAndShade
        Public Property Brightness As Single Implements ColorFormat.Brightness
        Public Property RGB As Integer Implements ColorFormat.RGB
    End Class

    Public Class LineFormatClass
        Implements LineFormat
        Public Property Visible As MsoTriState = MsoTriState.msoTrue Implements LineFormat.Visible
        Public ReadOnly Property ForeColor As ColorFormat = New ColorFormatClass() Implements LineFormat.ForeColor
        Public Property Transparency As Single Implements LineFormat.Transparency
        Public Property Style As MsoLineStyle = MsoLineStyle.msoLineSingle Implements LineFormat.Style
        Public Property DashStyle As MsoLineDashStyle = MsoLineDashStyle.msoLineSolid Implements LineFormat.DashStyle
        Public Property Weight As Single = 0.75 Implements LineFormat.Weight
    End Class

    Public Class ShadowFormatClass
        Implements ShadowFormat
        Public Property Type As MsoShadowType Implements ShadowFormat.Type
        Public Property Visible As MsoTriState = MsoTriState.msoFalse Implements ShadowFormat.Visible
        Public Property Style As MsoShadowStyle Implements ShadowFormat.Style
        Public Property Blur As Single Implements ShadowFormat.Blur
        Public Property OffsetX As Single Implements ShadowFormat.OffsetX
        Public Property OffsetY As Single Implements ShadowFormat.OffsetY
        Public Property RotateWithShape As MsoTriState Implements ShadowFormat.RotateWithShape
        Public ReadOnly Property ForeColor As ColorFormat = New ColorFormatClass() Implements ShadowFormat.ForeColor
        Public Property Transparency As Single Implements ShadowFormat.Transparency
        Public Property Size As Single = 100 Implements ShadowFormat.Size
    End Class

    Public Class TrendlineClass
        Implements Trendline
        Public Property Type As XlTrendlineType = XlTrendlineType.xlLinear Implements Trendline.Type
        Public Property Forward As Double Implements Trendline.Forward
        Public Property Order As Integer Implements Trendline.Order
        Public Property Period As Integer Implements Trendline.Period
        Public ReadOnly Property Format As ChartFormat = New ChartFormatClass() Implements Trendline.Format
    End Class

    Public Class SeriesCollection
        Private ReadOnly _chart As ChartClass

        Friend Sub New(chart As ChartClass)
            _chart = chart
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _chart.SeriesList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Series
            Get
                ' Only 1-based numbers are accepted, so a series name throws here; Excel also
                ' finds a series by its name.
                If Not IsNumeric(Index) OrElse CInt(Index) < 1 OrElse CInt(Index) > Count Then Throw Ref.Fail()
                Return _chart.SeriesList(CInt(Index) - 1)
            End Get
        End Property

        Public Function NewSeries() As Series
            Dim added As New Series(_chart)
            _chart.SeriesList.Add(added)
            Return added
        End Function
    End Class

    Public Class Series
        Private ReadOnly _chart As ChartClass
        Private _values As Object
        Friend ReadOnly TrendlineList As New List(Of TrendlineClass)

        Friend Sub New(chart As ChartClass)
            _chart = chart
        End Sub

        Public Property Name As Object
        Public ReadOnly Property Format As ChartFormat = New ChartFormatClass()

        ''' <summary>Kept as set; a reference ("=Sheet1!R2C2:R9C2" or A1) reads back as its cells' values.</summary>
        Public Property Values As Object
            Get
                Return _chart.Book.SeriesValues(_values)
            End Get
            Set(value As Object)
                _values = value
            End Set
        End Property

        Public Property XValues As Object

        Public Function Trendlines() As Trendlines
            Return New Trendlines(Me)
        End Function

        Public Sub Delete()
            _chart.SeriesList.Remove(Me)
        End Sub
    End Class

    Public Class Trendlines
        Private ReadOnly _series As Series

        Friend Sub New(series As Series)
            _series = series
        End Sub

        ''' <summary>
        ''' Takes no arguments, so the type, order, period and forecast must be set on the returned
        ''' line; Excel's Trendlines.Add also accepts them as optional arguments.
        ''' </summary>
        Public Function Add() As Trendline
            Dim line As New TrendlineClass()
            _series.TrendlineList.Add(line)
            Return line
        End Function
    End Class

    Public Class Axis
        Public Property MinimumScale As Object
        Public Property MaximumScale As Object
        Public Property MinimumScaleIsAuto As Object = True
        Public Property MaximumScaleIsAuto As Object = True
        Public Property MinorUnitIsAuto As Object = True
        Public Property MajorUnitIsAuto As Object = True
        Public Property BaseUnitIsAuto As Object = True
        Public Property ReversePlotOrder As Object = False
        Public Property HasMajorGridlines As Object = False
        Public Property HasMinorGridlines As Object = False
        Public Property AxisBetweenCategories As Object = True
        Public Property HasTitle As Object = False
        Public Property HasDisplayUnitLabel As Object = False
        Public Property Crosses As Object
        Public Property DisplayUnit As Object
        Public Property ScaleType As Object
        Public Property TickLabelSpacing As Object = 1
        Public Property TickMarkSpacing As Object = 1
        Public Property Height As Object = 0.0
        Public ReadOnly Property MajorGridlines As New Gridlines()
        Public ReadOnly Property TickLabels As New TickLabels()
        Public ReadOnly Property AxisTitle As New AxisTitle()
        Public ReadOnly Property DisplayUnitLabel As New DisplayUnitLabel()
    End Class

    Public Class TickLabels
        Public ReadOnly Property Font As New FontClass()
        Public Property MultiLevel As Object
        Public Property NumberFormat As Object
        Public Property Orientation As Object
        Public Property AutoScaleFont As Object
    End Class

    Public Class Gridlines
        Public ReadOnly Property Border As New BorderClass()
    End Class

    Public Class AxisTitle
        Public ReadOnly Property Font As New FontClass()
    End Class

    Public Class DisplayUnitLabel
        Public ReadOnly Property Font As New FontClass()
        Public Property Top As Object
    End Class

    Public Class ChartGroup
        Public Property VaryByCategories As Object
        Public Property HasDropLines As Object
        Public Property HasHiLoLines As Object
        Public Property HasSeriesLines As Object
        Public Property HasUpDownBars As Object
        Public Property GapWidth As Object
    End Class

    ''' <summary>A chart embedded on a worksheet; its size is the chart area's.</summary>
    Public Class ChartObject
        Private ReadOnly _sheet As WorksheetClass
        Friend ReadOnly Shape As Shape

        Friend Sub New(sheet As WorksheetClass, chart As ChartClass, name As String)
            _sheet = sheet
            Me.Chart = chart
            Me.Name = name
            Shape = New Shape(Me)
        End Sub

        Public ReadOnly Property Chart As Chart
        Public ReadOnly Property Name As String
        Public Property Top As Double
        Public Property Left As Double
        Public Property Placement As Object

        Public ReadOnly Property Index As Integer
            Get
                Return _sheet.ChartObjects.IndexOf(Me) + 1
            End Get
        End Property

        Public Property Width As Double
            Get
                Return Chart.ChartArea.Width
            End Get
            Set(value As Double)
                Chart.ChartArea.Width = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return Chart.ChartArea.Height
            End Get
            Set(value As Double)
                Chart.ChartArea.Height = value
            End Set
        End Property

        Public Sub Delete()
            _sheet.ChartObjects.Remove(Me)
        End Sub
    End Class

    Public Class Shape
        Private ReadOnly _holder As ChartObject

        Friend Sub New(holder As ChartObject)
            _holder = holder
        End Sub

        ''' <summary>Every shape here holds a chart.</summary>
        Public ReadOnly Property HasChart As MsoTriState = MsoTriState.msoTrue

        Public ReadOnly Property OLEFormat As OLEFormat
            Get
                Return New OLEFormat(_holder)
            End Get
        End Property

        Public Sub Delete()
            _holder.Delete()
        End Sub
    End Class

    Public Class OLEFormat
        Friend Sub New(holder As ChartObject)
            [Object] = holder
        End Sub

        Public ReadOnly Property [Object] As Object
    End Class

    Public Class ShapesClass
        Implements Shapes
        Private ReadOnly _sheet As WorksheetClass

        Friend Sub New(sheet As WorksheetClass)
            _sheet = sheet
        End Sub

        ''' <summary>Over a copy, so a shape can be deleted while they are walked through.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _sheet.ChartObjects.Select(Function(h) h.Shape).ToArray().GetEnumerator()
        End Function
    End Class
End Namespace
