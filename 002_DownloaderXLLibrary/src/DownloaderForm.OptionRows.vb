' Turns option-chain data from AxdlLibrary into two-dimensional object arrays for a worksheet,
' each with a header row at index 0. ConvertOptionChain merges the call and put lists into one
' OptionRow array keyed by expiry and strike. It calls FindInsertPosition to find a put's row and
' InsertRowAt to open a new row. That array is the input to BuildFilteredGrid, which lays calls
' and puts side by side, and to GroupOptionRows, whose ColumnDefinition rows with a title row per
' expiry suit BuildExportGrid. Both grid builders clear and refill the shared _columnHeaders list
' and read _decimalPlaces; the four functions with a Try block return Nothing on any exception,
' which also catches anything raised by InsertRowAt and FindInsertPosition.
Imports RefEditControl
Imports Microsoft.Office.Interop
Imports AxdlLibrary

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits System.Windows.Forms.Form

#Region " Declarations "
#End Region

#Region " Option grids "
    ''' <summary>
    ''' Builds a worksheet grid with headers in row 0, calls in columns 0-8 and puts in 9-17. With
    ''' symbolFilter Nothing every row is kept. Otherwise only rows whose call or put name equals
    ''' symbolFilter, ignoring case, are kept. optionsData is not read. Any exception returns Nothing, and
    ''' _columnHeaders may then be partly filled.
    ''' </summary>
    Private Function BuildFilteredGrid(ByRef optionsData As AxdlLibrary.Api.Data.YahooOptionsData, ByRef yoLC() As OptionRow, ByRef symbolFilter As String) As Object

        Try
            Dim columnCount As Integer = 18
            Dim lastnum As Integer = -1
            Dim cNum As Integer = 0
            ' mNum is the grid's last row index. With no filter it equals the number of
            ' OptionRows, so the ReDim below gives one header row plus one row per OptionRow; for
            ' example, 5 rows give a 6 by 18 array. If yoLC is Nothing, UBound throws and the
            ' function returns Nothing.
            Dim mNum As Integer = UBound(yoLC) + 1
            Dim matchCount As Integer
            Dim cMAr(,) As Object
            Dim Periods As String
            Dim clc As OptionRow
            Dim callMatched As Boolean

            If symbolFilter Is Nothing Then
            Else
                matchCount = 0
                For Each clc In yoLC
                    ' A row whose call name matches counts once even if its put name also matches,
                    ' because the fill loop below then puts both sides in one grid row. So
                    ' matchCount equals the number of grid rows that loop uses.
                    If StrComp(symbolFilter, clc.Symbol, vbTextCompare) = 0 Then
                        matchCount = matchCount + 1
                    ElseIf StrComp(symbolFilter, clc.Note, vbTextCompare) = 0 Then
                        matchCount = matchCount + 1
                    End If
                Next
                mNum = matchCount
            End If

            ' ReDim takes upper bounds, so this is mNum + 1 rows by 18 columns. When nothing
            ' matches, only the header row exists.
            ReDim cMAr(mNum, columnCount - 1)

            ' Periods is the StringTable prefix followed by _decimalPlaces zeros: with
            ' _decimalPlaces = 2 it ends in two zeros, and with 0 it is the prefix alone. A
            ' negative _decimalPlaces makes New String throw, so the function returns Nothing.
            Periods = StringTable.GetString(-635232364) & New String("0"c, _decimalPlaces)

            ' _columnHeaders is rebuilt in step with the header row, one entry per grid column in
            ' column order, so entry k belongs to column k (18 entries here).
            _columnHeaders.Clear()

            ' Columns 10 to 17 reuse the StringTable ids of columns 1 to 8, so the put half
            ' repeats the call half's layout; only the name columns 0 and 9 differ.
            cMAr(cNum, 0) = StringTable.GetString(-635232664)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            cMAr(cNum, 1) = StringTable.GetString(-635234036)
            _columnHeaders.Add(StringTable.GetString(-635232352))
            cMAr(cNum, 2) = StringTable.GetString(-635232573)
            _columnHeaders.Add(StringTable.GetString(-635234021))
            cMAr(cNum, 3) = StringTable.GetString(-635232614)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 4) = StringTable.GetString(-635233905)
            _columnHeaders.Add(StringTable.GetString(-635232603) & Periods & StringTable.GetString(-635232580) & Periods)
            cMAr(cNum, 5) = StringTable.GetString(-635232626)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 6) = StringTable.GetString(-635232636)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 7) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            cMAr(cNum, 8) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            cMAr(cNum, 9) = StringTable.GetString(-635232554)
            _columnHeaders.Add(StringTable.GetString(-635232644))

            cMAr(cNum, 10) = StringTable.GetString(-635234036)
            _columnHeaders.Add(StringTable.GetString(-635232352))
            cMAr(cNum, 11) = StringTable.GetString(-635232573)
            _columnHeaders.Add(StringTable.GetString(-635234021))
            cMAr(cNum, 12) = StringTable.GetString(-635232614)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 13) = StringTable.GetString(-635233905)
            _columnHeaders.Add(StringTable.GetString(-635232603) & Periods & StringTable.GetString(-635232580) & Periods)
            cMAr(cNum, 14) = StringTable.GetString(-635232626)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 15) = StringTable.GetString(-635232636)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 16) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            cMAr(cNum, 17) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))

            If symbolFilter Is Nothing Then

                ' Each OptionRow fills one grid row, starting at row 1 below the header. Zero
                ' numbers become Nothing so the cell stays empty, while the names, Date and Open
                ' are written even when empty or zero.
                For Each clc In yoLC
                    cNum = cNum + 1
                    cMAr(cNum, 0) = clc.Symbol
                    cMAr(cNum, 1) = clc.Date
                    cMAr(cNum, 2) = clc.Open
                    ' Columns 3 to 8 take what ConvertOptionChain stored from the call: Dividend
                    ' is its LastSalePrice, Close3 its Change, Low its Bid, High its Ask,
                    ' AdjustedClose its Volume and SplitRatio its OpenInterest.
                    cMAr(cNum, 3) = IIf(clc.Dividend = 0, Nothing, clc.Dividend)
                    cMAr(cNum, 4) = IIf(clc.Close3 = 0, Nothing, clc.Close3)
                    cMAr(cNum, 5) = IIf(clc.Low = 0, Nothing, clc.Low)
                    cMAr(cNum, 6) = IIf(clc.High = 0, Nothing, clc.High)
                    cMAr(cNum, 7) = IIf(clc.AdjustedClose = 0, Nothing, clc.AdjustedClose)
                    cMAr(cNum, 8) = IIf(clc.SplitRatio = 0, Nothing, clc.SplitRatio)
                    cMAr(cNum, 9) = clc.Note
                    ' Date and Open belong to both sides, so they are written again for the put
                    ' half.
                    cMAr(cNum, 10) = clc.Date
                    cMAr(cNum, 11) = clc.Open
                    ' Columns 12 to 17 take the put's values: High52Week is its LastSalePrice,
                    ' Change its Change, Turnover its Bid, Volume its Ask, ChangePercent its
                    ' Volume and Low52Week its OpenInterest.
                    cMAr(cNum, 12) = IIf(clc.High52Week = 0, Nothing, clc.High52Week)
                    cMAr(cNum, 13) = IIf(clc.Change = 0, Nothing, clc.Change)
                    cMAr(cNum, 14) = IIf(clc.Turnover = 0, Nothing, clc.Turnover)
                    cMAr(cNum, 15) = IIf(clc.Volume = 0, Nothing, clc.Volume)
                    cMAr(cNum, 16) = IIf(clc.ChangePercent = 0, Nothing, clc.ChangePercent)
                    cMAr(cNum, 17) = IIf(clc.Low52Week = 0, Nothing, clc.Low52Week)
                Next

            Else

                callMatched = False

                For Each clc In yoLC
                    ' callMatched is reset for each row and tells the put branch whether this
                    ' OptionRow already took a grid row. If only the put name matches, cNum
                    ' advances at the put branch instead, and columns 0 to 8 of that grid row stay
                    ' Nothing.
                    callMatched = False
                    If StrComp(symbolFilter, clc.Symbol, vbTextCompare) = 0 Then

                        cNum = cNum + 1
                        callMatched = True
                        cMAr(cNum, 0) = clc.Symbol
                        cMAr(cNum, 1) = clc.Date
                        cMAr(cNum, 2) = clc.Open
                        cMAr(cNum, 3) = IIf(clc.Dividend = 0, Nothing, clc.Dividend)
                        cMAr(cNum, 4) = IIf(clc.Close3 = 0, Nothing, clc.Close3)
                        cMAr(cNum, 5) = IIf(clc.Low = 0, Nothing, clc.Low)
                        cMAr(cNum, 6) = IIf(clc.High = 0, Nothing, clc.High)
                        cMAr(cNum, 7) = IIf(clc.AdjustedClose = 0, Nothing, clc.AdjustedClose)
                        cMAr(cNum, 8) = IIf(clc.SplitRatio = 0, Nothing, clc.SplitRatio)

                    End If
                    ' This is a separate If, not an ElseIf, so a row matching on both names fills
                    ' both halves of the same grid row.
                    If StrComp(symbolFilter, clc.Note, vbTextCompare) = 0 Then

                        If callMatched = False Then
                            cNum = cNum + 1
                        End If
                        cMAr(cNum, 9) = clc.Note
                        cMAr(cNum, 10) = clc.Date
                        cMAr(cNum, 11) = clc.Open
                        cMAr(cNum, 12) = IIf(clc.High52Week = 0, Nothing, clc.High52Week)
                        cMAr(cNum, 13) = IIf(clc.Change = 0, Nothing, clc.Change)
                        cMAr(cNum, 14) = IIf(clc.Turnover = 0, Nothing, clc.Turnover)
                        cMAr(cNum, 15) = IIf(clc.Volume = 0, Nothing, clc.Volume)
                        cMAr(cNum, 16) = IIf(clc.ChangePercent = 0, Nothing, clc.ChangePercent)
                        cMAr(cNum, 17) = IIf(clc.Low52Week = 0, Nothing, clc.Low52Week)

                    End If

                Next

            End If

            BuildFilteredGrid = cMAr
        Catch ex As System.Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a 15-column grid with headers in row 0 and one row per ColumnDefinition, in array
    ''' order. Zero numbers become empty cells, and a negative Strike is shown as a fixed
    ''' StringTable text. That text marks the title rows GroupOptionRows creates. An empty array
    ''' gives a grid with only the header row, and Nothing or any exception returns Nothing.
    ''' _columnHeaders is cleared and gets 15 entries, one per column.
    ''' </summary>
    Private Function BuildExportGrid(ByRef rows() As ColumnDefinition) As Object

        Try
            Dim columnCount As Integer = 15
            Dim lastnum As Integer = -1
            Dim cNum As Integer = 0
            ' rowCount is used as the upper row bound, so the array has rowCount data rows below
            ' header row 0.
            Dim rowCount As Integer = UBound(rows) + 1
            Dim cMAr(,) As Object
            Dim Periods As String
            Dim row As ColumnDefinition

            ReDim cMAr(rowCount, columnCount - 1)

            Periods = StringTable.GetString(-635232364) & New String("0"c, _decimalPlaces)

            _columnHeaders.Clear()

            ' Column 0 holds Symbol, columns 1 to 6 the first side's numbers, 7 the strike, 8
            ' Expiry and 9 to 14 the second side's numbers. This follows the field order that
            ' GroupOptionRows fills.
            cMAr(cNum, 0) = StringTable.GetString(-635232664)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            cMAr(cNum, 1) = StringTable.GetString(-635232626)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 2) = StringTable.GetString(-635232636)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 3) = StringTable.GetString(-635232614)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 4) = StringTable.GetString(-635233905)
            _columnHeaders.Add(StringTable.GetString(-635232603) & Periods & StringTable.GetString(-635232580) & Periods)
            cMAr(cNum, 5) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            cMAr(cNum, 6) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            cMAr(cNum, 7) = StringTable.GetString(-635232573)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            cMAr(cNum, 8) = StringTable.GetString(-635232554)
            _columnHeaders.Add(StringTable.GetString(-635232644))
            cMAr(cNum, 9) = StringTable.GetString(-635232626)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 10) = StringTable.GetString(-635232636)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 11) = StringTable.GetString(-635232614)
            _columnHeaders.Add(Periods)
            cMAr(cNum, 12) = StringTable.GetString(-635233905)
            _columnHeaders.Add(StringTable.GetString(-635232603) & Periods & StringTable.GetString(-635232580) & Periods)
            cMAr(cNum, 13) = StringTable.GetString(-635232263)
            _columnHeaders.Add(StringTable.GetString(-635232756))
            cMAr(cNum, 14) = StringTable.GetString(-635232590)
            _columnHeaders.Add(StringTable.GetString(-635232756))

            For Each row In rows

                cNum = cNum + 1
                cMAr(cNum, 0) = row.Symbol
                cMAr(cNum, 1) = IIf(row.Ask = 0, Nothing, row.Ask)
                cMAr(cNum, 2) = IIf(row.Bid = 0, Nothing, row.Bid)
                cMAr(cNum, 3) = IIf(row.Volume = 0, Nothing, row.Volume)
                cMAr(cNum, 4) = IIf(row.Last = 0, Nothing, row.Last)
                cMAr(cNum, 5) = IIf(row.Change = 0, Nothing, row.Change)
                cMAr(cNum, 6) = IIf(row.OpenInterest = 0, Nothing, row.OpenInterest)
                ' Only a negative strike is replaced, so a title row with Strike -1 shows the text
                ' while a real strike of 0 is still written as 0.
                cMAr(cNum, 7) = IIf((row.Strike < 0), StringTable.GetString(-635232533), row.Strike)
                ' Expiry is written as it is, with no zero test. On title rows it holds the date
                ' text, as Symbol does.
                cMAr(cNum, 8) = row.Expiry
                cMAr(cNum, 9) = IIf(row.Delta = 0, Nothing, row.Delta)
                cMAr(cNum, 10) = IIf(row.ImpliedVolatility = 0, Nothing, row.ImpliedVolatility)
                cMAr(cNum, 11) = IIf(row.Vega = 0, Nothing, row.Vega)
                cMAr(cNum, 12) = IIf(row.Gamma = 0, Nothing, row.Gamma)
                cMAr(cNum, 13) = IIf(row.Theta = 0, Nothing, row.Theta)
                cMAr(cNum, 14) = IIf(row.Rho = 0, Nothing, row.Rho)

            Next

            BuildExportGrid = cMAr

        Catch ex As System.Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Puts a title row before each run of equal dates and returns the rows as ColumnDefinition.
    ''' optionRows must have equal dates next to each other, because a date that comes back later starts a
    ''' new group. groupStarts gets the grid row of each title and groupEnds the grid row of each group's last
    ''' data row, counted as in BuildExportGrid with the header at 0. Example: two dates with two
    ''' rows each give entries [T1, a, a, T2, b, b], groupStarts = [1, 4] and groupEnds = [3, 6].
    ''' </summary>
    Private Function GroupOptionRows(ByRef optionRows() As OptionRow, ByRef groupStarts As List(Of Integer), ByRef groupEnds As List(Of Integer)) As Object

        Try
            Dim i As Integer, yoLa As Integer
            Dim groupedRows() As ColumnDefinition
            Dim upper As Integer
            Dim currentDate As System.DateTime

            yoLa = 1

            ' Both lists are cleared first, so after a failure they are empty or partly filled.
            groupStarts.Clear()
            groupEnds.Clear()

            upper = UBound(optionRows)

            ' Nothing for a DateTime is DateTime.MinValue, so the first row opens a group unless
            ' its date is exactly that value. In that case no title row is written for it and
            ' groupStarts stays empty until a different date appears.
            currentDate = Nothing
            ' Starts at the size of optionRows and grows by one for every title row.
            ReDim groupedRows(upper)
            ' i is the index of the last entry written to groupedRows, or -1 before any.
            i = -1

            For Each row As OptionRow In optionRows

                If Not currentDate = row.Date Then
                    i = i + 1
                    groupStarts.Add(i + 1)
                    ' Every title after the first closes the previous group at i. That is the new
                    ' title's index, which equals the grid row of the previous group's last data
                    ' row, because grid rows sit one below array indexes.
                    If i + 1 <> 1 Then
                        groupEnds.Add(i)
                    End If
                    ' A title row carries only the date text in Symbol and Expiry and Strike = -1,
                    ' which BuildExportGrid turns into its marker text. Its other fields are not
                    ' set here.
                    groupedRows(i).Symbol = CStr(row.Date)
                    groupedRows(i).Expiry = CStr(row.Date)
                    groupedRows(i).Strike = -1
                    ' One extra slot per title keeps the array length equal to rows plus groups,
                    ' so the last data row lands in the last slot. For example, 4 rows on 2 dates
                    ' give 6 entries, indexes 0 to 5.
                    upper = upper + 1
                    ReDim Preserve groupedRows(upper)
                    currentDate = row.Date
                End If


                i = i + 1

                ' The ColumnDefinition fields receive the OptionRow fields as listed here,
                ' whatever their names say. Ask gets Low (the call's Bid), Bid gets High (the
                ' call's Ask), Volume gets Dividend, Last gets Close3, Change gets AdjustedClose,
                ' OpenInterest gets SplitRatio and Strike gets Open.
                groupedRows(i).Symbol = row.Symbol
                groupedRows(i).Ask = row.Low
                groupedRows(i).Bid = row.High
                groupedRows(i).Volume = row.Dividend
                groupedRows(i).Last = row.Close3
                groupedRows(i).Change = row.AdjustedClose
                groupedRows(i).OpenInterest = row.SplitRatio
                groupedRows(i).Strike = row.Open

                ' The put half goes into Expiry (put name), Delta (put Bid), ImpliedVolatility
                ' (put Ask), Vega (put last sale), Gamma (put change), Theta (put volume) and Rho
                ' (put open interest).
                groupedRows(i).Expiry = row.Note
                groupedRows(i).Delta = row.Turnover
                groupedRows(i).ImpliedVolatility = row.Volume
                groupedRows(i).Vega = row.High52Week
                groupedRows(i).Gamma = row.Change
                groupedRows(i).Theta = row.ChangePercent
                groupedRows(i).Rho = row.Low52Week
            Next

            ' Closes the last group at the grid row of the last data entry. When the input is
            ' empty no group was opened, so no end is added and both lists stay empty.
            If groupStarts.Count > 0 Then
                i = i + 1
                groupEnds.Add(i)
            End If

            GroupOptionRows = groupedRows
        Catch ex As System.Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds one OptionRow per call, then merges each put into the row with the same expiry and
    ''' strike, inserting a row when none exists. The merge only walks forward through the rows, so
    ''' calls and puts pair up as intended when both lists are ordered by expiry and then strike.
    ''' Each option is cast to CBOEOption; any other type throws and the function returns Nothing.
    ''' </summary>
    Private Function ConvertOptionChain(ByRef yod As AxdlLibrary.Api.Data.YahooOptionsData) As Object

        Try
            Dim cNum As Integer, mNum As Integer, pNum As Integer
            Dim yoLC() As OptionRow
            Dim callOption As AxdlLibrary.Api.Data.YahooOption, oPuts As AxdlLibrary.Api.Data.YahooOption

            ' Count() - 1 is the upper bound. With no calls, ReDim(-1) gives an empty array and
            ' every put is handled by the final Else branch, which appends it.
            mNum = yod.CallOptions.Count() - 1
            ReDim yoLC(mNum)
            cNum = -1

            ' Call side: Date is the expiry, Open the strike, High the Ask, Low the Bid, Dividend
            ' the last sale, Symbol the name, Close3 the change, SplitRatio the open interest and
            ' AdjustedClose the volume.
            For Each callOption In yod.CallOptions
                cNum = cNum + 1
                yoLC(cNum).Date = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate
                yoLC(cNum).Open = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).Strike
                yoLC(cNum).High = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).Ask
                yoLC(cNum).Low = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).Bid
                yoLC(cNum).Dividend = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                yoLC(cNum).Symbol = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).Name
                yoLC(cNum).Close3 = callOption.Change
                yoLC(cNum).SplitRatio = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                yoLC(cNum).AdjustedClose = DirectCast(callOption, AxdlLibrary.Api.Data.CBOEOption).Volume
            Next

            ' cNum is the row the current put is compared with, and pNum is the row its fields are
            ' written to.
            pNum = 0
            cNum = 0

            For Each oPuts In yod.PutOptions

                If cNum <= UBound(yoLC) AndAlso yoLC(cNum).Date = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate Then

                    ' Same expiry and same strike: the put fills the put fields of row pNum, and
                    ' both cursors move on one row.
                    If yoLC(cNum).Open = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike Then
                        yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                        yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                        yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                        yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                        yoLC(pNum).Change = oPuts.Change
                        yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                        yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                        cNum = cNum + 1
                        pNum = pNum + 1
                    ElseIf yoLC(cNum).Open < DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike Then
                        cNum = cNum + 1
                        If FindInsertPosition(yoLC, cNum, DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate, DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike) Then
                            pNum = cNum
                            yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                            yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                            yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                            yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                            yoLC(pNum).Change = oPuts.Change
                            yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                            yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                            cNum = cNum + 1
                            pNum = pNum + 1
                        Else
                            ' No row has this expiry and strike. A new row is opened at cNum
                            ' holding only the put and its own expiry and strike, and cNum stays
                            ' on that new row while pNum moves past it.
                            mNum = mNum + 1
                            InsertRowAt(yoLC, cNum, mNum)
                            pNum = cNum
                            yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                            yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                            yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                            yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                            yoLC(pNum).Change = oPuts.Change
                            yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                            yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                            yoLC(pNum).Date = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate
                            yoLC(pNum).Open = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike
                            pNum = pNum + 1
                        End If
                    Else
                        ' The current row's strike is higher than the put's, so a new row is
                        ' inserted before it. Example: the row at 3 has strike 50 and the put has
                        ' strike 45; after the insert, row 3 holds the put, the strike 50 call
                        ' moves to row 4, and cNum becomes 4.
                        mNum = mNum + 1
                        InsertRowAt(yoLC, cNum, mNum)
                        pNum = cNum
                        yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                        yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                        yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                        yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                        yoLC(pNum).Change = oPuts.Change
                        yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                        yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                        yoLC(pNum).Date = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate
                        yoLC(pNum).Open = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike
                        cNum = cNum + 1
                        pNum = pNum + 1
                    End If

                ElseIf cNum <= UBound(yoLC) AndAlso yoLC(cNum).Date < DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate Then

                    cNum = cNum + 1
                    If FindInsertPosition(yoLC, cNum, DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate, DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike) Then
                        pNum = cNum
                        yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                        yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                        yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                        yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                        yoLC(pNum).Change = oPuts.Change
                        yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                        yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                        cNum = cNum + 1
                        pNum = pNum + 1
                    Else
                        mNum = mNum + 1
                        InsertRowAt(yoLC, cNum, mNum)
                        pNum = cNum
                        yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                        yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                        yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                        yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                        yoLC(pNum).Change = oPuts.Change
                        yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                        yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                        yoLC(pNum).Date = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate
                        yoLC(pNum).Open = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike
                        pNum = pNum + 1
                    End If

                Else

                    mNum = mNum + 1
                    InsertRowAt(yoLC, cNum, mNum)
                    pNum = cNum
                    yoLC(pNum).Volume = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Ask
                    yoLC(pNum).Turnover = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Bid
                    yoLC(pNum).High52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).LastSalePrice
                    yoLC(pNum).Note = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Name
                    yoLC(pNum).Change = oPuts.Change
                    yoLC(pNum).Low52Week = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).OpenInterest
                    yoLC(pNum).ChangePercent = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Volume
                    yoLC(pNum).Date = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).ExpirationDate
                    yoLC(pNum).Open = DirectCast(oPuts, AxdlLibrary.Api.Data.CBOEOption).Strike
                    pNum = pNum + 1

                End If

            Next

            ' The result has one row per call plus one for each put that had no matching call row.
            ConvertOptionChain = yoLC
        Catch ex As System.Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Grows yoLC to upper bound mNum and moves rows cNum to mNum - 1 down one place, then clears
    ''' the call fields of row cNum. Only the call fields, Date and Open move, while put fields stay
    ''' at their index, so this relies on the rows from cNum on not holding put data yet. Row cNum
    ''' keeps its old Date and Open until the caller overwrites them. Example: mNum = 5 and cNum = 2
    ''' move rows 2 to 4 into 3 to 5.
    ''' </summary>
    Private Sub InsertRowAt(ByRef yoLC() As OptionRow, ByRef cNum As Integer, ByVal mNum As Integer)

        ReDim Preserve yoLC(mNum)

        ' Copying runs from the end backwards so each row is copied before it is overwritten. When
        ' cNum equals mNum the loop is empty and only the new last row is cleared.
        For i As Integer = mNum To cNum + 1 Step -1
            yoLC(i).High = yoLC(i - 1).High
            yoLC(i).Low = yoLC(i - 1).Low
            yoLC(i).Dividend = yoLC(i - 1).Dividend
            yoLC(i).Symbol = yoLC(i - 1).Symbol
            yoLC(i).Close3 = yoLC(i - 1).Close3
            yoLC(i).SplitRatio = yoLC(i - 1).SplitRatio
            yoLC(i).AdjustedClose = yoLC(i - 1).AdjustedClose
            yoLC(i).Date = yoLC(i - 1).Date
            yoLC(i).Open = yoLC(i - 1).Open
        Next

        yoLC(cNum).High = 0
        yoLC(cNum).Low = 0
        yoLC(cNum).Dividend = 0
        yoLC(cNum).Symbol = Nothing
        yoLC(cNum).Close3 = 0
        yoLC(cNum).SplitRatio = 0
        yoLC(cNum).AdjustedClose = 0

    End Sub

    ''' <summary>
    ''' Scans from cNum for a row with this expiry and strike. Returns True and moves cNum there on
    ''' an exact match. When it meets the first same-expiry row with a higher strike, or the first
    ''' later expiry, cNum becomes that row, where InsertRowAt puts the new row. If the scan ends
    ''' without either, cNum becomes the row after the last.
    ''' </summary>
    Private Function FindInsertPosition(ByRef yoLC() As OptionRow, ByRef cNum As Integer, ByVal dtExpiry As System.DateTime, ByVal dStrike As Decimal) As Boolean

        Dim bFound As Boolean = False

        ' If cNum is already past UBound the loop never runs, cNum stays as it is and False is
        ' returned, so the caller appends.
        For i As Integer = cNum To UBound(yoLC)
            ' Rows with an earlier expiry, and same-expiry rows with a lower strike, are passed
            ' over without a change.
            If yoLC(i).Date = dtExpiry Then
                If yoLC(i).Open = dStrike Then
                    cNum = i
                    bFound = True
                    Exit For
                End If
                If yoLC(i).Open > dStrike Then
                    cNum = i
                    Exit For
                End If
            ElseIf yoLC(i).Date > dtExpiry Then
                cNum = i
                Exit For
            End If
            ' This is reached only when the loop has not exited early, and it leaves cNum just
            ' past the last row.
            If i = UBound(yoLC) Then cNum = i + 1
        Next

        Return bFound

    End Function
#End Region

End Class
End Namespace
