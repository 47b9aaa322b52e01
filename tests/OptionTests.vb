Imports DownloaderXLLibrary
Imports DownloaderXLLibrary.DownloaderXLManager
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Option chains (CBOE; Yahoo classic and standard view) through the download dialog, as the refresh macros'
''' DownloaderXLManager.DownloaderOptions and the main window's Download button open it, against test data.
''' </summary>
Public Class OptionTests
    ' Each call has a put at its strike; the last put sorts after every call.
    Private Const Chain = "Type,Name,Expiration,Strike,Last,Change,Bid,Ask,Volume,OpenInterest" & vbLf &
        "C,{0}A110C,2023-04-21,110,6.4,-0.2,6.3,6.5,269,8334" & vbLf & "C,{0}A115C,2023-04-21,115,2.5,0.7,2.4,2.6,265,3974" & vbLf &
        "P,{0}A110P,2023-04-21,110,1.5,0.8,1.4,1.6,665,556" & vbLf & "P,{0}A115P,2023-04-21,115,3.5,-0.6,3.4,3.6,699,1930" & vbLf &
        "C,{0}B110C,2023-05-19,110,7.9,0.8,7.8,8.1,191,4193" & vbLf & "P,{0}B110P,2023-05-19,110,2.9,0.3,2.8,3.1,21,558" & vbLf &
        "P,{0}B115P,2023-05-19,115,5.1,0.9,5.0,5.2,478,2461" & vbLf

    ''' <summary>
    ''' The Excel instance of the last Download, which Cell reads after it returns.
    ''' </summary>
    Private _excel As Excel.ApplicationClass
    ''' <summary>
    ''' Whether the last Download's dialog was reported hung; the tests expect False.
    ''' </summary>
    Private _stuck As Boolean
    ''' <summary>
    ''' A template with {0} for the ticker; xUnit builds a new instance per test, so replacing it
    ''' affects only that test.
    ''' </summary>
    Private _chain As String = Chain

    ''' <summary>Runs the download against AAA, BBB (Yahoo) and IBM (CBOE) in a temp folder; returns the message boxes.</summary>
    Private Function Download(start As Action) As List(Of Form)
        ' A unique folder per run, deleted in the Finally block even if the download fails.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "options-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        For Each t In {"AAA", "BBB", "IBM"}
            ' Each ticker gets the same chain, with {0} replaced, so AAA yields contracts such as
            ' AAAA110C.
            IO.File.WriteAllText(IO.Path.Combine(folder, t & ".options.csv"), String.Format(_chain, t))
        Next
        ' Only IBM gets a quote file, which fills the CBOE stock block.
        IO.File.WriteAllText(IO.Path.Combine(folder, "IBM.quote.csv"), "Name,Price,Net,Date,Bid,Ask,Size,Volume" & vbLf & "IBM,128.81,-0.95,2023-03-29,128.78,128.84,100,4500000")
        Dim old = AxdlLibrary.MainLoader.DataSource
        ' The loader is pointed at the folder as a file URI ending in a slash.
        AxdlLibrary.MainLoader.DataSource = New Uri(folder & "/").AbsoluteUri
        _excel = New Excel.ApplicationClass()
        ' A new Excel instance per run is handed to the library, which writes into it.
        MyExcelProperties.MyExcel = _excel
        Try
            Using d As New Dialogs(own:=GetType(DownloaderForm), wait:=5000)
                start()
                ' Hung is read before the Using block disposes d.
                _stuck = d.Hung
                Return d.Seen
            End Using
        Finally
            AxdlLibrary.MainLoader.DataSource = old
            IO.Directory.Delete(folder, True)
        End Try
    End Function

    Private Function Cell(sheet As String, address As String) As Object
        ' An empty cell gives Nothing, which the tests check with Assert.Null.
        Return _excel.Worksheets(sheet).Range(address).Value
    End Function

    ''' <summary>A refresh macro in a fresh session: the manager loads the texts (source name) itself.</summary>
    Private Function Macro(kind As TypeWebRequest, view As TypeViewOptions) As List(Of Form)
        ArrayDataSource = Nothing
        ' CBOE uses IBM, the only ticker with a quote file; output starts at B2 on sheet Opt.
        Return Download(Sub() DownloaderOptions(If(kind = TypeWebRequest.WebCboeServerOptions, "IBM", "AAA"), kind, "B2", IndexTableStil.IndexTableStillBlue, "Opt", view))
    End Function

    <Fact>
    Public Sub CboeOptionsWriteTheStockBlockThenReportTheHiddenAnchorLookupAndClose()
        Assert.Single(Macro(TypeWebRequest.WebCboeServerOptions, TypeViewOptions.Standart))
        Assert.Equal("IBMCBOE Options", Cell("Opt", "B2"))
        Assert.Null(Cell("Opt", "B3"))
        ' Quote fields land in B4:H4, in file order, with the date as a Date and the counts as
        ' Long.
        Assert.Equal(New Object() {128.81D, -0.95D, #3/29/2023#, 128.78D, 128.84D, 100L, 4500000L}, {"B4", "C4", "D4", "E4", "F4", "G4", "H4"}.Select(Function(a) Cell("Opt", a)))
        ' The option table's anchor is read through a hidden member name (""): the handler reports it and moves on.
        Assert.Null(Cell("Opt", "B6"))
        Assert.False(_stuck)
    End Sub

    <Fact>
    Public Sub YahooOptionsClassicViewGroupsRowsByExpiryWithPutsBesideTheirCalls()
        Assert.Empty(Macro(TypeWebRequest.WebYahooServerOptions, TypeViewOptions.Classic))
        Assert.False(_stuck)
        Assert.Equal("AAAYahoo! Finance Options", Cell("Opt", "B2"))
        Assert.Null(Cell("Opt", "B3"))
        ' Rows 4 to 9 across B to P, joined with spaces, so each empty cell leaves an extra space.
        Dim rows = {"4", "5", "6", "7", "8", "9"}.Select(Function(r) String.Join(" ", "BCDEFGHIJKLMNOP".Select(Function(c) Cell("Opt", c & r)))).ToList()
        ' Each expiry row puts the date in B and J; calls fill B to H as name, bid, ask, last,
        ' change, volume and open interest, the strike goes in I, and the put fills J to P, so
        ' B115P, which has no call, leaves B to H empty.
        Assert.Equal({CStr(#4/21/2023#) & "        " & CStr(#4/21/2023#) & "      ",
                      "AAAA110C 6.3 6.5 6.4 -0.2 269 8334 110 AAAA110P 1.4 1.6 1.5 0.8 665 556",
                      "AAAA115C 2.4 2.6 2.5 0.7 265 3974 115 AAAA115P 3.4 3.6 3.5 -0.6 699 1930",
                      CStr(#5/19/2023#) & "        " & CStr(#5/19/2023#) & "      ",
                      "AAAB110C 7.8 8.1 7.9 0.8 191 4193 110 AAAB110P 2.8 3.1 2.9 0.3 21 558",
                      "       115 AAAB115P 5.0 5.2 5.1 0.9 478 2461"}, rows)
    End Sub

    <Fact>
    Public Sub YahooOptionsClassicViewPlacesPutsWithoutACallInExpiryAndStrikeOrder()
        ' Puts at 130, above every April and June call, and a May expiry with no calls at all.
        _chain = "Type,Name,Expiration,Strike,Last,Change,Bid,Ask,Volume,OpenInterest" & vbLf &
            String.Join(vbLf, {"C,A110,2023-04-21,110", "C,A120,2023-04-21,120", "C,C110,2023-06-16,110", "C,C115,2023-06-16,115", "C,C120,2023-06-16,120",
                               "P,A130,2023-04-21,130", "P,B110,2023-05-19,110", "P,C110,2023-06-16,110", "P,C130,2023-06-16,130"}.Select(Function(r) r & ",1,1,1,1,1,1"))
        Assert.Empty(Macro(TypeWebRequest.WebYahooServerOptions, TypeViewOptions.Classic))
        ' Call, strike and put per row, under a date row per expiry.
        Dim rows = Enumerable.Range(4, 11).Select(Function(r) Cell("Opt", "B" & r) & " " & Cell("Opt", "I" & r) & " " & Cell("Opt", "J" & r))
        Dim day = Function(d As Date) CStr(d) & "  " & CStr(d)
        ' A put without a matching call gets its own row, placed by strike within its expiry, for
        ' example A130 after A120.
        Assert.Equal({day(#4/21/2023#), "A110 110 ", "A120 120 ", " 130 A130", day(#5/19/2023#), " 110 B110",
                      day(#6/16/2023#), "C110 110 C110", "C115 115 ", "C120 120 ", " 130 C130"}, rows)
    End Sub

    <Fact>
    Public Sub YahooOptionsStandardViewForSeveralTickersWithAnOptionSuffixAndAMissingTicker()
        ' The dialog is built directly rather than through a macro, so the texts are loaded and
        ' the settings reset first.
        LoadAllConstantLanguage()
        DownloaderXLLibrary.My.MySettings.Default.Reset()
        Dim seen = Download(Sub()
                                ' NOPE has no file in the folder; BBB|BBBB115P names a ticker
                                ' followed by one contract.
                                Dim f As New DownloaderForm With {.FormLocationValue = New Point(0, 150),
                                    .TickerArrayList = New ArrayList From {"AAA", "NOPE", "BBB|BBBB115P"}, .startDate = Today, .endDate = Today,
                                    .SheetNameRunVBAMacros = Nothing, .WebRequest = TypeWebRequest.WebYahooServerOptions, .FieldsOutputToSheet = "",
                                    .addressOutput = "C3", .CreateNewSheet = CreateSheet.TickerSheet, .PrefixSheetName = "", .DecimalPlaceFormat = 2,
                                    .DirectionOfData = TypeDirectionOfData.FTB, .StyleTableExcel = IndexTableStil.IndexTableStillBlue, .DrawChart = False,
                                    .typeViewOptions = TypeViewOptions.Standart, .DateRange = False, .RunFormDownloaderXL = True,
                                    .WithChart = LoadWithChart(0), .HeightChart = LoadHeightChart(0), .TitleChartSize = LoadTitleChartSize(0),
                                    .LegendChartSize = LoadLegendChartSize(0), .ChartStyle = 0, .ShowVolume = False, .OrderTrendLine = -1,
                                    .PeriodMovAvg = -1, .Forward = -1, .TitleTicker = "Yahoo"}
                                f.ShowDialog()
                            End Sub)
        Assert.Empty(seen)
        Assert.False(_stuck)
        ' With TickerSheet, each ticker gets its own sheet named after it, with output from C3.
        Assert.Equal("AAAYahoo! Finance Options", Cell("AAA", "C3"))
        Dim d1 = #4/21/2023#.ToString(), d2 = #5/19/2023#.ToString()
        Dim row = Function(s As String, r As Integer) String.Join(" ", "CDEFGHIJKLMNOPQRST".Select(Function(c) Cell(s, c & r)))
        ' The standard view pairs the call and the put on one row, each as name, expiry, strike,
        ' then the file's fields in order.
        Assert.Equal("AAAA110C " & d1 & " 110 6.4 -0.2 6.3 6.5 269 8334 AAAA110P " & d1 & " 110 1.5 0.8 1.4 1.6 665 556", row("AAA", 5))
        ' A put without a call still has its expiry and strike on the call side.
        Assert.Equal(" " & d2 & " 115       AAAB115P " & d2 & " 115 5.1 0.9 5.0 5.2 478 2461", row("AAA", 8))
        ' The missing ticker gets a sheet whose C3 text contains its name.
        Assert.Contains("NOPE", CStr(Cell("NOPE", "C3")))
        Assert.Equal("BBB|BBBB115PYahoo! Finance Options", Cell("BBB|BBBB115P", "C3"))
        ' The suffix keeps just that contract: row 5 holds only the put, and row 6 is empty.
        Assert.Equal("         BBBB115P " & d2 & " 115 5.1 0.9 5.0 5.2 478 2461", row("BBB|BBBB115P", 5))
        Assert.Null(Cell("BBB|BBBB115P", "L6"))
    End Sub
End Class
