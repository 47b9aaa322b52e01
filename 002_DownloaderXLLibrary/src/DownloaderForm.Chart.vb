' Builds and styles embedded Excel trade charts for the downloader form through Office interop,
' often with late-bound CallByName access. CreateChart places a new chart on a named sheet and
' returns it through a ByRef parameter. The other chart routines act on that same chart object:
' clearing its series, setting chart-group options and text colours, and styling a trendline that
' may also rescale the value axis. ReadHeaderPositions scans a header row of the active sheet for
' known labels, and DeleteShapesNamed removes titled charts from a sheet. Errors are caught and
' shown in a message box, except in CreateChart, which ignores them.
#Region "Imports"
Imports System.Math
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
#End Region

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Styles the trendline of one series and, for forward-projected polynomial trends, narrows the
    ''' value axis. MaxValue and minValue are ByRef, so the scaled bounds are also seen by the
    ''' caller.
    ''' </summary>
    Private Sub ApplyTrendlineFormat(ByRef ActiveWorkSheetTradeChart As Excel.Chart, ByRef legendEntryCount As Integer, ByRef MaxValue As Double, ByRef minValue As Double)
        Dim Trendline As Excel.Trendline

        With ActiveWorkSheetTradeChart

            ' Series selection falls back by count: series 4 when there are at least four, series
            ' 3 when there are three, otherwise series 1. A Nothing check on the preferred series
            ' also falls back to series 1.
            If .SeriesCollection(Type.Missing).Count >= 4 Then
                If Not .SeriesCollection(4) Is Nothing Then
                    ' The trendline is reached by two chained late-bound property reads on the
                    ' chosen series. The property names come from the string table.
                    Trendline = CallByName(CallByName(.SeriesCollection(4), StringTable.GetString(-635234327), CallType.Get), StringTable.GetString(-635234112), CallType.Get)
                Else
                    Trendline = CallByName(CallByName(.SeriesCollection(1), StringTable.GetString(-635234327), CallType.Get), StringTable.GetString(-635234112), CallType.Get)
                End If
            Else
                If .SeriesCollection(Type.Missing).Count >= 3 Then
                    If Not .SeriesCollection(3) Is Nothing Then
                        Trendline = CallByName(CallByName(.SeriesCollection(3), StringTable.GetString(-635234327), CallType.Get), StringTable.GetString(-635234112), CallType.Get)
                    Else
                        Trendline = CallByName(CallByName(.SeriesCollection(1), StringTable.GetString(-635234327), CallType.Get), StringTable.GetString(-635234112), CallType.Get)
                    End If
                Else
                    Trendline = CallByName(CallByName(.SeriesCollection(1), StringTable.GetString(-635234327), CallType.Get), StringTable.GetString(-635234112), CallType.Get)
                End If
            End If
        End With

        With Trendline
            ' The trendline type is always applied. Forward, Order and Period are set only when
            ' their field is positive, so a zero or negative field leaves Excel's current value in
            ' place.
            .Type = Me._trendLineType
            If Me._forwardPeriods > 0 Then .Forward = Me._forwardPeriods
            If Me._trendLineOrder > 0 Then .Order = Me._trendLineOrder
            If Me._movingAveragePeriod > 0 Then .Period = Me._movingAveragePeriod
            ' Draws the trendline as a solid red line, 1.25 points wide.
            With .Format.Line
                .ForeColor.RGB = RGB(255, 0, 0)
                .DashStyle = MsoLineDashStyle.msoLineSolid
                .Weight = 1.25
            End With
            ' Adds an outer black shadow, 60% transparent, offset about 2.12 points on each axis.
            With .Format.Shadow
                .Type = MsoShadowType.msoShadow28
                .Visible = MsoTriState.msoTrue
                .Style = MsoShadowStyle.msoShadowStyleOuterShadow
                .Blur = 4.0#
                .OffsetX = 2.1213147746048
                .OffsetY = 2.1213260549766
                .RotateWithShape = MsoTriState.msoFalse
                .ForeColor.RGB = RGB(0, 0, 0)
                .Transparency = 0.599999964237213
                .Size = 100.0#
            End With
        End With
        ' Legend entries are trimmed after the trendline exists, since adding a trendline can
        ' itself add a legend entry.
        RemoveLegendEntries(ActiveWorkSheetTradeChart, legendEntryCount)
        With ActiveWorkSheetTradeChart
            ' Axis rescaling happens only for a polynomial trend projected forward. For forward
            ' periods of 1 or above 6, no factor is applied, but the axis still receives the
            ' bounds as passed in.
            If Me._forwardPeriods > 0 And Me._trendLineType = Excel.XlTrendlineType.xlPolynomial Then
                ' A larger forward period gives a stronger factor. The maximum is pulled toward
                ' zero when positive and pushed away when not; the minimum does the reverse.
                ' Example with 3 periods: MaxValue 200 becomes 170, and minValue -40 becomes -34.
                ' A zero bound stays zero.
                If Me._forwardPeriods = 6 Then
                    If MaxValue > 0 Then
                        MaxValue *= 0.6
                    Else
                        MaxValue *= 1.4
                    End If
                    If minValue > 0 Then
                        minValue *= 1.4
                    Else
                        minValue *= 0.6
                    End If
                ElseIf Me._forwardPeriods = 5 Then
                    If MaxValue > 0 Then
                        MaxValue *= 0.7
                    Else
                        MaxValue *= 1.3
                    End If
                    If minValue > 0 Then
                        minValue *= 1.3
                    Else
                        minValue *= 0.7
                    End If
                ElseIf Me._forwardPeriods = 4 Then
                    If MaxValue > 0 Then
                        MaxValue *= 0.8
                    Else
                        MaxValue *= 1.2
                    End If
                    If minValue > 0 Then
                        minValue *= 1.2
                    Else
                        minValue *= 0.8
                    End If
                ElseIf Me._forwardPeriods = 3 Then
                    If MaxValue > 0 Then
                        MaxValue *= 0.85
                    Else
                        MaxValue *= 1.15
                    End If
                    If minValue > 0 Then
                        minValue *= 1.15
                    Else
                        minValue *= 0.85
                    End If
                ElseIf Me._forwardPeriods = 2 Then
                    If MaxValue > 0 Then
                        MaxValue *= 0.95
                    Else
                        MaxValue *= 1.05
                    End If
                    If minValue > 0 Then
                        minValue *= 1.05
                    Else
                        minValue *= 0.95
                    End If
                End If
                ' Writes the scaled bounds to the primary value axis, which fixes its scale
                ' instead of leaving it automatic.
                With .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    .MaximumScale = MaxValue
                    .MinimumScale = minValue
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Gives every text element of the chart the same font colour colorID: axis labels and titles,
    ''' the chart title and the legend.
    ''' </summary>
    Private Sub FormatChartAxes(ByRef ActiveWorkSheetTradeChart As Excel.Chart, ByRef colorID As Integer)
        Try
            With ActiveWorkSheetTradeChart
                Dim valueAxis As Object = .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                With valueAxis
                    ' A late-bound boolean property of the value axis gates the extra label-font
                    ' step. Two further font properties from the string table are then set to
                    ' True.
                    If CBool(CallByName(valueAxis, StringTable.GetString(-635234312), CallType.Get)) Then
                        Dim labelFont As Object = CallByName(valueAxis, StringTable.GetString(-635234368), CallType.Get).Font
                        labelFont.Color = colorID
                        CallByName(labelFont, StringTable.GetString(-635234798), CallType.Let, True)
                        CallByName(labelFont, StringTable.GetString(-635233846), CallType.Let, True)
                        labelFont = Nothing
                    End If
                    ' Axis and chart titles are only touched when they exist, because reading
                    ' AxisTitle or ChartTitle without one raises an error.
                    If .HasTitle Then
                        With .AxisTitle.Font
                            .Color = colorID
                        End With
                    End If
                    With .TickLabels.Font
                        .Color = colorID
                    End With
                End With
                valueAxis = Nothing
                With .Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
                    If .HasTitle Then
                        With .AxisTitle.Font
                            .Color = colorID
                        End With
                    End If
                    With .TickLabels.Font
                        .Color = colorID
                    End With
                End With
                If .HasTitle Then
                    With .ChartTitle.Font
                        .Color = colorID
                    End With
                End If
                If .HasLegend Then
                    With .Legend
                        ' The legend font is coloured only when the legend still has entries.
                        If .LegendEntries.Count > 0 Then
                            .Font.Color = colorID
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            ' Any interop failure stops the remaining formatting and is reported in a critical
            ' message box. Colours applied before the failure stay applied.
            MsgBox(ex.Message, MsgBoxStyle.Critical, StringTable.GetString(-635233236))
        End Try
    End Sub

    ''' <summary>
    ''' Adds a chart of the given type and moves it onto the worksheet named sheetName as an
    ''' embedded object. It then hands the chart back through ActiveWorkSheetTradeChart.
    ''' </summary>
    Private Sub CreateChart(ByRef sheetName As String, ByRef ActiveWorkSheetTradeChart As Excel.Chart, ByVal ChartType As Long)
        ' With errors ignored, each failing step is skipped silently. ActiveWorkSheetTradeChart is
        ' still assigned whatever ActiveChart is at the end.
        On Error Resume Next
        With MyExcelProperties.MyExcel
            .Charts.Add()
            With .ActiveChart
                .ChartType = ChartType
                ' Location moves the new chart from its own chart sheet onto the named worksheet.
                ' After the move, ActiveChart refers to the embedded chart.
                .Location(Excel.XlChartLocation.xlLocationAsObject, sheetName)
            End With
            ' The chart is read from ActiveChart only after Location, so the caller gets the
            ' embedded chart rather than the chart sheet.
            ActiveWorkSheetTradeChart = .ActiveChart
        End With
    End Sub

    ''' <summary>
    ''' Scans len header cells starting at sContent, moving right. Each header that matches one of
    ''' nine labels is recorded as a triple of header row, last filled row, and column. The result
    ''' pairs these triples with sQuoteFile.
    ''' </summary>
    Private Function ReadHeaderPositions(ByVal sQuoteFile As String, ByVal sContent As String, ByVal len As Integer) As Object
        Dim cellBeginRange As Integer
        Dim FirstColorRowEnd As Integer
        Dim Find As String
        Dim i As Integer
        Dim PointColumn As Integer
        Dim result As Object
        Dim colorRange As Excel.Range
        Dim SheetX As Excel.Worksheet
        Try
            FirstColorRowEnd = 0
            cellBeginRange = 0
            PointColumn = 0
            Find = Nothing

            Dim FirstPoint(2) As Integer
            FirstPoint(0) = 0
            FirstPoint(1) = 0
            FirstPoint(2) = 0

            Dim SecondPoint(2) As Integer
            SecondPoint(0) = 0
            SecondPoint(1) = 0
            SecondPoint(2) = 0

            Dim ThirdPoint(2) As Integer
            ThirdPoint(0) = 0
            ThirdPoint(1) = 0
            ThirdPoint(2) = 0

            Dim FirstColorRowBeginP(2) As Integer
            FirstColorRowBeginP(0) = 0
            FirstColorRowBeginP(1) = 0
            FirstColorRowBeginP(2) = 0

            Dim SecondColorRowBeginP(2) As Integer
            SecondColorRowBeginP(0) = 0
            SecondColorRowBeginP(1) = 0
            SecondColorRowBeginP(2) = 0

            Dim ThirdColorRowBeginP(2) As Integer
            ThirdColorRowBeginP(0) = 0
            ThirdColorRowBeginP(1) = 0
            ThirdColorRowBeginP(2) = 0

            Dim FirstLineFindP(2) As Integer
            FirstLineFindP(0) = 0
            FirstLineFindP(1) = 0
            FirstLineFindP(2) = 0

            Dim SecondLineFindP(2) As Integer
            SecondLineFindP(0) = 0
            SecondLineFindP(1) = 0
            SecondLineFindP(2) = 0

            Dim ThirdLineFindP(2) As Integer
            ThirdLineFindP(0) = 0
            ThirdLineFindP(1) = 0
            ThirdLineFindP(2) = 0

            ' Works on whichever sheet is active in the shared Excel instance, and activates it
            ' before reading.
            SheetX = CType(MyExcelProperties.MyExcel.ActiveWorkbook.ActiveSheet, Excel.Worksheet)
            CType(SheetX, Excel._Worksheet).Activate()

            ' Each pass recomputes the header row and column from sContent. The current column is
            ' offset by i - 1, so i = 1 is the sContent column itself.
            For i = 1 To len
                FirstColorRowEnd = SheetX.Range(sContent).Row
                cellBeginRange = 0
                PointColumn = SheetX.Range(sContent).Column + i - 1
                colorRange = SheetX.Range(sContent)
                ' End(xlDown) jumps from the header cell to the last filled cell of its contiguous
                ' block. Only a row below 32000 is read, so CInt cannot overflow an Integer.
                If SheetX.Cells(colorRange.Row, colorRange.Column + i - 1).End(Excel.XlDirection.xlDown).Row < 32000 Then
                    cellBeginRange = CInt(SheetX.Cells(colorRange.Row, colorRange.Column + i - 1).End(Excel.XlDirection.xlDown).Row)
                End If
                colorRange = Nothing
                ' When the header cell has nothing below it, End(xlDown) usually reaches the
                ' sheet's last row. That fails the 32000 test, leaves cellBeginRange at 0, and
                ' skips the column.
                If cellBeginRange > 0 Then
                    ' Header matching is by exact string equality against nine string-table
                    ' labels. If the same label appears in two columns, the later column
                    ' overwrites the earlier triple.
                    Find = CStr(SheetX.Cells(FirstColorRowEnd, PointColumn).Value)
                    If Find = StringTable.GetString(-635232341) Then
                        FirstPoint(0) = FirstColorRowEnd
                        FirstPoint(1) = cellBeginRange
                        FirstPoint(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635234714) Then
                        FirstColorRowBeginP(0) = FirstColorRowEnd
                        FirstColorRowBeginP(1) = cellBeginRange
                        FirstColorRowBeginP(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232315) Then
                        SecondPoint(0) = FirstColorRowEnd
                        SecondPoint(1) = cellBeginRange
                        SecondPoint(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232294) Then
                        ThirdPoint(0) = FirstColorRowEnd
                        ThirdPoint(1) = cellBeginRange
                        ThirdPoint(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232273) Then
                        FirstLineFindP(0) = FirstColorRowEnd
                        FirstLineFindP(1) = cellBeginRange
                        FirstLineFindP(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232283) Then
                        SecondLineFindP(0) = FirstColorRowEnd
                        SecondLineFindP(1) = cellBeginRange
                        SecondLineFindP(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232263) Then
                        ThirdLineFindP(0) = FirstColorRowEnd
                        ThirdLineFindP(1) = cellBeginRange
                        ThirdLineFindP(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232746) Then
                        SecondColorRowBeginP(0) = FirstColorRowEnd
                        SecondColorRowBeginP(1) = cellBeginRange
                        SecondColorRowBeginP(2) = PointColumn
                    End If
                    If Find = StringTable.GetString(-635232698) Then
                        ThirdColorRowBeginP(0) = FirstColorRowEnd
                        ThirdColorRowBeginP(1) = cellBeginRange
                        ThirdColorRowBeginP(2) = PointColumn
                    End If
                End If
            Next
            SheetX = Nothing

            ' Element 0 is sQuoteFile, and elements 1 to 9 are the triples in this fixed order,
            ' which differs from the order of the checks above. Example: with sContent "B3" and a
            ' matched header in C3 whose block ends at row 120, the triple is {3, 120, 3}. An
            ' unmatched label stays {0, 0, 0}.
            result = New Object(9) {sQuoteFile, FirstPoint, _
                                    SecondPoint, ThirdPoint, FirstLineFindP, _
                                    SecondLineFindP, ThirdLineFindP, FirstColorRowBeginP, _
                                    SecondColorRowBeginP, ThirdColorRowBeginP}

            Return result
        Catch ex As Exception
            ' After a failure the message is shown and the function ends without a Return, so the
            ' caller gets Nothing rather than the array.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try
    End Function

    ''' <summary>
    ''' Sets options on the first chart group: drop lines on, hi-lo lines as requested, and series
    ''' lines from seriesLines.
    ''' </summary>
    Private Function ConfigureChartGroup(ByRef ActiveWorkSheetTradeChart As Excel.Chart, _
                                ByVal seriesLines As Integer, ByVal hiLoLines As Boolean) As Object
        Try
            With ActiveWorkSheetTradeChart.ChartGroups(1)
                ' Turning VaryByCategories off keeps every point of a series in one colour rather
                ' than a colour per category.
                .VaryByCategories = False
                .HasDropLines = True
                .HasHiLoLines = hiLoLines
                ' A nonzero seriesLines turns series lines on. Only the first chart group is changed, and
                ' the function always returns Nothing.
                .HasSeriesLines = seriesLines
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try
    End Function

    ''' <summary>
    ''' Removes every series from the chart so it can be refilled. A Nothing chart is left alone.
    ''' </summary>
    Private Sub ClearChartSeries(ByRef ActiveWorkSheetTradeChart As Excel.Chart)
        Try
            If Not ActiveWorkSheetTradeChart Is Nothing Then
                ' Deletion runs from the highest index down because each delete renumbers the
                ' series after it. Counting upward would skip series or index past the end.
                For i As Integer = ActiveWorkSheetTradeChart.SeriesCollection.Count To 1 Step -1
                    ActiveWorkSheetTradeChart.SeriesCollection(i).Delete()
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every chart on SheetX whose title text equals titleText, so duplicate titles are all
    ''' removed.
    ''' </summary>
    Private Sub DeleteShapesNamed(ByRef SheetX As Excel.Worksheet, ByRef titleText As String)
        Try
            For Each Shape As Object In SheetX.Shapes
                ' Only chart shapes whose chart has a title are compared, and the ones whose title
                ' text equals titleText are deleted; pictures and buttons are passed over.
                If Shape.HasChart AndAlso CallByName(CallByName(CallByName(Shape, StringTable.GetString(-635234638), CallType.Get), StringTable.GetString(-635234622), CallType.Get), StringTable.GetString(-635234603), CallType.Get).HasTitle = True Then
                    ' The title text is reached through a chain of five late-bound property reads
                    ' whose names come from the string table.
                    If CallByName(CallByName(CallByName(CallByName(CallByName(Shape, StringTable.GetString(-635234638), CallType.Get), StringTable.GetString(-635234622), CallType.Get), StringTable.GetString(-635234603), CallType.Get), StringTable.GetString(-635234583), CallType.Get), StringTable.GetString(-635234568), CallType.Get) = titleText Then
                        Shape.Delete()
                    End If
                End If
            Next
        Catch ex As Exception
            ' An error ends the scan at that shape. Shapes already deleted stay deleted, and the
            ' rest are not checked.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try
    End Sub

End Class
End Namespace
