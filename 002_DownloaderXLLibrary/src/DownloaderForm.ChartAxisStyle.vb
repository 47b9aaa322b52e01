' Builds a price chart on a worksheet from the column positions that ReadHeaderPositions finds for
' a data block, and can add a volume column chart directly beneath it. The interval code picks the
' chart form. One code gives a three-series xlStockHLC chart, another gives a four-series
' xlStockOHLC chart, and the remaining codes, which are accepted in pairs, give a single xlLine
' series. Each series is bound through late-bound CallByName calls whose property names come from
' StringTable. The value axis is then padded by 5% around the data. The chart is placed to the
' right of the data, and its geometry is reused to size and place the volume chart below it. Any
' exception ends the work with a message box, and whatever was already drawn stays on the sheet.
Imports AxdlLibrary
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits Form

    ' ------------------------------------------------------------------
    '
    ' Graico bandamento
    '
    ' ------------------------------------------------------------------
    Private Sub ApplyChartAxisStyle(ByVal Still As String, ByVal DataName As String, ByVal columnCount As Integer, ByVal IntervalV As String, ByVal LenData2 As Long, ByVal PositionToChart As Long, ByRef wksAppend As Excel.Worksheet)
        ' Chart1 is the price chart and Chart2 the volume chart; both start as Nothing, and the
        ' code relies on CreateChart assigning them before the series collections are touched.
        Dim Chart1, Chart2 As Excel.Chart
        ' Two brightness values: index 0 is used for every chart-area fill and index 1 for every
        ' plot-area fill. Only the two styles in the Select below assign it, so with any other
        ' style it stays Nothing and the first fill step raises an exception that ends in the
        ' message box.
        Dim ForeBright As Double()
        Dim Titolo As String
        Dim indexChar As Integer
        ' Largest value of the volume series, used only to choose the display unit of the volume
        ' axis.
        Dim MaxVolumeC As Double
        Dim i As Integer
        ' Padded bounds written to the price chart's value axis and also handed to
        ' ApplyTrendlineFormat.
        Dim MaxValueC, MinValueC As Double
        ' MaxLen tracks the largest worksheet column among the header entries used, and it picks
        ' the column of the cell acted on after each chart is finished.
        Dim k, MaxLen As Integer
        Dim HighCell As String
        Dim NumMaxColumns As Integer
        ' FirstRowForChart and NumMaxColumns are used as series indexes, not rows: the first
        ' selects the series that gives the axis minimum, the second the series that gives the
        ' maximum.
        Dim FirstRowForChart, LastRowForChart, ColChart As Integer
        Dim columnWidth As Double
        Dim NumCOlChart As Integer
        Dim seriesC As Object
        Dim xAxis As Object
        Dim axisBorderC As Object
        ' Numeric form of the Excel version string; from version 12 up, existing series are
        ' cleared before new ones are added.
        Dim VersioneExcel As Decimal
        Dim TitoloKey As String
        Dim displayUnit As Integer
        Dim StartPeriodX As Integer
        Dim EndPeriodX As Integer
        Dim chartTop As Double
        Dim columnLeft As Double
        ' Z and the Riquadro values hold the price chart's bottom edge, height share, left and
        ' width, so the volume chart can be stacked under it.
        Dim Z, RiquadroX, RiquadroY, RiquadroPos As Double
        ' Count of numeric points in the minimum series, compared later with the moving-average
        ' period.
        Dim whichColumnExist As Integer
        Dim RowName As String
        ' Theme colour for chart-area and plot-area fills, replaced per style in the Select below.
        Dim ThemeforeColor As MsoThemeColorIndex
        ' Theme colour for the volume plot-area border line; it is never changed.
        Dim ThemeforeColorChar As MsoThemeColorIndex
        Dim Titoloprov As String
        Dim LenData As Integer
        Dim PosLabel As Integer
        Dim seriesFormatC, myFormatFill, myShadowC, chartParentC, displayLabelC As Object

        ' Every step runs inside one Try, so a failure part way leaves any shapes already created
        ' or deleted as they are.
        Try


            Chart1 = Nothing
            Chart2 = Nothing
            ForeBright = Nothing
            displayUnit = 0
            Titoloprov = Nothing
            ' TitoloKey names the volume chart: it is the shape name deleted before the volume
            ' chart is rebuilt and the text of that chart's title.
            TitoloKey = Still & StringTable.GetString(-635233692)
            indexChar = 0
            ThemeforeColor = MsoThemeColorIndex.msoThemeColorAccent1
            ThemeforeColorChar = MsoThemeColorIndex.msoThemeColorBackground1

            ' Sfondo esterno
            Select Case _chartStyleIndex
                ' Dark style darkens the outer area (brightness -0.5) and lightens the plot area
                ' (0.8) on the Text2 theme colour; Light uses 0.4 and 0.8 on Accent1.
                Case DownloaderXLManager.IndexChartStill.IndexStyleChartDark
                    ForeBright = New Double() {-0.5, 0.8000000119}
                    ThemeforeColor = MsoThemeColorIndex.msoThemeColorText2
                Case DownloaderXLManager.IndexChartStill.IndexStyleChartLight
                    ForeBright = New Double() {0.400000006, 0.8000000119}
                    ThemeforeColor = MsoThemeColorIndex.msoThemeColorAccent1
            End Select
            whichColumnExist = 0


            ' Val later reads the leading number of this value, so a version string such as "16.0"
            ' compares as 16 against 12.
            VersioneExcel = AxdlLibrary.Utils.ToNumber(MyExcelProperties.MyExcel.Application.Version)

            ' Upper-casing lets every interval comparison below match regardless of the caller's
            ' casing; IntervalV is ByVal, so the caller's string is unchanged.
            IntervalV = UCase(IntervalV)

            ' cellName(0) is used as a name string, and entries 1 and up are arrays of (first row,
            ' last row, column). Entry 1 is the column shared by every series, entries 2 to 5 and
            ' 9 are the priced columns, and entry 6 may be Nothing when there is no volume column.
            Dim cellName As Object = ReadHeaderPositions(Still & StringTable.GetString(-635233676) & IntervalV & StringTable.GetString(-635233891), DataName, columnCount)
            ' wksAppend is ByRef, so when the caller passes Nothing the active sheet replaces it
            ' and the caller receives that sheet too.
            If wksAppend Is Nothing Then
                wksAppend = MyExcelProperties.MyExcel.ActiveWorkbook.ActiveSheet
            End If
            RowName = cellName(0)

            ' Chooses the shape name to clear before drawing. The two stock codes keep the header
            ' name; each other pair of codes uses Still plus its own suffix, and the last pair
            ' uses Still alone, matching the titles set in the second Select.
            Select Case IntervalV
                Case StringTable.GetString(-635233757)
                    RowName = cellName(0)
                Case StringTable.GetString(-635233746)
                    RowName = cellName(0)
                Case Else
                    If IntervalV = StringTable.GetString(-635233653) Or IntervalV = StringTable.GetString(-635232412) Then
                        RowName = Still & StringTable.GetString(-635233636)
                    End If
                    If IntervalV = StringTable.GetString(-635233618) Or IntervalV = StringTable.GetString(-635232388) Then
                        RowName = Still & StringTable.GetString(-635233601)
                    End If
                    If IntervalV = StringTable.GetString(-635233615) Or IntervalV = StringTable.GetString(-635232396) Then
                        RowName = Still & StringTable.GetString(-635233597)
                    End If
                    If IntervalV = StringTable.GetString(-635233578) Or IntervalV = StringTable.GetString(-635232372) Then
                        RowName = Still & StringTable.GetString(-635233562)
                    End If
                    If IntervalV = StringTable.GetString(-635233545) Or IntervalV = StringTable.GetString(-635232690) Then
                        RowName = Still
                    End If
            End Select
            ' Shapes carrying RowName are removed before CreateChart runs, so the new chart is not
            ' drawn over one with the same name.
            DeleteShapesNamed(wksAppend, RowName)
            CreateChart(wksAppend.Name, Chart1, 4)

            With MyExcelProperties.MyExcel

                ' The first code binds entries 3 to 5 as three series, the second binds entries 2
                ' to 5 as four series, and every other code binds one entry chosen by i.
                Select Case IntervalV
                    Case StringTable.GetString(-635233757)
                        indexChar = 3
                        Titoloprov = Still & StringTable.GetString(-635235068)
                        ' Clearing first means the series count starts from zero, so the loop
                        ' below decides exactly which series exist.
                        If Val(VersioneExcel) >= 12 Then
                            ClearChartSeries(Chart1)
                        End If
                        For i = 1 To 3
                            ' A series is added only while the collection holds fewer than i, so
                            ' SeriesCollection(i) is always present when it is read a few lines
                            ' down.
                            If CallByName(Chart1.SeriesCollection, StringTable.GetString(-635234302), CallType.Get) < i Then
                                CallByName(Chart1.SeriesCollection, StringTable.GetString(-635235049), CallType.Method)
                            End If
                            ' Each priced series starts at its own header row, while every series
                            ' shares the end row and column of entry 1.
                            StartPeriodX = cellName(i + 2)(0)
                            EndPeriodX = cellName(1)(0)
                            k = cellName(i + 2)(2)
                            If k > MaxLen Then
                                MaxLen = k
                            End If
                            ' A non-numeric cell at the header row is treated as a title and
                            ' skipped. For example, text in row 5 moves that range's start to row
                            ' 6; a number in row 5 keeps it at 5.
                            If Not IsNumeric(CallByName(wksAppend.Cells(EndPeriodX, cellName(1)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                                EndPeriodX = EndPeriodX + 1
                            End If
                            If Not IsNumeric(CallByName(wksAppend.Cells(StartPeriodX, cellName(i + 2)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                                StartPeriodX = StartPeriodX + 1
                            End If
                            ' HighCell is the raw cell content at the entry's header row and
                            ' column, assigned to the series through a third late-bound property.
                            HighCell = CallByName(wksAppend.Cells(cellName(i + 2)(0), cellName(i + 2)(2)), StringTable.GetString(-635233887), CallType.Get)

                            seriesC = Chart1.SeriesCollection(i)
                            ' Text built from the sheet name, the adjusted start row of entry 1,
                            ' its column and its last row, assigned to the series through a
                            ' late-bound property named in the string table.
                            CallByName(seriesC, StringTable.GetString(-635235033), CallType.Let,
                                StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & EndPeriodX & StringTable.GetString(-635232372) &
                                cellName(1)(2) & StringTable.GetString(-635235002) & cellName(1)(1) & StringTable.GetString(-635232372) & cellName(1)(2))
                            ' The same text pattern built for the series' own column, from its
                            ' adjusted start row to its last row.
                            CallByName(seriesC, StringTable.GetString(-635234979), CallType.Let,
                                StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & StartPeriodX & StringTable.GetString(-635232372) &
                                cellName(i + 2)(2) & StringTable.GetString(-635235002) & cellName(i + 2)(1) & StringTable.GetString(-635232372) & cellName(i + 2)(2))
                            CallByName(seriesC, StringTable.GetString(-635233046), CallType.Let, HighCell)
                            seriesC = Nothing
                        Next i
                        ' Excel's high-low-close stock type reads the series in the order they
                        ' were added, so the order of entries 3, 4 and 5 matters.
                        Chart1.ChartType = Excel.XlChartType.xlStockHLC
                        If cellName(1)(1) - cellName(1)(0) < 10 Then
                            LenData = 400
                        Else
                            If cellName(1)(1) - cellName(1)(0) < 100 Then
                                LenData = 100
                            Else
                                LenData = 0
                            End If
                        End If

                        ConfigureChartGroup(Chart1, 0, False)

                        ' With this order, series 1 is entry 3 and gives the axis maximum, and
                        ' series 2 is entry 4 and gives the minimum.
                        NumMaxColumns = 1
                        FirstRowForChart = 2
                        LastRowForChart = 4
                    Case StringTable.GetString(-635233746)
                        indexChar = 4
                        Titoloprov = Still & StringTable.GetString(-635234992)

                        If Val(VersioneExcel) >= 12 Then
                            ClearChartSeries(Chart1)
                        End If

                        For i = 1 To 4
                            If CallByName(Chart1.SeriesCollection, StringTable.GetString(-635234302), CallType.Get) < i Then
                                CallByName(Chart1.SeriesCollection, StringTable.GetString(-635235049), CallType.Method)
                            End If
                            StartPeriodX = cellName(i + 1)(0)
                            EndPeriodX = cellName(1)(0)
                            k = cellName(i + 1)(2)
                            If k > MaxLen Then
                                MaxLen = k
                            End If
                            If Not IsNumeric(CallByName(wksAppend.Cells(EndPeriodX, cellName(1)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                                EndPeriodX = EndPeriodX + 1
                            End If
                            If Not IsNumeric(CallByName(wksAppend.Cells(StartPeriodX, cellName(i + 1)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                                StartPeriodX = StartPeriodX + 1
                            End If
                            HighCell = CallByName(wksAppend.Cells(cellName(i + 1)(0), cellName(i + 1)(2)), StringTable.GetString(-635233887), CallType.Get)

                            seriesC = Chart1.SeriesCollection(i)
                            CallByName(seriesC, StringTable.GetString(-635235033), CallType.Let,
                                StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & EndPeriodX & StringTable.GetString(-635232372) &
                                cellName(1)(2) & StringTable.GetString(-635235002) & cellName(1)(1) & StringTable.GetString(-635232372) & cellName(1)(2))
                            CallByName(seriesC, StringTable.GetString(-635234979), CallType.Let,
                                StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & StartPeriodX & StringTable.GetString(-635232372) &
                                cellName(i + 1)(2) & StringTable.GetString(-635235002) & cellName(i + 1)(1) & StringTable.GetString(-635232372) & cellName(i + 1)(2))
                            CallByName(seriesC, StringTable.GetString(-635233046), CallType.Let, HighCell)
                            seriesC = Nothing
                        Next i
                        ' The open-high-low-close type needs four series in order, which is why
                        ' this branch reads entries 2 to 5.
                        Chart1.ChartType = Excel.XlChartType.xlStockOHLC

                        ' LenData is chosen from the row span of entry 1: rows 2 to 8 (span 6)
                        ' give 400, rows 2 to 50 (span 48) give 100, and 100 rows or more give 0.
                        ' The value is then passed to ConfigureChartGroup.
                        If cellName(1)(1) - cellName(1)(0) < 10 Then
                            LenData = 400
                        Else
                            If cellName(1)(1) - cellName(1)(0) < 100 Then
                                LenData = 100
                            Else
                                LenData = 0
                            End If
                        End If

                        ConfigureChartGroup(Chart1, LenData, True)

                        ' Series 2 here is entry 3 and series 3 is entry 4, so the axis bounds
                        ' come from the same header entries as in the three-series case.
                        NumMaxColumns = 2
                        FirstRowForChart = 3
                        LastRowForChart = 5
                    ' Each pair of interval codes picks header entry 2, 3, 4, 5 or 9 for the
                    ' single line series and a title made from Still and a suffix.
                    Case Else
                        If IntervalV = StringTable.GetString(-635233653) Or IntervalV = StringTable.GetString(-635232412) Then
                            i = 2
                            Titoloprov = Still & StringTable.GetString(-635233636)
                        End If
                        If IntervalV = StringTable.GetString(-635233618) Or IntervalV = StringTable.GetString(-635232388) Then
                            i = 3
                            Titoloprov = Still & StringTable.GetString(-635233601)
                        End If
                        If IntervalV = StringTable.GetString(-635233615) Or IntervalV = StringTable.GetString(-635232396) Then
                            i = 4
                            Titoloprov = Still & StringTable.GetString(-635233597)
                        End If
                        If IntervalV = StringTable.GetString(-635233578) Or IntervalV = StringTable.GetString(-635232372) Then
                            i = 5
                            Titoloprov = Still & StringTable.GetString(-635233562)
                        End If
                        If IntervalV = StringTable.GetString(-635233545) Or IntervalV = StringTable.GetString(-635232690) Then
                            i = 9
                            Titoloprov = Still
                        End If
                        indexChar = 1
                        If Not IsNumeric(cellName(1)(0)) Then
                            EndPeriodX = cellName(1)(0) + 1
                        Else
                            EndPeriodX = cellName(1)(0)
                        End If
                        StartPeriodX = cellName(i)(0)
                        EndPeriodX = cellName(1)(0)
                        k = cellName(i)(2)
                        If k > MaxLen Then
                            MaxLen = k
                        End If
                        If Not IsNumeric(CallByName(wksAppend.Cells(EndPeriodX, cellName(1)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                            EndPeriodX = EndPeriodX + 1
                        End If
                        If Not IsNumeric(CallByName(wksAppend.Cells(StartPeriodX, cellName(i)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                            StartPeriodX = StartPeriodX + 1
                        End If
                        HighCell = CallByName(wksAppend.Cells(cellName(i)(0), cellName(i)(2)), StringTable.GetString(-635233887), CallType.Get)

                        ' The single-series path clears old series only after the row checks, then
                        ' makes sure one series exists before binding it.
                        If Val(VersioneExcel) >= 12 Then
                            ClearChartSeries(Chart1)
                        End If
                        If CallByName(Chart1.SeriesCollection, StringTable.GetString(-635234302), CallType.Get) < 1 Then
                            CallByName(Chart1.SeriesCollection, StringTable.GetString(-635235049), CallType.Method)
                        End If
                        seriesC = Chart1.SeriesCollection(1)
                        CallByName(seriesC, StringTable.GetString(-635235033), CallType.Let,
                            StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & EndPeriodX & StringTable.GetString(-635232372) &
                            cellName(1)(2) & StringTable.GetString(-635235002) & cellName(1)(1) & StringTable.GetString(-635232372) & cellName(1)(2))
                        CallByName(seriesC, StringTable.GetString(-635234979), CallType.Let,
                            StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & StartPeriodX & StringTable.GetString(-635232372) &
                            cellName(i)(2) & StringTable.GetString(-635235002) & cellName(i)(1) & StringTable.GetString(-635232372) & cellName(i)(2))
                        CallByName(seriesC, StringTable.GetString(-635233046), CallType.Let, HighCell)
                        seriesC = Nothing
                        Chart1.ChartType = Excel.XlChartType.xlLine

                        If cellName(1)(1) - cellName(1)(0) < 10 Then
                            LenData = 400
                        Else
                            If cellName(1)(1) - cellName(1)(0) < 100 Then
                                LenData = 100
                            Else
                                LenData = 0
                            End If
                        End If

                        ' With only one series, both axis bounds come from series 1.
                        NumMaxColumns = 1
                        FirstRowForChart = 1
                        LastRowForChart = 2
                End Select

                ' Setting Chart Titles
                With Chart1
                    ' Titoloprov becomes the title; for the stock cases it was set at the top of
                    ' their branches.
                    .HasTitle = True
                    .ChartTitle.Text = Titoloprov
                    .HasLegend = True
                End With

                ' Outer chart area takes ForeBright(0) and the plot area ForeBright(1), both solid
                ' and opaque in the style's theme colour.
                With Chart1.ChartArea.Format.Fill
                    With .ForeColor
                        .ObjectThemeColor = ThemeforeColor
                        .TintAndShade = 0
                        .Brightness = ForeBright(0)
                    End With
                    .Transparency = 0
                    .Solid()
                End With

                ' Chart Area
                With Chart1.PlotArea
                    With .Format.Fill
                        .Visible = MsoTriState.msoTrue
                        .ForeColor.ObjectThemeColor = ThemeforeColor
                        .ForeColor.TintAndShade = 0
                        .ForeColor.Brightness = ForeBright(1)
                        .Transparency = 0
                        .Solid()
                    End With
                End With

                ' WorksheetFunction.Count counts only the numeric entries of what the late-bound
                ' series property returns, so blank or text cells are not included.
                whichColumnExist = CInt(.Application.WorksheetFunction.Count(CallByName(Chart1.SeriesCollection(FirstRowForChart), StringTable.GetString(-635234979), CallType.Get)))
                MinValueC = .Application.WorksheetFunction.Min(CallByName(Chart1.SeriesCollection(FirstRowForChart), StringTable.GetString(-635234979), CallType.Get))
                ' The minimum is always pushed downward: 200 becomes 190, and -50 becomes -52.5. A
                ' minimum of 0 stays 0.
                If MinValueC > 0 Then
                    MinValueC = MinValueC * 0.95
                Else
                    MinValueC = MinValueC * 1.05
                End If
                MaxValueC = .Application.WorksheetFunction.Max(CallByName(Chart1.SeriesCollection(NumMaxColumns), StringTable.GetString(-635234979), CallType.Get))
                ' The maximum is always pushed upward: 300 becomes 315, and -10 becomes -9.5.
                If MaxValueC > 0 Then
                    MaxValueC = MaxValueC * 1.05
                Else
                    MaxValueC = MaxValueC * 0.95
                End If

                ' Set Chart Values
                ' Vertical axis
                xAxis = Chart1.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)

                ' This code sets the minimum and maximum values on the value axis.
                CallByName(xAxis, StringTable.GetString(-635234974), CallType.Let, MinValueC)
                CallByName(xAxis, StringTable.GetString(-635234929), CallType.Let, MaxValueC)
                ' The remaining late-bound settings on the price value axis come from the string
                ' table, followed by a hairline continuous border on the same axis.
                CallByName(xAxis, StringTable.GetString(-635234916), CallType.Let, True)
                CallByName(xAxis, StringTable.GetString(-635234906), CallType.Let, True)
                CallByName(xAxis, StringTable.GetString(-635234896), CallType.Let, Excel.Constants.xlAutomatic)
                CallByName(xAxis, StringTable.GetString(-635234878), CallType.Let, False)
                CallByName(xAxis, StringTable.GetString(-635234837), CallType.Let, Excel.Constants.xlNone)
                CallByName(xAxis, StringTable.GetString(-635234823), CallType.Let, True)
                CallByName(xAxis, StringTable.GetString(-635235327), CallType.Let, False)
                axisBorderC = CallByName(CallByName(xAxis, StringTable.GetString(-635235287), CallType.Get), StringTable.GetString(-635235276), CallType.Get)
                CallByName(axisBorderC, StringTable.GetString(-635234146), CallType.Let, Excel.XlBorderWeight.xlHairline)
                CallByName(axisBorderC, StringTable.GetString(-635234162), CallType.Let, Excel.XlLineStyle.xlContinuous)
                axisBorderC = Nothing
                xAxis = Nothing

                ' Shared helpers apply axis styling, an 8-point value-axis font and plot-area
                ' placement; the volume chart calls the same helpers with other arguments.
                StyleChartAxes(Chart1, True)
                StyleValueAxisFont(Chart1, 8)
                With Chart1.Legend
                    .Position = Excel.XlLegendPosition.xlLegendPositionTop
                End With

                PositionPlotArea(Chart1, 0, 0)

                ' This is the same set of ten codes as the single-series branch, so only the line
                ' chart gets the Text2 fill darkened by -0.25 and the msoShadow21 shadow on its
                ' series.
                If IntervalV = StringTable.GetString(-635233653) Or IntervalV = StringTable.GetString(-635232412) Or
                   IntervalV = StringTable.GetString(-635233618) Or IntervalV = StringTable.GetString(-635232388) Or
                   IntervalV = StringTable.GetString(-635233615) Or IntervalV = StringTable.GetString(-635232396) Or
                   IntervalV = StringTable.GetString(-635233578) Or IntervalV = StringTable.GetString(-635232372) Or
                   IntervalV = StringTable.GetString(-635233545) Or IntervalV = StringTable.GetString(-635232690) Then
                    seriesC = Chart1.SeriesCollection(1)
                    myFormatFill = CallByName(CallByName(seriesC, StringTable.GetString(-635235257), CallType.Get), StringTable.GetString(-635235238), CallType.Get)
                    CallByName(myFormatFill, StringTable.GetString(-635235217), CallType.Let, True)
                    CallByName(CallByName(myFormatFill, StringTable.GetString(-635235231), CallType.Get), StringTable.GetString(-635235215), CallType.Let, MsoThemeColorIndex.msoThemeColorText2)
                    CallByName(CallByName(myFormatFill, StringTable.GetString(-635235231), CallType.Get), StringTable.GetString(-635235174), CallType.Let, 0)
                    CallByName(CallByName(myFormatFill, StringTable.GetString(-635235231), CallType.Get), StringTable.GetString(-635235161), CallType.Let, -0.25)
                    CallByName(myFormatFill, StringTable.GetString(-635235146), CallType.Let, 0)
                    myFormatFill = Nothing
                    CallByName(CallByName(CallByName(seriesC, StringTable.GetString(-635235257), CallType.Get), StringTable.GetString(-635235133), CallType.Get), StringTable.GetString(-635234066), CallType.Let, MsoShadowType.msoShadow21)
                    seriesC = Nothing
                End If
                StyleChartTitle(Chart1, TitleChartSize)
                ' Title position and font scaling are set after StyleChartTitle, so these values
                ' are the ones the price chart keeps.
                With Chart1.ChartTitle
                    .Left = 18
                    .Top = 0
                    .AutoScaleFont = True
                End With
                StyleLegend(Chart1)
                ' The volume column counts toward MaxLen even when ShowVolume is off, as long as
                ' entry 6 exists.
                If cellName(6) IsNot Nothing Then
                    k = cellName(6)(2)
                    If k > MaxLen Then
                        MaxLen = k
                    End If
                End If
                Titolo = ExtractSuffixAfterSeparator(Chart1.Name)
                NumCOlChart = CallByName(Chart1.Parent, StringTable.GetString(-635235114), CallType.Get)
                ' Moves the chart top back one row. A title row 5 that was skipped to 6 returns to
                ' 5, and a numeric row 5 becomes 4; row 1 is left as is.
                If StartPeriodX > 1 Then
                    StartPeriodX = StartPeriodX - 1
                End If
                chartTop = 0
                Z = 0
                ColChart = 1
                With wksAppend
                    ' The horizontal position is read from row 1 in the column found by adding
                    ' columnCount to the column of addressOutput.
                    ColChart = .Range(addressOutput).Column
                    ' The chart's top is taken from column 1 of the row chosen above, so the chart
                    ' lines up with that worksheet row.
                    chartTop = CallByName(.Cells(StartPeriodX, 1), StringTable.GetString(-635235094), CallType.Get)
                    columnLeft = CallByName(.Cells(1, columnCount + ColChart), StringTable.GetString(-635235104), CallType.Get)
                    columnWidth = CallByName(.Cells(1, columnCount), StringTable.GetString(-635235083), CallType.Get)
                End With
                ' The dark style also recolours the axes white through FormatChartAxes.
                If _chartStyleIndex = DownloaderXLManager.IndexChartStill.IndexStyleChartDark Then
                    FormatChartAxes(Chart1, RGB(255, 255, 255))
                End If

                chartParentC = Chart1.Parent
                CallByName(chartParentC, StringTable.GetString(-635235094), CallType.Let, chartTop)
                ' The offset adds three parts: the value read from row 1 in column columnCount +
                ' ColChart, the value read from column columnCount with the property that later takes
                ' WithChart, and the caller's LenData2.
                CallByName(chartParentC, StringTable.GetString(-635235104), CallType.Let, columnLeft + columnWidth + LenData2)
                ' Width and height come from the WithChart and HeightChart members, not from the
                ' data.
                CallByName(chartParentC, StringTable.GetString(-635235083), CallType.Let, WithChart)
                CallByName(chartParentC, StringTable.GetString(-635234551), CallType.Let, HeightChart)
                ' Z is the bottom edge of the price chart, where the volume chart's top is placed
                ' later.
                Z = CallByName(chartParentC, StringTable.GetString(-635235094), CallType.Get) + CallByName(chartParentC, StringTable.GetString(-635234551), CallType.Get)
                ' The volume chart height is two parts in 3.5 of the price chart: a height of 350
                ' gives Int(200) = 200, and 300 gives Int(171.43) = 171.
                RiquadroY = Int(CallByName(chartParentC, StringTable.GetString(-635234551), CallType.Get) * 2 / 3.5)
                RiquadroPos = CallByName(chartParentC, StringTable.GetString(-635235104), CallType.Get)
                RiquadroX = CallByName(chartParentC, StringTable.GetString(-635235083), CallType.Get)
                ' xlMove makes the chart move with the cells it sits on without being resized by
                ' them.
                CallByName(chartParentC, StringTable.GetString(-635234532), CallType.Let, Excel.XlPlacement.xlMove)
                chartParentC = Nothing

                ' This code sets the minimum and maximum values on the value axis.
                xAxis = Chart1.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                ' The same padded bounds are written to the value axis a second time, after the
                ' chart has been styled, sized and moved.
                CallByName(xAxis, StringTable.GetString(-635234974), CallType.Let, MinValueC)
                CallByName(xAxis, StringTable.GetString(-635234929), CallType.Let, MaxValueC)
                xAxis = Nothing

                ' No trendline is applied when the order is 1, the period is -1 and
                ' CInt(_useDateRange) is -1 (the value VB gives for True). A positive period adds
                ' one only when it is below the count of numeric points; for example, 20 with 15
                ' points adds none. Every other combination adds it.
                If _trendLineOrder = 1 And _movingAveragePeriod = -1 And CInt(_useDateRange) = -1 Then

                ElseIf _movingAveragePeriod > 0 Then
                    If _movingAveragePeriod < whichColumnExist Then
                        ApplyTrendlineFormat(Chart1, indexChar, MinValueC, MaxValueC)
                    End If
                Else
                    ApplyTrendlineFormat(Chart1, indexChar, MinValueC, MaxValueC)
                End If
                With Chart1
                    ' Refresh redraws the chart after all changes, and Deselect leaves nothing
                    ' selected on it.
                    .Refresh()
                    .Deselect()
                End With

                ' A late-bound method is invoked on the cell at row StartPeriodX in column MaxLen,
                ' the rightmost column used by the series.
                CallByName(wksAppend.Cells(StartPeriodX, MaxLen), StringTable.GetString(-635234516), CallType.Method)

                ' ********************************************************
                ' *
                ' * Volume chart
                ' *
                ' ********************************************************
                If ShowVolume Then

                    ' Entry 6 must exist for the volume chart, and its two rows and its column
                    ' must all be positive before anything is drawn.
                    If cellName(6) IsNot Nothing Then
                        i = 6
                        ' The old volume chart, found by TitoloKey, is deleted before the position
                        ' check, so it is removed even when no new one is drawn.
                        DeleteShapesNamed(wksAppend, TitoloKey)

                        If cellName(i)(0) > 0 And cellName(i)(1) > 0 And cellName(i)(2) > 0 Then

                            CreateChart(wksAppend.Name, Chart2, 51)

                            If Val(VersioneExcel) >= 12 Then
                                ClearChartSeries(Chart2)
                            End If
                            If CallByName(Chart2.SeriesCollection, StringTable.GetString(-635234302), CallType.Get) < 1 Then
                                CallByName(Chart2.SeriesCollection, StringTable.GetString(-635235049), CallType.Method)
                            End If
                            ' The volume series is bound with the same row-skipping and
                            ' text-building steps as the price series, using entry 6 and the
                            ' shared entry 1.
                            StartPeriodX = cellName(i)(0)
                            EndPeriodX = cellName(1)(0)
                            k = cellName(i)(2)
                            If k > MaxLen Then
                                MaxLen = k
                            End If
                            If Not IsNumeric(CallByName(wksAppend.Cells(EndPeriodX, cellName(1)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                                EndPeriodX = EndPeriodX + 1
                            End If
                            If Not IsNumeric(CallByName(wksAppend.Cells(StartPeriodX, cellName(i)(2)), StringTable.GetString(-635233887), CallType.Get)) Then
                                StartPeriodX = StartPeriodX + 1
                            End If
                            HighCell = CallByName(wksAppend.Cells(cellName(i)(0), cellName(i)(2)), StringTable.GetString(-635233887), CallType.Get)

                            seriesC = Chart2.SeriesCollection(1)
                            CallByName(seriesC, StringTable.GetString(-635235033), CallType.Let,
                                StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & EndPeriodX & StringTable.GetString(-635232372) &
                                cellName(1)(2) & StringTable.GetString(-635235002) & cellName(1)(1) & StringTable.GetString(-635232372) & cellName(1)(2))
                            CallByName(seriesC, StringTable.GetString(-635234979), CallType.Let,
                                StringTable.GetString(-635235015) & wksAppend.Name & StringTable.GetString(-635235024) & StartPeriodX & StringTable.GetString(-635232372) &
                                cellName(i)(2) & StringTable.GetString(-635235002) & cellName(i)(1) & StringTable.GetString(-635232372) & cellName(i)(2))
                            CallByName(seriesC, StringTable.GetString(-635233046), CallType.Let, HighCell)
                            seriesC = Nothing

                            ' The volume chart uses the same fills as the price chart, plus a
                            ' plot-area border in Background1 darkened by -0.5.
                            With Chart2.ChartArea.Format.Fill
                                With .ForeColor
                                    .ObjectThemeColor = ThemeforeColor
                                    .TintAndShade = 0
                                    .Brightness = ForeBright(0)
                                End With
                                .Transparency = 0
                                .Solid()
                            End With

                            With Chart2.PlotArea
                                With .Format.Fill
                                    .Visible = MsoTriState.msoTrue
                                    .ForeColor.ObjectThemeColor = ThemeforeColor
                                    .ForeColor.TintAndShade = 0
                                    .ForeColor.Brightness = ForeBright(1)
                                    .Transparency = 0
                                    .Solid()
                                End With
                                With .Format.Line
                                    .Visible = MsoTriState.msoTrue
                                    .ForeColor.ObjectThemeColor = ThemeforeColorChar
                                    .ForeColor.TintAndShade = 0
                                    .ForeColor.Brightness = -0.5
                                    .Transparency = 0
                                End With
                                .Format.Line.Style = MsoLineStyle.msoLineSingle
                            End With

                            ' The series fill is set to solid RGB(255,153,0). The shadow gets
                            ' preset msoShadow21, the outer style, black colour and the numbers 3,
                            ' 1.4142135624 twice, 0.6 and 100, each through string-table
                            ' properties.
                            seriesFormatC = CallByName(Chart2.SeriesCollection(1), StringTable.GetString(-635235257), CallType.Get)
                            myFormatFill = CallByName(seriesFormatC, StringTable.GetString(-635234497), CallType.Get)
                            CallByName(myFormatFill, StringTable.GetString(-635235217), CallType.Let, True)
                            CallByName(CallByName(myFormatFill, StringTable.GetString(-635235231), CallType.Get), StringTable.GetString(-635234508), CallType.Let, RGB(255, 153, 0))
                            CallByName(myFormatFill, StringTable.GetString(-635235146), CallType.Let, 0)
                            CallByName(myFormatFill, StringTable.GetString(-635234486), CallType.Method)
                            myFormatFill = Nothing
                            myShadowC = CallByName(seriesFormatC, StringTable.GetString(-635235133), CallType.Get)
                            CallByName(myShadowC, StringTable.GetString(-635234066), CallType.Let, MsoShadowType.msoShadow21)
                            CallByName(myShadowC, StringTable.GetString(-635235217), CallType.Let, True)
                            CallByName(myShadowC, StringTable.GetString(-635234466), CallType.Let, MsoShadowStyle.msoShadowStyleOuterShadow)
                            CallByName(myShadowC, StringTable.GetString(-635234478), CallType.Let, 3)
                            CallByName(myShadowC, StringTable.GetString(-635234457), CallType.Let, 1.4142135624)
                            CallByName(myShadowC, StringTable.GetString(-635234439), CallType.Let, 1.4142135624)
                            CallByName(myShadowC, StringTable.GetString(-635234421), CallType.Let, False)
                            CallByName(CallByName(myShadowC, StringTable.GetString(-635235231), CallType.Get), StringTable.GetString(-635234508), CallType.Let, RGB(0, 0, 0))
                            CallByName(myShadowC, StringTable.GetString(-635235146), CallType.Let, 0.599999994)
                            CallByName(myShadowC, StringTable.GetString(-635232521), CallType.Let, 100)
                            myShadowC = Nothing
                            seriesFormatC = Nothing

                            ' The column type is set after the series is formatted, and before
                            ' ConfigureChartGroup receives 40.
                            Chart2.ChartType = Excel.XlChartType.xlColumnClustered

                            ConfigureChartGroup(Chart2, 40, False)
                            NumMaxColumns = 1
                            FirstRowForChart = 2

                            With Chart2
                                .HasTitle = True
                                .ChartTitle.Text = TitoloKey
                                .HasLegend = False
                            End With

                            ' The unit code depends on the maximum: 2,500,000 gives 2.5 above 1e6
                            ' and so -6. Exactly 1000 does not pass the thousand test (1000/1000 =
                            ' 1) and falls to -2. A maximum of 100 or less gives xlNone.
                            MaxVolumeC = .Application.WorksheetFunction.Max(CallByName(Chart2.SeriesCollection(1), StringTable.GetString(-635234979), CallType.Get))
                            If MaxVolumeC / 1000000000000 > 1 Then
                                displayUnit = -10
                            ElseIf MaxVolumeC / 1000000 > 1 Then
                                displayUnit = -6
                            ElseIf MaxVolumeC / 1000 > 1 Then
                                displayUnit = -3
                            ElseIf MaxVolumeC / 100 > 1 Then
                                displayUnit = -2
                            Else
                                displayUnit = Excel.Constants.xlNone
                            End If

                            xAxis = Chart2.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                            CallByName(CallByName(xAxis, StringTable.GetString(-635234411), CallType.Get), StringTable.GetString(-635234396), CallType.Let, False)
                            CallByName(xAxis, StringTable.GetString(-635234916), CallType.Let, True)
                            CallByName(xAxis, StringTable.GetString(-635234906), CallType.Let, True)
                            CallByName(xAxis, StringTable.GetString(-635234896), CallType.Let, Excel.Constants.xlAutomatic)
                            CallByName(xAxis, StringTable.GetString(-635234878), CallType.Let, False)
                            CallByName(xAxis, StringTable.GetString(-635234384), CallType.Let, Excel.XlTrendlineType.xlLinear)
                            CallByName(xAxis, StringTable.GetString(-635234837), CallType.Let, displayUnit)
                            ' When a unit code is set, its label is moved to half of a measure
                            ' read from the axis through the string table.
                            If displayUnit <> Excel.Constants.xlNone Then
                                PosLabel = CallByName(xAxis, StringTable.GetString(-635234551), CallType.Get) / 2
                                displayLabelC = CallByName(xAxis, StringTable.GetString(-635234368), CallType.Get)
                                CallByName(displayLabelC, StringTable.GetString(-635235094), CallType.Let, PosLabel)
                                displayLabelC = Nothing
                            End If
                            CallByName(xAxis, StringTable.GetString(-635234823), CallType.Let, True)
                            CallByName(xAxis, StringTable.GetString(-635235327), CallType.Let, False)
                            axisBorderC = CallByName(CallByName(xAxis, StringTable.GetString(-635235287), CallType.Get), StringTable.GetString(-635235276), CallType.Get)
                            CallByName(axisBorderC, StringTable.GetString(-635234146), CallType.Let, Excel.XlBorderWeight.xlHairline)
                            CallByName(axisBorderC, StringTable.GetString(-635234162), CallType.Let, Excel.XlLineStyle.xlContinuous)
                            axisBorderC = Nothing
                            xAxis = Nothing

                            ' The volume chart is styled with False where the price chart used
                            ' True, and its plot area is offset by 10 and 10 instead of 0 and 0.
                            StyleChartAxes(Chart2, False)
                            StyleValueAxisFont(Chart2, 8)
                            PositionPlotArea(Chart2, 10, 10)

                            ' Unlike the price chart, the title is placed before StyleChartTitle
                            ' runs and keeps a fixed font size.
                            With Chart2.ChartTitle
                                .Left = 28
                                .Top = 0
                                .AutoScaleFont = False
                            End With

                            StyleChartTitle(Chart2, TitleChartSize)
                            If _chartStyleIndex = DownloaderXLManager.IndexChartStill.IndexStyleChartDark Then
                                FormatChartAxes(Chart2, RGB(255, 255, 255))
                            End If

                            ' The volume chart is stacked under the price chart. For example, a
                            ' top of 100 and height of 300 put it at 400 with height 171, and it
                            ' keeps the same left and width.
                            chartParentC = Chart2.Parent
                            CallByName(chartParentC, StringTable.GetString(-635235094), CallType.Let, Z)
                            CallByName(chartParentC, StringTable.GetString(-635235104), CallType.Let, RiquadroPos)
                            CallByName(chartParentC, StringTable.GetString(-635235083), CallType.Let, RiquadroX)
                            CallByName(chartParentC, StringTable.GetString(-635234551), CallType.Let, RiquadroY)
                            CallByName(chartParentC, StringTable.GetString(-635234532), CallType.Let, Excel.XlPlacement.xlMove)
                            chartParentC = Nothing

                            With Chart2
                                .Refresh()
                                .Deselect()
                            End With

                            ' StartPeriodX now holds the volume entry's adjusted start row, and
                            ' MaxLen includes the volume column.
                            CallByName(wksAppend.Cells(StartPeriodX, MaxLen), StringTable.GetString(-635234516), CallType.Method)

                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            ' The exception's message is shown and not rethrown, so the caller continues as if the
            ' call had finished.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try

    End Sub

End Class
End Namespace
