' Turns downloaded option and stock data into two-dimensional Object grids with a header row at
' index 0, and handles each ticker's options response in turn. Each table builder fills cell
' values and, column by column in the same order, pushes a number format string into the shared
' _columnHeaders list. That list therefore matches the grid from the most recent builder until
' another builder clears it. BuildGroupedRows inserts a marker entry before each expiry and
' records 1-based group bounds, and BuildQuoteTable renders that marker (Strike below zero) as
' text. HandleOptionsResponse picks a layout and writes it, and both it and ReportNoData advance
' indexTicker and call ProcessNextTicker, so tickers are processed one after another.
Imports AxdlLibrary.Enums
Imports AxdlLibrary.Api.Common
Imports AxdlLibrary.Api.InputsParams
Imports AxdlLibrary.Api.Data
Imports AxdlLibrary.Api.Responses
Imports DownloaderXLLibrary.DownloaderXLManager
Imports AxdlLibrary.Api.ErrorsObjects
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits Form

    ''' <summary>
    ''' Flattens the rows of data into ColumnDefinition entries, skipping row 0 and reading columns
    ''' by fixed position. Each time column 1 changes from the previous row's value, it inserts a
    ''' marker entry that carries column 1 as Symbol and Expiry and has Strike -1. groupStarts and
    ''' groupEnds receive the 1-based positions of each group's marker and last entry. Example:
    ''' three rows with column 1 values A, A, B give five entries, starts 1 and 4, and ends 3 and 5.
    ''' An exception leaves the result Nothing and the lists possibly partly filled.
    ''' </summary>
    Private Function BuildGroupedRows(ByRef data As Object(,), ByRef groupStarts As List(Of Integer), ByRef groupEnds As List(Of Integer)) As Object
        Try
            groupStarts.Clear()
            groupEnds.Clear()
            ' Sized to one entry per data row (UBound(data) rows once row 0 is skipped). Each
            ' marker grows it by one below, so the final length is the data row count plus the
            ' group count.
            Dim upper As Integer = UBound(data) - 1
            ' Starts at the default Date, so the first row opens a group unless its column 1
            ' equals that default.
            Dim currentExpiry As Date
            Dim rows(upper) As ColumnDefinition
            Dim rowIndex As Integer = -1
            For i As Integer = 1 To UBound(data)
                ' Late-bound comparison of a Date with an Object cell. Only adjacent rows with
                ' equal values share a group, so a value that reappears later opens a new group.
                If currentExpiry <> data(i, 1) Then
                    rowIndex += 1
                    groupStarts.Add(rowIndex + 1)
                    ' The first group has no predecessor to close. For later groups, rowIndex is
                    ' the 0-based index of the new marker, which equals the 1-based position of
                    ' the previous group's last entry.
                    If rowIndex + 1 <> 1 Then groupEnds.Add(rowIndex)
                    rows(rowIndex).Symbol = data(i, 1)
                    rows(rowIndex).Expiry = data(i, 1)
                    ' Strike -1 flags this entry as a group header; BuildQuoteTable shows a text
                    ' string instead of a strike for any negative value.
                    rows(rowIndex).Strike = -1
                    upper += 1
                    ' Grows the array by one to make room for the marker; ReDim Preserve copies
                    ' the array on each new group.
                    ReDim Preserve rows(upper)
                    currentExpiry = data(i, 1)
                End If
                rowIndex += 1
                rows(rowIndex).Symbol = data(i, 0)
                rows(rowIndex).Ask = data(i, 5)
                rows(rowIndex).Bid = data(i, 6)
                rows(rowIndex).Volume = data(i, 3)
                rows(rowIndex).Last = data(i, 4)
                rows(rowIndex).Change = data(i, 7)
                rows(rowIndex).OpenInterest = data(i, 8)
                rows(rowIndex).Strike = data(i, 2)
                ' Data entries take Expiry from column 9, while the marker above takes it from
                ' column 1.
                rows(rowIndex).Expiry = data(i, 9)
                rows(rowIndex).Delta = data(i, 14)
                rows(rowIndex).ImpliedVolatility = data(i, 15)
                rows(rowIndex).Vega = data(i, 12)
                rows(rowIndex).Gamma = data(i, 13)
                rows(rowIndex).Theta = data(i, 16)
                rows(rowIndex).Rho = data(i, 17)
            Next
            ' Closes the last group. After the loop, rowIndex is the last entry's 0-based index,
            ' so adding one gives its 1-based position. With no data rows nothing is added and the
            ' result is an empty array.
            If groupStarts.Count > 0 Then
                rowIndex += 1
                groupEnds.Add(rowIndex)
            End If
            BuildGroupedRows = rows
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Lays out the entries as a grid with 15 columns, a header row at index 0 and one row per
    ''' entry below it. It also refills _columnHeaders with one format string per column, in column
    ''' order. Example: five entries give a 6 by 15 table.
    ''' </summary>
    Private Function BuildQuoteTable(ByRef rows() As ColumnDefinition) As Object
        Try
            Dim columnCount, rowIndex, rowCount As Integer
            columnCount = 15
            rowIndex = 0
            ' rowCount is the entry count. Because VB array bounds are inclusive, table(rowCount,
            ' ...) has rowCount + 1 rows, the extra one holding the header.
            rowCount = UBound(rows) + 1
            Dim table(rowCount, columnCount - 1) As Object
            ' The run of zeros follows _decimalPlaces; for example, 2 appends "00" to the table
            ' prefix. The same fragment is reused for every numeric column.
            Dim numberFormat As String = StringTable.GetString(-635232364) + New String("0"c, _decimalPlaces)
            _columnHeaders.Clear()
            table(rowIndex, 0) = StringTable.GetString(-635232664)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            table(rowIndex, 1) = StringTable.GetString(-635232626)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 2) = StringTable.GetString(-635232636)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 3) = StringTable.GetString(-635232614)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 4) = StringTable.GetString(-635232593)
            ' Two-part format made of numberFormat twice, with two table strings around it. The
            ' same header id and two-part format appear at column 12 here and for the Net columns
            ' of the stock and chain tables.
            _columnHeaders.Add(StringTable.GetString(-635232603) + numberFormat + StringTable.GetString(-635232580) + numberFormat)
            table(rowIndex, 5) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))

            table(rowIndex, 6) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            table(rowIndex, 7) = StringTable.GetString(-635232573)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            table(rowIndex, 8) = StringTable.GetString(-635232554)
            _columnHeaders.Add(StringTable.GetString(-635232644))

            table(rowIndex, 9) = StringTable.GetString(-635232626)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 10) = StringTable.GetString(-635232636)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 11) = StringTable.GetString(-635232614)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 12) = StringTable.GetString(-635232593)
            _columnHeaders.Add(StringTable.GetString(-635232603) + numberFormat + StringTable.GetString(-635232580) + numberFormat)
            table(rowIndex, 13) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))

            table(rowIndex, 14) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            For Each row As ColumnDefinition In rows
                rowIndex += 1
                table(rowIndex, 0) = row.Symbol
                ' Zero becomes Nothing, so the cell is left blank rather than showing 0. This
                ' applies to every numeric column except Strike and Expiry.
                table(rowIndex, 1) = IIf(row.Ask = 0, Nothing, row.Ask)
                table(rowIndex, 2) = IIf(row.Bid = 0, Nothing, row.Bid)
                table(rowIndex, 3) = IIf(row.Volume = 0, Nothing, row.Volume)
                table(rowIndex, 4) = IIf(row.Last = 0, Nothing, row.Last)
                table(rowIndex, 5) = IIf(row.Change = 0, Nothing, row.Change)
                table(rowIndex, 6) = IIf(row.OpenInterest = 0, Nothing, row.OpenInterest)
                ' A negative strike marks a group header from BuildGroupedRows and is replaced by
                ' a table string. The marker's Symbol and Expiry are still written in their own
                ' columns.
                table(rowIndex, 7) = IIf(row.Strike < 0, StringTable.GetString(-635232533), row.Strike)
                table(rowIndex, 8) = row.Expiry
                table(rowIndex, 9) = IIf(row.Delta = 0, Nothing, row.Delta)
                table(rowIndex, 10) = IIf(row.ImpliedVolatility = 0, Nothing, row.ImpliedVolatility)
                table(rowIndex, 11) = IIf(row.Vega = 0, Nothing, row.Vega)
                table(rowIndex, 12) = IIf(row.Gamma = 0, Nothing, row.Gamma)
                table(rowIndex, 13) = IIf(row.Theta = 0, Nothing, row.Theta)
                table(rowIndex, 14) = IIf(row.Rho = 0, Nothing, row.Rho)
            Next
            BuildQuoteTable = table
        Catch ex As Exception
            ' Any failure returns Nothing, and by then _columnHeaders may already have been
            ' cleared and partly refilled.
            BuildQuoteTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a two-row grid: row 0 holds seven header strings and row 1 the matching stock values,
    ''' with _columnHeaders rebuilt in the same column order. Unlike the option tables, zero values
    ''' are written as they are, not blanked.
    ''' </summary>
    Private Function BuildStockTable(ByRef stock As CBOEStock) As Object
        Try
            Dim columnCount As Integer = 7
            Dim rowIndex As Integer = 0
            ' table(1, 6) is 2 rows by 7 columns because the bounds are inclusive.
            Dim table(1, columnCount - 1) As Object
            Dim numberFormat As String = StringTable.GetString(-635232364) + New String("0"c, _decimalPlaces)
            _columnHeaders.Clear()
            table(rowIndex, 0) = StringTable.GetString(-635232541)
            _columnHeaders.Add(numberFormat)
            table(rowIndex + 1, 0) = stock.Price


            table(rowIndex, 1) = StringTable.GetString(-635232593)
            _columnHeaders.Add(StringTable.GetString(-635232603) + numberFormat + StringTable.GetString(-635232580) + numberFormat)
            table(rowIndex + 1, 1) = stock.Net

            table(rowIndex, 2) = StringTable.GetString(-635232341)
            _columnHeaders.Add(StringTable.GetString(-635232352))
            table(rowIndex + 1, 2) = stock.StockDate

            table(rowIndex, 3) = StringTable.GetString(-635232626)
            _columnHeaders.Add(numberFormat)
            table(rowIndex + 1, 3) = stock.Bid
            table(rowIndex, 4) = StringTable.GetString(-635232636)
            _columnHeaders.Add(numberFormat)
            table(rowIndex + 1, 4) = stock.Ask


            table(rowIndex, 5) = StringTable.GetString(-635232521)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            table(rowIndex + 1, 5) = stock.Size

            table(rowIndex, 6) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            table(rowIndex + 1, 6) = stock.Volume


            BuildStockTable = table
        Catch ex As Exception
            BuildStockTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Places calls in columns 0-8 and puts in columns 9-17 side by side, filling each side from
    ''' row 1 independently. Row k therefore pairs the k-th call with the k-th put by list order
    ''' only, not by strike or expiry. With symbolFilter Nothing every option is included; otherwise
    ''' only options whose Name equals it, ignoring case. Example: 3 calls and 2 puts, unfiltered,
    ''' give 4 rows, and row 3 has empty put columns.
    ''' </summary>
    Private Function BuildOptionChainTable(ByRef stock As CBOEStock, ByRef symbolFilter As String) As Object
        Try
            Dim columnCount As Integer = 18
            Dim rowIndex As Integer = 0
            Dim maxCount As Integer
            ' The grid height must cover the longer of the two sides; on a tie the put count is
            ' used, which is the same value.
            If stock.CallOptions.Count > stock.PutOptions.Count Then
                maxCount = stock.CallOptions.Count
            Else
                maxCount = stock.PutOptions.Count
            End If
            Dim table(0, 0) As Object
            Dim matchCount As Integer = 0
            Dim callMatches As Integer = 0
            Dim putMatches As Integer = 0
            If symbolFilter Is Nothing Then
                ReDim table(maxCount, columnCount - 1)
            Else
                ' Counts matches with the same case-insensitive test that the fill loops below
                ' use, so the grid sized from these counts has room for every row written.
                For Each callOption As CBOEOption In stock.CallOptions
                    If StrComp(symbolFilter, callOption.Name, CompareMethod.Text) = 0 Then
                        callMatches += 1
                    End If
                Next
                For Each putOption As CBOEOption In stock.PutOptions
                    If StrComp(symbolFilter, putOption.Name, CompareMethod.Text) = 0 Then
                        putMatches += 1
                    End If
                Next
                If callMatches > putMatches Then
                    matchCount = callMatches
                Else
                    matchCount = putMatches
                End If
                ' With no matches on either side, the grid holds only the header row.
                ReDim table(matchCount, columnCount - 1)
            End If

            Dim numberFormat As String = StringTable.GetString(-635232364) + New String("0"c, _decimalPlaces)
            rowIndex = 0
            _columnHeaders.Clear()
            table(rowIndex, 0) = StringTable.GetString(-635232664)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            table(rowIndex, 1) = StringTable.GetString(-635234036)
            _columnHeaders.Add(StringTable.GetString(-635232352))
            table(rowIndex, 2) = StringTable.GetString(-635232573)
            ' The strike columns (2 and 11) get their own table format rather than numberFormat.
            _columnHeaders.Add(StringTable.GetString(-635234021))

            table(rowIndex, 3) = StringTable.GetString(-635232614)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 4) = StringTable.GetString(-635232593)
            _columnHeaders.Add(StringTable.GetString(-635232603) + numberFormat + StringTable.GetString(-635232580) + numberFormat)
            table(rowIndex, 5) = StringTable.GetString(-635232626)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 6) = StringTable.GetString(-635232636)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 7) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            table(rowIndex, 8) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            table(rowIndex, 9) = StringTable.GetString(-635232554)
            _columnHeaders.Add(StringTable.GetString(-635232644))


            table(rowIndex, 10) = StringTable.GetString(-635234036)
            _columnHeaders.Add(StringTable.GetString(-635232352))
            table(rowIndex, 11) = StringTable.GetString(-635232573)
            _columnHeaders.Add(StringTable.GetString(-635234021))
            table(rowIndex, 12) = StringTable.GetString(-635232614)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 13) = StringTable.GetString(-635232593)
            _columnHeaders.Add(StringTable.GetString(-635232603) + numberFormat + StringTable.GetString(-635232580) + numberFormat)
            table(rowIndex, 14) = StringTable.GetString(-635232626)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 15) = StringTable.GetString(-635232636)
            _columnHeaders.Add(numberFormat)
            table(rowIndex, 16) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            table(rowIndex, 17) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            ' Both branches write the same nine cells; the filter only decides whether a call
            ' takes a row.
            For Each callOption As CBOEOption In stock.CallOptions
                If symbolFilter Is Nothing Then
                    rowIndex += 1
                    table(rowIndex, 0) = callOption.Name
                    table(rowIndex, 1) = callOption.ExpirationDate
                    table(rowIndex, 2) = callOption.Strike
                    table(rowIndex, 3) = IIf(callOption.LastSalePrice = 0, Nothing, callOption.LastSalePrice)
                    table(rowIndex, 4) = IIf(callOption.Net = 0, Nothing, callOption.Net)
                    table(rowIndex, 5) = IIf(callOption.Bid = 0, Nothing, callOption.Bid)
                    table(rowIndex, 6) = IIf(callOption.Ask = 0, Nothing, callOption.Ask)
                    table(rowIndex, 7) = IIf(callOption.Volume = 0, Nothing, callOption.Volume)
                    table(rowIndex, 8) = IIf(callOption.OpenInterest = 0, Nothing, callOption.OpenInterest)
                ElseIf StrComp(symbolFilter, callOption.Name, CompareMethod.Text) = 0 Then
                    rowIndex += 1
                    table(rowIndex, 0) = callOption.Name
                    table(rowIndex, 1) = callOption.ExpirationDate
                    table(rowIndex, 2) = callOption.Strike
                    table(rowIndex, 3) = IIf(callOption.LastSalePrice = 0, Nothing, callOption.LastSalePrice)
                    table(rowIndex, 4) = IIf(callOption.Net = 0, Nothing, callOption.Net)
                    table(rowIndex, 5) = IIf(callOption.Bid = 0, Nothing, callOption.Bid)
                    table(rowIndex, 6) = IIf(callOption.Ask = 0, Nothing, callOption.Ask)
                    table(rowIndex, 7) = IIf(callOption.Volume = 0, Nothing, callOption.Volume)
                    table(rowIndex, 8) = IIf(callOption.OpenInterest = 0, Nothing, callOption.OpenInterest)
                End If
            Next
            ' Resets to row 0 so that puts start again at row 1, beside the calls rather than
            ' below them.
            rowIndex = 0
            For Each putOption As CBOEOption In stock.PutOptions
                If symbolFilter Is Nothing Then
                    rowIndex += 1
                    table(rowIndex, 9) = putOption.Name
                    table(rowIndex, 10) = putOption.ExpirationDate
                    table(rowIndex, 11) = putOption.Strike
                    table(rowIndex, 12) = IIf(putOption.LastSalePrice = 0, Nothing, putOption.LastSalePrice)
                    table(rowIndex, 13) = IIf(putOption.Net = 0, Nothing, putOption.Net)
                    table(rowIndex, 14) = IIf(putOption.Bid = 0, Nothing, putOption.Bid)
                    table(rowIndex, 15) = IIf(putOption.Ask = 0, Nothing, putOption.Ask)
                    table(rowIndex, 16) = IIf(putOption.Volume = 0, Nothing, putOption.Volume)
                    table(rowIndex, 17) = IIf(putOption.OpenInterest = 0, Nothing, putOption.OpenInterest)
                ElseIf StrComp(symbolFilter, putOption.Name, CompareMethod.Text) = 0 Then
                    rowIndex += 1
                    table(rowIndex, 9) = putOption.Name
                    table(rowIndex, 10) = putOption.ExpirationDate
                    table(rowIndex, 11) = putOption.Strike
                    table(rowIndex, 12) = IIf(putOption.LastSalePrice = 0, Nothing, putOption.LastSalePrice)
                    table(rowIndex, 13) = IIf(putOption.Net = 0, Nothing, putOption.Net)
                    table(rowIndex, 14) = IIf(putOption.Bid = 0, Nothing, putOption.Bid)
                    table(rowIndex, 15) = IIf(putOption.Ask = 0, Nothing, putOption.Ask)
                    table(rowIndex, 16) = IIf(putOption.Volume = 0, Nothing, putOption.Volume)
                    table(rowIndex, 17) = IIf(putOption.OpenInterest = 0, Nothing, putOption.OpenInterest)
                End If
            Next
            BuildOptionChainTable = table
        Catch ex As Exception
            BuildOptionChainTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps known StockExchange members to display strings from the table. Any other value falls
    ''' back to CStr, which yields its numeric value as text.
    ''' </summary>
    Private Shared Function GetExchangeName(ByRef exchange As StockExchange) As String
        Select Case exchange
            Case StockExchange.Amex
                GetExchangeName = StringTable.GetString(-635234031)
            Case StockExchange.Ise
                GetExchangeName = StringTable.GetString(-635234010)
            Case StockExchange.Composite
                GetExchangeName = StringTable.GetString(-635233988)
            Case StockExchange.Pacific
                GetExchangeName = StringTable.GetString(-635233999)
            Case StockExchange.Philadelphia
                GetExchangeName = StringTable.GetString(-635233977)
            Case StockExchange.CBOE
                GetExchangeName = StringTable.GetString(-635233958)
            Case StockExchange.Nyse
                GetExchangeName = StringTable.GetString(-635233968)
            Case StockExchange.CisadlimIndex
                GetExchangeName = StringTable.GetString(-635233947)
            Case Else
                GetExchangeName = CStr(exchange)
        End Select
    End Function

    ''' <summary>
    ''' Handles one loaded options response for the current ticker. When both option lists are empty
    ''' it reports no data; otherwise it writes a grid to the resolved sheet in one of three
    ''' layouts. On success and on exception alike it moves on to the next ticker.
    ''' </summary>
    Private Sub HandleOptionsResponse(ByRef response As LoadYahooOptionsDataResponse)
        Try
            Dim data As YahooOptionsData = response.YahooOptionData
            Dim message As String = Nothing
            ' And (not AndAlso) evaluates both counts. A response is written if either list is
            ' non-empty.
            If data.PutOptions.Count = 0 And data.CallOptions.Count = 0 Then
                message = DownloaderXLManager.textNoDataTicker & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource
                WriteOutput(message)
            Else
                If _expirySuffix Is Nothing Then

                Else
                    ' _baseSymbol is changed in the field itself, so the sheet name and message
                    ' below use the symbol with the separator and expiry suffix appended. The
                    ' change remains after this call returns.
                    _baseSymbol &= My.Settings.SeparatorForOption & _expirySuffix
                End If

                Dim sheetName As String = ResolveSheetName(_baseSymbol)
                message = TextBuilder.GetText(86, StringTable.GetString(-635233081)) & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource
                Dim optionRows() As OptionRow = ConvertOptionChain(data)

                Dim keyColumns As New List(Of Integer)
                Dim colorCodes As New List(Of Integer)
                Dim changeColumns As New List(Of Integer)
                ' The macros sheet is created before any data is written, and only when appending
                ' is enabled.
                If _appendToSheet = True Then
                    CreateMacrosOptionsSheet(sheetName, _baseSymbol)
                End If

                If _expirySuffix Is Nothing Then
                    ' Classic view without a suffix is the only path that groups rows and passes
                    ' groupStarts and groupEnds to WriteDataToSheet. It passes no color codes.
                    If _viewMode = TypeViewOptions.Classic Then
                        Dim groupStarts As New List(Of Integer)
                        Dim groupEnds As New List(Of Integer)
                        Dim groupedRows() As ColumnDefinition = GroupOptionRows(optionRows, groupStarts, groupEnds)
                        Dim exportGrid As Object(,) = BuildExportGrid(groupedRows)
                        changeColumns.Clear()
                        ' Columns 4 and 12 are the ones that get the two-part format in
                        ' BuildQuoteTable's layout.
                        changeColumns.Add(4)
                        changeColumns.Add(12)
                        WriteDataToSheet(sheetName, exportGrid, addressOutput, message, keyColumns, changeColumns, groupStarts, groupEnds)
                    Else
                        ' The filter argument is the only difference between the two non-classic
                        ' calls: Nothing here, _expirySuffix below.
                        Dim grid As Object(,) = BuildFilteredGrid(data, optionRows, Nothing)
                        keyColumns.Clear()
                        ' Columns 0 and 9 are the call and put name columns in
                        ' BuildOptionChainTable's layout. Columns 4 and 13 below are its two Net
                        ' columns, the ones with the two-part format.
                        keyColumns.Add(0)
                        keyColumns.Add(9)
                        colorCodes.Clear()
                        ' Four color codes are passed unchanged to WriteDataToSheet, which decides
                        ' how they are used.
                        colorCodes.Add(32)
                        colorCodes.Add(34)
                        colorCodes.Add(3)
                        colorCodes.Add(34)
                        changeColumns.Clear()
                        changeColumns.Add(4)
                        changeColumns.Add(13)
                        WriteDataToSheet(sheetName, grid, addressOutput, message, keyColumns, colorCodes, changeColumns, True)
                    End If
                Else
                    Dim grid As Object(,) = BuildFilteredGrid(data, optionRows, _expirySuffix)
                    keyColumns.Clear()
                    keyColumns.Add(0)
                    keyColumns.Add(9)
                    colorCodes.Clear()
                    colorCodes.Add(32)
                    colorCodes.Add(34)
                    colorCodes.Add(3)
                    colorCodes.Add(34)
                    changeColumns.Clear()
                    changeColumns.Add(4)
                    changeColumns.Add(13)
                    WriteDataToSheet(sheetName, grid, addressOutput, message, keyColumns, colorCodes, changeColumns, True)
                End If
            End If
            ' Processes pending window messages so the form stays responsive between tickers. An
            ' exception above is shown, and the next ticker is then started from the Catch.
            Application.DoEvents()
            indexTicker += 1
            ProcessNextTicker()
        Catch ex As Exception
            ' MsgBox is modal, so the next ticker starts only after the user dismisses the error.
            MsgBox(ex.Message, , StringTable.GetString(-635233236))
            indexTicker += 1
            ProcessNextTicker()
        End Try
    End Sub

    ''' <summary>
    ''' Reports that the current ticker returned nothing, using the same message as the
    ''' empty-response branch above, then advances to the next ticker the same way. It does not
    ''' apply _expirySuffix to _baseSymbol.
    ''' </summary>
    Private Sub ReportNoData()
        Dim message As String = DownloaderXLManager.textNoDataTicker & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource
        WriteOutput(message)
        Application.DoEvents()
        indexTicker += 1
        ProcessNextTicker()
    End Sub
End Class
End Namespace
