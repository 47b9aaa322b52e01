Imports System.Text.RegularExpressions
Imports AxdlLibrary
Imports DownloaderXLLibrary
Imports Excel = Microsoft.Office.Interop.Excel
Imports M = DownloaderXLLibrary.DownloaderXLManager

''' <summary>
''' The download dialog's jobs, started as the main window's Download button and the refresh macros
''' (DownloaderXLManager.Downloader*) start it, against quote files written here for the loader.
''' </summary>
Public Class DownloadTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own temporary folder of
    ''' quote files, which Dispose deletes.
    ''' </summary>
    Private ReadOnly _folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ''' <summary>
    ''' MainLoader's source and timeout are shared, so the values found here are kept for Dispose to
    ''' put back.
    ''' </summary>
    Private ReadOnly _source As String = MainLoader.DataSource
    Private ReadOnly _timeout As Integer = MainLoader.TimeoutMilliseconds
    ''' <summary>
    ''' Port 0 lets the system choose a free port. Connections are accepted, but nothing ever reads
    ''' or answers them, so a request waits until the loader's timeout.
    ''' </summary>
    Private ReadOnly _server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    Private ReadOnly X As New Excel.ApplicationClass()
    ''' <summary>The message boxes' texts; "hung" when the dialog did not close by itself.</summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>Per ticker started: the message label, then the bar's value and maximum.</summary>
    Private ReadOnly Progress As New List(Of String)

    Public Sub New()
        IO.Directory.CreateDirectory(_folder)
        ' The trailing slash matters: the loader appends "<ticker>.history.csv" to this source, as
        ' the failed-ticker titles below show, and without the slash the file name would run into
        ' the folder name.
        MainLoader.DataSource = New Uri(_folder & "/").AbsoluteUri
        MyExcelProperties.MyExcel = X
        M.LoadAllConstantLanguage()
        ' Each row is a date and seven numbers. Only the first two rows fall inside the window's
        ' date range. The last number is what the PiFin test reads back as open interest.
        Write("MSFT.history", "2023-01-03,1.1,2.1,0.1,1.5,100,1.4,7", "2023-01-04,1.2,2.2,0.2,1.6,200,1.5,8", "2023-02-01,9,9,9,9,9,9,9")
        Write("IBM.history", "2023-01-04,3.1,4.1,2.1,3.5,300,3.4,9")
        ' EMPTY's only row lies outside every range these tests ask for, so its download finds the
        ' file but gives no rows.
        Write("EMPTY.history", "2022-06-01,1,1,1,1,1,1,1")
        ' Of these four rows, only the two middle ones fall inside the range the dividends test
        ' requests.
        Write("MSFT.dividends", "2022-11-16,0.68", "2023-01-04,0.70", "2023-01-05,0.71", "2023-03-01,0.72")
    End Sub

    Private Sub Write(name As String, ParamArray rows As String())
        ' Every file starts with a placeholder first line, and the rows follow, joined by LF.
        IO.File.WriteAllText(IO.Path.Combine(_folder, name & ".csv"), "header" & vbLf & String.Join(vbLf, rows))
    End Sub

    ''' <summary>Points the loader at a local server that takes each request and never answers.</summary>
    Private Sub Silent(timeout As Integer)
        _server.Start()
        ' From here to the end of the test, every download goes to the silent server, which is why
        ' AFailedAnEmpty... calls Silent only after its window run.
        MainLoader.DataSource = "http://127.0.0.1:" & DirectCast(_server.LocalEndpoint, Net.IPEndPoint).Port & "/"
        MainLoader.TimeoutMilliseconds = timeout
    End Sub

    ''' <summary>Runs a download, answering its message boxes; a dialog still open after 20 s is closed.</summary>
    Private Sub Run(download As Action)
        ' The download window is left to close itself for 20 s, while message boxes are answered
        ' and their texts collected. A window still open after that is closed and sets Hung.
        Using d As New Dialogs(Sub(f) Messages.Add(Dialogs.MessageText(f)), GetType(DownloaderForm))
            download()
            If d.Hung Then Messages.Add("hung")
        End Using
    End Sub

    ''' <summary>As a refresh macro calls the manager in a session where the main window was never opened.</summary>
    Private Sub Macro(download As Action)
        M.ArrayDataSource = Nothing
        Run(download)
    End Sub

    ''' <summary>The dialog as the main window's Download button builds and shows it (DownloaderXLForm.Download.vb).</summary>
    Private Sub Window(tickers As String(), source As M.TypeWebRequest, sheets As M.CreateSheet, Optional chart As Boolean = False, Optional cancel As Boolean = False)
        Dim f As New DownloaderForm
        f.FormLocationValue = New Point(0, 150)
        f.TickerArrayList = New ArrayList(tickers)
        f.startDate = #1/3/2023#
        f.endDate = #1/5/2023#
        ' The window run passes no sheet name, so where the data goes follows CreateNewSheet. The
        ' macro runs instead pass SheetNameRunVBAMacros and get that named sheet.
        f.SheetNameRunVBAMacros = Nothing
        f.periodicity = "d"
        f.WebRequest = source
        f.FieldsOutputToSheet = ".Date.Close"
        f.addressOutput = "A1"
        f.CreateNewSheet = sheets
        f.PrefixSheetName = ""
        f.DecimalPlaceFormat = 2
        f.DirectionOfData = M.TypeDirectionOfData.FBT
        f.StyleTableExcel = M.IndexTableStil.IndexTableStillGreen
        f.DrawChartType = M.TypeChartLine.CandlestickChart
        f.DrawChart = chart
        f.DateRange = False
        f.RunFormDownloaderXL = True
        f.WithChart = M.LoadWithChart(0)
        f.HeightChart = M.LoadHeightChart(0)
        f.TitleChartSize = M.LoadTitleChartSize(0)
        f.LegendChartSize = M.LoadLegendChartSize(0)
        f.ChartStyle = M.IndexChartStill.IndexStyleChartDark
        f.ShowVolume = False
        f.OrderTrendLine = -1
        f.PeriodMovAvg = -1
        f.Forward = -1
        f.TitleTicker = "Daily" & vbLf
        ' Relies on the form's control order: the first Label changes as each ticker starts, and
        ' the second then holds the ticker. Each change records entries such as "MSFT 1/2".
        Dim labels = f.Controls.OfType(Of Label)().ToArray(), bar = f.Controls.OfType(Of ProgressBar)().Single()
        AddHandler labels(0).TextChanged, Sub() Progress.Add(labels(1).Text & " " & bar.Value & "/" & bar.Maximum)
        ' BeginInvoke queues the click for the dialog's own message loop, so it runs after Shown
        ' returns and while the first ticker is loading. Single throws if the form has more than
        ' one Button.
        If cancel Then AddHandler f.Shown, Sub() f.BeginInvoke(New Action(AddressOf f.Controls.OfType(Of Button)().Single().PerformClick))
        ' ShowDialog returns when the form closes itself, or when Dialogs closes it after 20 s.
        Run(Sub() f.ShowDialog())
    End Sub

    Private Function Sheet(name As String) As Excel.Worksheet
        Return DirectCast(X.Worksheets(name), Excel.Worksheet)
    End Function

    Private Shared Function Cells(ws As Excel.Worksheet, address As String) As Object()
        ' A multi-cell Value is a two-dimensional array that casts row by row, so A3:B4 gives A3,
        ' B3, A4, B4.
        Return DirectCast(ws.Range(address).Value, Array).Cast(Of Object)().ToArray()
    End Function

    Private Function Names() As String()
        ' Sorted so the assertions do not depend on the order in which sheets were added.
        Return X.Worksheets.Cast(Of Excel.Worksheet)().Select(Function(s) s.Name).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub YahooQuotesFromTheWindowGiveANewSheetPerTickerInTurn()
        ' Two NewSheet runs over the same tickers: the second run gets new sheets suffixed "(1)"
        ' rather than reusing MSFT and IBM.
        Window({"MSFT", "IBM"}, M.TypeWebRequest.WebYahooServer, M.CreateSheet.NewSheet)
        Window({"MSFT", "IBM"}, M.TypeWebRequest.WebYahooServer, M.CreateSheet.NewSheet)
        Assert.Empty(Messages)
        Assert.Equal({"MSFT 1/2", "IBM 2/2", "MSFT 1/2", "IBM 2/2"}, Progress)
        Assert.Equal({"IBM", "IBM(1)", "MSFT", "MSFT(1)", "Sheet1"}, Names())
        ' The hidden captions and field names give a blank header row, every field whatever was ticked, prices as "00".
        Dim ws = Sheet("MSFT(1)")
        Assert.StartsWith("MSFTDaily", CStr(ws.Range("A1").Value))
        Assert.Null(ws.Range("A2").Value)
        Assert.Equal(50, CInt(ws.Range("A2:G2").Interior.ColorIndex))
        ' Decimal and Long literals are used because Assert.Equal compares the boxed values' types
        ' as well, so a Double 1.1 would not equal 1.1D.
        Assert.Equal(New Object() {#1/3/2023#, 1.1D, 2.1D, 0.1D, 1.5D, 100L, 1.4D}, Cells(ws, "A3:G3"))
        Assert.Equal(#1/4/2023#, ws.Range("A4").Value)
        ' A5 stays empty because the row past the end date is left out.
        Assert.Null(ws.Range("A5").Value)
        Assert.Equal("00", ws.Range("B2:B4").NumberFormat)
        Assert.Equal(#1/4/2023#, Sheet("IBM").Range("A3").Value)
    End Sub

    <Fact>
    Public Sub GoogleQuotesThroughTheManagerFillTheNamedSheetNewestFirst()
        ' Sheet1 stays active and holds a marker in B4, so the test shows that the data went to
        ' the named "Data" sheet and left the active sheet alone.
        X.Worksheets.Add().Name = "Data"
        Sheet("Sheet1").Activate()
        Sheet("Sheet1").Range("B4").Value = "kept"
        Macro(Sub() M.Downloader("MSFT", M.TypeWebRequest.WebGoogleServer, #1/3/2023#, #1/5/2023#, "d", ".Date.Close", "Full Data", M.TypeDirectionOfData.FTB, "B2", SheetNameRunVBAMacros:="Data"))
        Assert.Empty(Messages)
        Dim ws = Sheet("Data")
        Assert.StartsWith("MSFT", CStr(ws.Range("B2").Value))
        Assert.EndsWith("Google Finance", CStr(ws.Range("B2").Value))
        ' With FTB the newest row comes first: B4 holds the second CSV row and B5 the first.
        Assert.Equal(New Object() {#1/4/2023#, 1.2D}, Cells(ws, "B4:C4"))
        Assert.Equal(#1/3/2023#, ws.Range("B5").Value)
        Assert.Equal(23, CInt(ws.Range("B3:H3").Interior.ColorIndex))
        Assert.Equal("kept", Sheet("Sheet1").Range("B4").Value)
    End Sub

    <Fact>
    Public Sub PiFinQuotesFromTheWindowGoToTheTickerSheetWithOpenInterest()
        ' TickerSheet reuses the sheet named after the ticker, so two runs still leave just MSFT
        ' and Sheet1.
        Window({"MSFT"}, M.TypeWebRequest.WebPiFinServer, M.CreateSheet.TickerSheet)
        Window({"MSFT"}, M.TypeWebRequest.WebPiFinServer, M.CreateSheet.TickerSheet)
        Assert.Empty(Messages)
        Assert.Equal({"MSFT", "Sheet1"}, Names())
        Dim ws = Sheet("MSFT")
        Assert.EndsWith("PiFinance", CStr(ws.Range("A1").Value))
        ' Column G holds each row's last CSV field (7, then 8) as Long.
        Assert.Equal(New Object() {7L, 8L}, Cells(ws, "G3:G4"))
    End Sub

    <Fact>
    Public Sub DividendsThroughTheManagerFillTheNamedSheetForTheDates()
        Macro(Sub() M.DownloaderDividends("MSFT", #12/1/2022#, #2/1/2023#, ".Date", M.TypeDirectionOfData.FBT, "A1", SheetNameRunVBAMacros:="Div"))
        Assert.Empty(Messages)
        Dim ws = Sheet("Div")
        Assert.EndsWith("Yahoo! Finance Dividends", CStr(ws.Range("A1").Value))
        ' The title carries the requested range in the form shown in this assertion. Only the two
        ' rows inside that range reach A3:B4.
        Assert.Contains("12/01/2022 - 02/01/2023", CStr(ws.Range("A1").Value))
        Assert.Equal(New Object() {#1/4/2023#, 0.7D, #1/5/2023#, 0.71D}, Cells(ws, "A3:B4"))
        Assert.Null(ws.Range("A5").Value)
    End Sub

    <Fact>
    Public Sub AChartStopsAtItsHiddenMemberNameAfterEachTable()
        Window({"MSFT", "IBM"}, M.TypeWebRequest.WebYahooServer, M.CreateSheet.TickerSheet, chart:=True)
        ' Each chart step stops at the hidden member name of its first CallByName and leaves an empty chart.
        Assert.Equal(2, Messages.Count)
        Assert.All(Messages, Sub(m) Assert.StartsWith("Overload resolution failed because no accessible 'Item'", m))
        For Each s In {"MSFT", "IBM"}
            Assert.NotNull(Sheet(s).Range("A3").Value)
            Assert.Single(Sheet(s).Shapes.Cast(Of Object)())
        Next
    End Sub

    ''' <summary>
    ''' What VBA refuses in a module under Option Explicit: a line that starts with "&amp;", several arguments in
    ''' parentheses without Call, a variable assigned but never declared, a Sub without End Sub.
    ''' </summary>
    Private Shared Function VbaFaults(code As String) As List(Of String)
        ' Lines joins with CRLF, so the code is split on that. Trimming makes indentation
        ' irrelevant to every rule below.
        Dim lines = code.Split({vbCrLf}, StringSplitOptions.None).Select(Function(l) l.Trim()).ToArray()
        ' Collects the word after "Dim" and after each comma on Dim lines; for example, "Dim a As
        ' String, b" declares a and b.
        Dim declared = lines.Where(Function(l) l.StartsWith("Dim ")).SelectMany(Function(l) Regex.Matches(l, "(?:Dim|,)\s*(\w+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)).ToList()
        ' A line such as "Foo(a, b)" is a call with several arguments in parentheses and no Call
        ' keyword.
        Dim faults = lines.Where(Function(l) l.StartsWith("&") OrElse Regex.IsMatch(l, "^\w+\(.*,.*\)$")).ToList()
        ' A line of the form "name =" whose name was never declared is added as a fault under that
        ' name.
        faults.AddRange(lines.Select(Function(l) Regex.Match(l, "^(\w+)\s*=").Groups(1).Value).Where(Function(v) v <> "" AndAlso Not declared.Contains(v)))
        ' A mismatch between lines starting "Sub " and "End Sub" lines adds a single "End Sub"
        ' fault.
        If lines.Count(Function(l) l.StartsWith("Sub ")) <> lines.Count(Function(l) l = "End Sub") Then faults.Add("End Sub")
        Return faults
    End Function

    <Fact>
    Public Sub TheWindowWritesTheRefreshMacroIntoTheTickerSheet()
        Window({"MSFT"}, M.TypeWebRequest.WebYahooServer, M.CreateSheet.TickerSheet)
        Macro(Sub() M.Downloader("IBM", M.TypeWebRequest.WebYahooServer, #1/3/2023#, #1/5/2023#, "d", ".Date", "Full Data", M.TypeDirectionOfData.FTB, "A1", SheetNameRunVBAMacros:="IBM"))
        ' Components are named by the sheet's code name, not its tab name, so the lookup goes
        ' through CodeName.
        Dim code = Function(s As String) X.ActiveWorkbook.VBProject.VBComponents.Item(Sheet(s).CodeName).CodeModule
        Dim text = Function() code("MSFT").Lines(1, code("MSFT").CountOfLines)
        ' The macro written into MSFT's module names MSFT as its target sheet.
        Assert.Contains("sSheetName  =""MSFT""", text())
        Assert.Empty(VbaFaults(text()))
        ' The macro run, given SheetNameRunVBAMacros, still downloads into IBM but writes no code
        ' into that sheet's module.
        Assert.Equal(0, code("IBM").CountOfLines)
        Assert.Contains("01/03/2023 - 01/05/2023", CStr(Sheet("IBM").Range("A1").Value))
        ' The dividends macro takes the same name, so it replaces the quotes macro.
        Window({"MSFT"}, M.TypeWebRequest.WebYahooServerDividends, M.CreateSheet.TickerSheet)
        ' text() reads the module again, so this sees the dividends macro that replaced the quotes
        ' one.
        Assert.Contains("Dividends", text())
        Assert.Empty(VbaFaults(text()))
    End Sub

    <Fact>
    Public Sub TheActiveSheetChoiceReportsItsHiddenMemberNameForEachTickerAndGoesOn()
        Dim sources = {M.TypeWebRequest.WebYahooServer, M.TypeWebRequest.WebGoogleServer, M.TypeWebRequest.WebPiFinServer, M.TypeWebRequest.WebYahooServerDividends}
        For Each source In sources
            ' Four sources times two tickers gives the eight messages below, one per ticker.
            Window({"MSFT", "IBM"}, source, M.CreateSheet.ActiveSheet)
        Next
        ' The active sheet's name is read through a hidden member name (""): each ticker reports it, then the next one starts.
        Assert.Equal(8, Messages.Count)
        Assert.DoesNotContain("hung", Messages)
        Assert.Equal(sources.SelectMany(Function(s) {"MSFT 1/2", "IBM 2/2"}), Progress)
        ' No sheets are added: the ActiveSheet choice writes into the existing sheet.
        Assert.Equal({"Sheet1"}, Names())
    End Sub

    <Fact>
    Public Sub AFailedAnEmptyAndATimedOutTickerEachGiveOneRedLine()
        ' NOPE has no file, EMPTY has no rows in range, and MSFT loads normally. Each still gets
        ' its own new sheet.
        Window({"NOPE", "EMPTY", "MSFT"}, M.TypeWebRequest.WebYahooServer, M.CreateSheet.NewSheet)
        ' Set after the window run, so only the IBM macro reaches the silent server, and it gives
        ' up after 300 ms.
        Silent(300)
        Macro(Sub() M.Downloader("IBM", M.TypeWebRequest.WebYahooServer, #1/3/2023#, #1/5/2023#, "d", ".Date", "Full Data", M.TypeDirectionOfData.FTB, "A1", SheetNameRunVBAMacros:="Slow"))
        Assert.Empty(Messages)
        Assert.Equal({"EMPTY", "MSFT", "NOPE", "Sheet1", "Slow"}, Names())
        ' The failed ticker's title carries the address it tried, then the ticker and the source
        ' name.
        Assert.Matches("NOPE\.history\.csv.*NOPEYahoo! Finance$", CStr(Sheet("NOPE").Range("A1").Value))
        Assert.Matches("EMPTYYahoo! Finance.*2023", CStr(Sheet("EMPTY").Range("A1").Value))
        Assert.Matches("^http://127\.0\.0\.1:\d+/IBM\.history\.csvIBMYahoo! Finance$", CStr(Sheet("Slow").Range("A1").Value))
        For Each s In {"NOPE", "EMPTY", "Slow"}
            ' ColorIndex 3 is red in Excel's default palette, and row 2 is empty on each of these
            ' sheets.
            Assert.Equal(3, CInt(Sheet(s).Range("A1").Font.ColorIndex))
            Assert.Null(Sheet(s).Range("A2").Value)
        Next
        Assert.Equal(#1/3/2023#, Sheet("MSFT").Range("A3").Value)
    End Sub

    <Fact>
    Public Sub CancelStopsTheDownloadAndClosesTheDialog()
        ' The server never answers and the timeout is 500 ms, so MSFT is still loading when the
        ' queued cancel click arrives.
        Silent(500)
        Window({"MSFT", "IBM"}, M.TypeWebRequest.WebYahooServer, M.CreateSheet.TickerSheet, cancel:=True)
        Dim clock = Stopwatch.StartNew()
        ' Keeps pumping messages for 1.5 s after ShowDialog returns, so that a second ticker or a
        ' new sheet started late would show up in the assertions below.
        Do While clock.ElapsedMilliseconds < 1500
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.Empty(Messages)
        ' Only MSFT had started when Cancel was clicked; IBM never starts, and no sheet is made.
        Assert.Equal({"MSFT 1/2"}, Progress)
        Assert.Equal({"Sheet1"}, Names())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stop also works on a listener that was never started. The shared loader settings go back
        ' to what the constructor found, and the folder is removed with its files.
        _server.Stop()
        MainLoader.DataSource = _source
        MainLoader.TimeoutMilliseconds = _timeout
        IO.Directory.Delete(_folder, True)
    End Sub
End Class
