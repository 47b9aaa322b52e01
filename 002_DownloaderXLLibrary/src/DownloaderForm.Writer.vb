Imports Excel = Microsoft.Office.Interop.Excel

Namespace DownloaderXLLibrary
Partial Class DownloaderForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the title at address and the array from the cell below it (row 0 = bold header), then
    ''' number formats, table style and chart. Errors are shown in a message box and return False.
    ''' </summary>
    Private Function WriteDataToSheet(ByVal sheetName As String, ByVal data As Object(,), ByVal address As String, ByVal title As String, ByVal columnVertical As List(Of Integer), ByVal colorVertical As List(Of Integer), ByVal formatChange As List(Of Integer), ByVal autoFit As Boolean) As Boolean
        ' Any failure from the workbook calls lands in the Catch below. It shows the message and
        ' falls through to return False. Cells written before the failure keep their new values.
        Try
            ' UBound returns the last index, so rows and cols are counts only for a zero-based
            ' array. For example, data(0 To 10, 0 To 5) gives rows 11 and cols 6.
            Dim rows As Integer = UBound(data, 1) + 1
            Dim cols As Integer = UBound(data, 2) + 1
            Dim ws As Excel.Worksheet = MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets(sheetName)
            ' top is the cell one row below address. The title goes into address itself and the
            ' table starts under it.
            Dim top As Object = ws.Range(address).Cells(2, 1)
            ' span turns 1-based offsets relative to top into a relative A1 range string. With
            ' address "B2", top is B3, so span(1, 1, 3, 2) yields "B3:C5".
            Dim span = Function(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) top.Cells(r1, c1).Address(False, False) & ":" & top.Cells(r2, c2).Address(False, False)
            ' FormatRange is given the table area plus four more rows. With rows 11, this is
            ' span(1, 1, 15, cols).
            FormatRange(sheetName, span(1, 1, rows + 4, cols))
            ' closeIndex is a zero-based column index used only for the data bars further down. A
            ' value of -1 skips them.
            Dim closeIndex As Integer = FindHeaderIndex(data)
            If title IsNot Nothing Then
                ws.Range(address).Value = title
                ws.Range(address).Font.ColorIndex = Excel.Constants.xlAutomatic
            End If
            Dim block As Excel.Range = ws.Range(span(1, 1, rows, cols))
            block.Value = data
            ws.Range(span(1, 1, 1, cols)).Font.Bold = True
            ' block.Cells(k) counts along the first row, so the k-th format string lands on the
            ' k-th column. It is applied to every row, header included.
            For k As Integer = 1 To _columnHeaders.Count
                block.Cells(k).Resize(rows).NumberFormat = _columnHeaders(k - 1)
            Next
            ' With no table style chosen, only values, the bold header, number formats, the chart
            ' and autofit are applied.
            If StyleTableExcel <> DownloaderXLManager.IndexTableStil.IndexTableStillNone Then
                ' style holds the header font, header fill, even-row fill and odd-row fill
                ' indexes. The Green case keeps these defaults and changes only styleColor, which
                ' reaches nothing but the data bars.
                Dim style() As Integer = {2, 50, 2, 35}
                Dim styleColor As Integer = 8061142
                Select Case StyleTableExcel
                    Case DownloaderXLManager.IndexTableStil.IndexTableStillGreen
                        styleColor = 2668287
                    Case DownloaderXLManager.IndexTableStil.IndexTableStillBlue
                        style = {2, 23, 2, 19}
                    Case DownloaderXLManager.IndexTableStil.IndexTableStillYellow
                        style = {2, 16, 2, 36}
                        styleColor = 15698432
                End Select
                ws.Range(span(1, 1, 1, cols)).Font.ColorIndex = style(0)
                ws.Range(span(1, 1, 1, cols)).Interior.ColorIndex = style(1)
                ' Borders go on the outer edges and the vertical inside lines only. Rows are told
                ' apart by the fill stripes set next.
                For Each edge In {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight, Excel.XlBordersIndex.xlInsideVertical}
                    block.Borders(edge).LineStyle = Excel.XlLineStyle.xlContinuous
                    block.Borders(edge).Weight = Excel.XlBorderWeight.xlThin
                    block.Borders(edge).ColorIndex = Excel.Constants.xlAutomatic
                Next
                ' Row 1 is the header. Row 2 takes style(2), row 3 takes style(3), and so on
                ' alternately.
                For r As Integer = 2 To rows
                    ws.Range(span(r, 1, r, cols)).Interior.ColorIndex = If(r Mod 2 = 0, style(2), style(3))
                Next
                ' columnVertical holds zero-based columns. colorVertical holds a font/fill pair
                ' for each of them, so the i-th column reads entries 2i and 2i+1.
                If columnVertical IsNot Nothing Then
                    Dim n As Integer = 0
                    For Each c In columnVertical
                        ws.Range(span(2, c + 1, rows, c + 1)).Font.ColorIndex = colorVertical(n)
                        ws.Range(span(2, c + 1, rows, c + 1)).Interior.ColorIndex = colorVertical(n + 1)
                        n += 2
                    Next
                End If
                ' Conditional formats are cleared in these columns from row 2 down, so the header
                ' row keeps its own.
                If formatChange IsNot Nothing Then
                    For Each c In formatChange
                        ws.Range(span(2, c + 1, rows, c + 1)).HorizontalAlignment = Excel.Constants.xlRight
                        ws.Range(span(2, c + 1, rows, c + 1)).FormatConditions.Delete()
                    Next
                End If
                ' The data bar range starts at row 1, so it includes the header cell of that
                ' column.
                If closeIndex > -1 Then FormatDataBars(sheetName, span(1, closeIndex + 1, rows, closeIndex + 1), styleColor)
            End If
            ' A chart is drawn only when at least one data row sits under the header. Screen
            ' updating is switched off while it is built and then set back to its saved value.
            If rows > 1 And DrawChart Then
                Dim screen As Boolean = MyExcelProperties.MyExcel.ScreenUpdating
                MyExcelProperties.MyExcel.ScreenUpdating = False
                ' This is the chart type used when DrawChartType matches none of the three cases
                ' below.
                Dim chartType As String = StringTable.GetString(-635233746)
                Select Case DrawChartType
                    Case DownloaderXLManager.TypeChartLine.BarChart
                        chartType = StringTable.GetString(-635233757)
                    Case DownloaderXLManager.TypeChartLine.LineChartOfClosePrices
                        chartType = StringTable.GetString(-635233578)
                    Case DownloaderXLManager.TypeChartLine.LineChartOfDividendPrices
                        chartType = StringTable.GetString(-635233545)
                End Select
                ' The chart is placed from the address of top and the column count.
                ApplyChartAxisStyle(_baseSymbol, top.Address(False, False), cols, chartType, 0, 0, Nothing)
                MyExcelProperties.MyExcel.ScreenUpdating = screen
            End If
            ' Autofit acts on whole sheet columns, so other content in those columns also affects
            ' the widths.
            If autoFit Then block.EntireColumn.AutoFit()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Classic option view: as above, plus the strike column, first and ninth columns, +/- colours
    ''' on the change columns, and a merged date row per group with colour scales on columns 4 and 12.
    ''' </summary>
    Private Function WriteDataToSheet(ByVal sheetName As String, ByVal data As Object(,), ByVal address As String, ByVal title As String, ByVal columnVertical As List(Of Integer), ByVal formatChange As List(Of Integer), ByVal dateRows As List(Of Integer), ByVal groupEnds As List(Of Integer)) As Boolean
        ' This is the value Excel uses for centred alignment. It is used here for both horizontal
        ' and vertical alignment.
        Const xlCenter As Integer = -4108
        Try
            Dim rows As Integer = UBound(data, 1) + 1
            Dim cols As Integer = UBound(data, 2) + 1
            Dim ws As Excel.Worksheet = MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets(sheetName)
            Dim top As Object = ws.Range(address).Cells(2, 1)
            Dim span = Function(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) top.Cells(r1, c1).Address(False, False) & ":" & top.Cells(r2, c2).Address(False, False)
            FormatRange(sheetName, span(1, 1, rows + 4, cols))
            ' Unlike the first overload, this one leaves the title's font colour unchanged.
            If title IsNot Nothing Then ws.Range(address).Value = title
            Dim block As Excel.Range = ws.Range(span(1, 1, rows, cols))
            block.Value = data
            With ws.Range(span(1, 1, 1, cols))
                .Font.Bold = True
                .HorizontalAlignment = xlCenter
                .VerticalAlignment = xlCenter
            End With
            For k As Integer = 1 To _columnHeaders.Count
                block.Cells(k).Resize(rows).NumberFormat = _columnHeaders(k - 1)
            Next
            ' ln is the header fill, stripe is the fill for even rows, and form is the fill for
            ' columns 1 and 9. The Blue style changes only ln.
            Dim ln As Integer = 50
            Dim stripe As Integer = 37
            Dim form As Integer = 14
            Select Case StyleTableExcel
                Case DownloaderXLManager.IndexTableStil.IndexTableStillGreen
                    ln = 10
                    stripe = 35
                    form = 50
                Case DownloaderXLManager.IndexTableStil.IndexTableStillBlue
                    ln = 11
                Case DownloaderXLManager.IndexTableStil.IndexTableStillYellow
                    ln = 53
                    stripe = 40
                    form = 5
            End Select
            If StyleTableExcel <> DownloaderXLManager.IndexTableStil.IndexTableStillNone Then
                ws.Range(span(1, 1, 1, cols)).Font.ColorIndex = 2
                ws.Range(span(1, 1, 1, cols)).Interior.ColorIndex = ln
                For Each edge In {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight, Excel.XlBordersIndex.xlInsideVertical}
                    block.Borders(edge).LineStyle = Excel.XlLineStyle.xlContinuous
                    block.Borders(edge).Weight = Excel.XlBorderWeight.xlThin
                    block.Borders(edge).ColorIndex = Excel.Constants.xlAutomatic
                Next
                ' Only even rows get the stripe fill, so odd rows keep whatever fill they already
                ' have.
                For r As Integer = 2 To rows Step 2
                    ws.Range(span(r, 1, r, cols)).Interior.ColorIndex = stripe
                Next
                If formatChange IsNot Nothing Then
                    For Each c In formatChange
                        With ws.Range(span(2, c + 1, rows, c + 1))
                            .HorizontalAlignment = Excel.Constants.xlRight
                            ' Deleting first means the two conditions added next sit at indexes 1
                            ' (greater than zero, font 10) and 2 (less than zero, font 3) on every
                            ' call.
                            .FormatConditions.Delete()
                            .FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "0")
                            .FormatConditions(1).Font.ColorIndex = 10
                            .FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlLess, "0")
                            .FormatConditions(2).Font.ColorIndex = 3
                        End With
                    Next
                End If
                ' Column 8 gets fixed alignment and fill index 15, whatever table style is chosen.
                With ws.Range(span(2, 8, rows, 8))
                    .HorizontalAlignment = xlCenter
                    .VerticalAlignment = Excel.Constants.xlBottom
                    .WrapText = False
                    .Orientation = 0
                    .ShrinkToFit = False
                    .MergeCells = False
                    .Interior.ColorIndex = 15
                    .Font.ColorIndex = 0
                End With
                ' These column numbers are 1-based span offsets, unlike the zero-based entries in
                ' formatChange.
                For Each c In {1, 9}
                    ws.Range(span(2, c, rows, c)).Interior.ColorIndex = form
                    ws.Range(span(2, c, rows, c)).Font.ColorIndex = 2
                Next
                ' dateRows holds zero-based rows of data, and the +1 makes them span rows. For
                ' example, dateRows(g) = 5 styles row 6 of the block.
                If dateRows IsNot Nothing Then
                    For g As Integer = 0 To dateRows.Count - 1
                        ws.Range(span(dateRows(g) + 1, 1, dateRows(g) + 1, cols)).Interior.ColorIndex = 6
                        ws.Range(span(dateRows(g) + 1, 1, dateRows(g) + 1, cols)).Font.ColorIndex = 0
                        For Each c In {1, 9}
                            ' For c = 1 the merge covers columns 1 to 7, and for c = 9 it covers
                            ' columns 9 to cols. Column 8 stays unmerged between the two halves,
                            ' and the merged value shows as a long date.
                            With ws.Range(span(dateRows(g) + 1, c, dateRows(g) + 1, If(c = 1, 7, cols)))
                                .HorizontalAlignment = xlCenter
                                .VerticalAlignment = Excel.Constants.xlBottom
                                .WrapText = False
                                .Orientation = 0
                                .ShrinkToFit = False
                                .MergeCells = True
                                .NumberFormat = "[$-F800]dddd, mmmm dd, yyyy"
                            End With
                            ' Each half gets a colour scale on its column c+3 (4 or 12). It runs
                            ' from the row after the date row to groupEnds(g)+1, with groupEnds
                            ' also zero-based. Groups beyond groupEnds.Count get none.
                            If groupEnds IsNot Nothing AndAlso g < groupEnds.Count Then ApplyColorScale(sheetName, span(dateRows(g) + 2, c + 3, groupEnds(g) + 1, c + 3))
                        Next
                    Next
                End If
            End If
            ' The filter is set on column 8 from the header down to the last data row.
            ws.Range(span(1, 8, rows, 8)).AutoFilter()
            block.EntireColumn.AutoFit()
            ' After autofit, the first table column is given the width of the ninth, so both
            ' halves start with equal widths.
            ws.Range(address).ColumnWidth = ws.Range(address).Cells(1, 9).ColumnWidth
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(-635233236))
        End Try
        Return False
    End Function

End Class
End Namespace
