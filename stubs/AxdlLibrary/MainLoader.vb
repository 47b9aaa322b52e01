' Stand-in for the vendor's quote loader (AxdlLibrary.MainLoader): fetches "<TICKER>.<kind>.csv" (kind = history,
' dividends, options, quote) from the address in DataSource through System.Net.WebRequest and raises its events
' from a worker thread, as a network loader does.
Namespace AxdlLibrary
    Public Class MainLoader
        ' Base address of the CSV files (file: or http: URI): AXDL_DATA_SOURCE, else the "data" folder beside this assembly.
        Public Shared Property DataSource As String = DefaultDataSource()
        Public Shared Property TimeoutMilliseconds As Integer = 30000

        Public Event OnRequestFinished(ByVal request As AxdlRequest)
        Public Event OnRequestStart(ByVal request As AxdlRequest)
        Public Event OnRequestTimeOut(ByVal request As AxdlRequest)
        Public Event OnRequestWebExceprion(ByVal exception As WebException, ByVal request As AxdlRequest)

        Private ReadOnly _running As New Dictionary(Of Type, AxdlRequest)

        Public Sub StartLoadYahooHistoricalData(ByRef startDate As Date, ByRef endDate As Date, ByRef ticker As String, ByRef periodicity As String)
            Dim s = startDate, e = endDate, p = periodicity
            Start(New LoadYahooHistoricalDataRequest With {.TickerName = ticker},
                  Function(r) New LoadYahooHistoricalDataResponse With {.HistoricalData = New YahooHistoricalData With {
                      .TickerName = r.TickerName, .ParameterList = ReadHistory(Of YahooHistoricalParameter)(r, s, e, p)}})
        End Sub

        Public Sub StartLoadGoogleHistoricalData(ByRef startDate As Date, ByRef endDate As Date, ByRef ticker As String, ByRef periodicity As String)
            Dim s = startDate, e = endDate, p = periodicity
            Start(New LoadGoogleHistoricalDataRequest With {.TickerName = ticker},
                  Function(r) New LoadGoogleHistoricalDataResponse With {.HistoricalData = New GoogleHistoricalData With {
                      .TickerName = r.TickerName, .ParameterList = ReadHistory(Of YahooHistoricalParameter)(r, s, e, p)}})
        End Sub

        Public Sub StartLoadPifinHistoricalData(ByRef ticker As String, ByRef startDate As Date, ByRef endDate As Date)
            Dim s = startDate, e = endDate
            Start(New LoadPIFINHistoricalDataRequest With {.TickerName = ticker},
                  Function(r) New LoadPIFINHistoricalDataResponse With {.PIFINHistoricalData = New PIFINHistoricalData With {
                      .TickerName = r.TickerName, .ParameterList = ReadHistory(Of PIFINHistoricalParameter)(r, s, e, "d")}})
        End Sub

        Public Sub StartLoadYahooDividendsData(ByRef ticker As String, ByRef startDate As Date, ByRef endDate As Date)
            Dim s = startDate.Date, e = endDate.Date
            Start(New LoadYahooDividendsDataRequest With {.TickerName = ticker},
                  Function(r) New LoadYahooDividendsDataResponse With {.YahooDividendData = New YahooDividendData With {
                      .TickerName = r.TickerName,
                      .Dividends = (From f In Fetch(r, "dividends") Let d = ToDate(f(0)) Where d >= s AndAlso d <= e Order By d
                                    Select New YahooDividend With {.DividendDate = d, .Dividend = Utils.ToNumber(f(1))}).ToList()}})
        End Sub

        Public Sub StartLoadCBOEOptionsData(ByRef ticker As String)
            Start(New LoadCBOEOptionDataRequest With {.TickerName = ticker},
                  Function(r)
                      Dim q = Fetch(r, "quote")(0)
                      Dim options = ReadOptions(r)
                      Return New LoadCBOEOptionDataResponse With {.Stock = New CBOEStock With {
                          .Name = q(0), .Price = Utils.ToNumber(q(1)), .Net = Utils.ToNumber(q(2)), .StockDate = ToDate(q(3)),
                          .Bid = Utils.ToNumber(q(4)), .Ask = Utils.ToNumber(q(5)), .Size = CLng(Utils.ToNumber(q(6))),
                          .Volume = CLng(Utils.ToNumber(q(7))), .CallOptions = options("C").ToList(), .PutOptions = options("P").ToList()}}
                  End Function)
        End Sub

        Public Sub StartLoadYahooOptionsData(ByRef ticker As String)
            Start(New LoadYahooOptionsDataRequest With {.TickerName = ticker},
                  Function(r)
                      Dim options = ReadOptions(r)
                      Return New LoadYahooOptionsDataResponse With {.YahooOptionData = New YahooOptionsData With {
                          .CallOptions = options("C").Cast(Of YahooOption).ToList(), .PutOptions = options("P").Cast(Of YahooOption).ToList()}}
                  End Function)
        End Sub

        ' No data source serves these quotes: the request fails as an unreachable server would.
        Public Sub StartLoadBtcEHistoricalData(ByRef ticker As String, ByRef exchange As String)
            Start(New LoadBtcEDataRequest With {.TickerName = ticker},
                  Function(r) As Object
                      Throw New WebException("No data source for BtcE quotes.", WebExceptionStatus.NameResolutionFailure)
                  End Function)
        End Sub

        Public Sub AbortLoadYahooHistricalData()
            Abort(GetType(LoadYahooHistoricalDataRequest))
        End Sub

        Public Sub AbortLoadGoogleHistoricalData()
            Abort(GetType(LoadGoogleHistoricalDataRequest))
        End Sub

        Public Sub AbortPifinHistoricalData()
            Abort(GetType(LoadPIFINHistoricalDataRequest))
        End Sub

        Public Sub AbortLoadYahooDividendsData()
            Abort(GetType(LoadYahooDividendsDataRequest))
        End Sub

        Public Sub AbortLoadCBOEOptionsData()
            Abort(GetType(LoadCBOEOptionDataRequest))
        End Sub

        Public Sub AbortYahooOptionsData()
            Abort(GetType(LoadYahooOptionsDataRequest))
        End Sub

        Private Shared Function DefaultDataSource() As String
            Dim setting = Environment.GetEnvironmentVariable("AXDL_DATA_SOURCE")
            If Not String.IsNullOrEmpty(setting) Then Return setting
            Return New Uri(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(MainLoader).Assembly.Location), "data")).AbsoluteUri
        End Function

        ' Returns at once; the request runs on its own thread. A later request of the same kind replaces it for Abort.
        Private Sub Start(request As AxdlRequest, load As Func(Of AxdlRequest, Object))
            SyncLock _running
                _running(request.GetType()) = request
            End SyncLock
            RaiseEvent OnRequestStart(request)
            Dim worker As New Thread(Sub() Run(request, load)) With {.IsBackground = True}
            worker.Start()
        End Sub

        Private Sub Abort(kind As Type)
            Dim request As AxdlRequest = Nothing
            SyncLock _running
                If _running.TryGetValue(kind, request) Then _running.Remove(kind)
            End SyncLock
            If request IsNot Nothing Then request.Abort()
        End Sub

        ' Any failure (no file, HTTP error, unreadable data) is reported as a WebException, a time-out as such;
        ' then Finished, with Response left Nothing. An aborted request raises nothing.
        Private Sub Run(request As AxdlRequest, load As Func(Of AxdlRequest, Object))
            Try
                Dim response = load(request)
                If Not request.Aborted Then request.Response = response
            Catch ex As Exception
                Dim webEx = TryCast(ex, WebException)
                If request.Aborted Then
                    Return
                ElseIf webEx IsNot Nothing AndAlso webEx.Status = WebExceptionStatus.Timeout Then
                    RaiseEvent OnRequestTimeOut(request)
                Else
                    RaiseEvent OnRequestWebExceprion(If(webEx, New WebException(ex.Message, ex)), request)
                End If
            End Try
            If Not request.Aborted Then RaiseEvent OnRequestFinished(request)
        End Sub

        ' The data rows (header line skipped) of <DataSource>/<TICKER>.<kind>.csv, split at commas.
        Private Shared Function Fetch(request As AxdlRequest, kind As String) As String()()
            Dim url As New Uri(DataSource.TrimEnd("/"c) & "/" & Uri.EscapeDataString(request.TickerName.ToUpperInvariant()) & "." & kind & ".csv")
            Dim web = WebRequest.Create(url)
            web.Timeout = TimeoutMilliseconds
            request.Begin(url, web)
            Using answer = web.GetResponse(), reader As New IO.StreamReader(answer.GetResponseStream())
                Return reader.ReadToEnd().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1).
                    Select(Function(line) line.Split(","c)).ToArray()
            End Using
        End Function

        Private Shared Function ToDate(value As String) As Date
            Return Date.Parse(value, CultureInfo.InvariantCulture)
        End Function

        ' history columns: Date,Open,High,Low,Close,Volume,AdjClose,OpenInterest. Rows in [startDate, endDate], oldest
        ' first; "w"/"m" give one row per week (from Monday)/month: first open, max high, min low, last close,
        ' summed volume, last adj close and open interest, dated by the period's first trading day.
        Private Shared Function ReadHistory(Of T As {YahooHistoricalParameter, New})(request As AxdlRequest, startDate As Date, endDate As Date, periodicity As String) As List(Of T)
            Dim days = (From f In Fetch(request, "history") Let d = ToDate(f(0)) Where d >= startDate.Date AndAlso d <= endDate.Date Order By d
                        Select Quote(Of T)(d, Utils.ToNumber(f(1)), Utils.ToNumber(f(2)), Utils.ToNumber(f(3)), Utils.ToNumber(f(4)),
                                           CLng(Utils.ToNumber(f(5))), Utils.ToNumber(f(6)), CLng(Utils.ToNumber(f(7))))).ToList()
            Dim period As Func(Of Date, Date)
            Select Case LCase(periodicity)
                Case "w" : period = Function(d) d.AddDays(-((CInt(d.DayOfWeek) + 6) Mod 7))
                Case "m" : period = Function(d) New Date(d.Year, d.Month, 1)
                Case Else : Return days
            End Select
            Return days.GroupBy(Function(q) period(q.QuoteDate)).
                Select(Function(g) Quote(Of T)(g.First().QuoteDate, g.First().Open, g.Max(Function(q) q.High), g.Min(Function(q) q.Low),
                                               g.Last().Close, g.Sum(Function(q) q.Volume), g.Last().AdjClose, OpenInterest(g.Last()))).ToList()
        End Function

        Private Shared Function Quote(Of T As {YahooHistoricalParameter, New})(d As Date, open As Decimal, high As Decimal, low As Decimal, close As Decimal, volume As Long, adjClose As Decimal, openInterest As Long) As T
            Dim q As New T With {.QuoteDate = d, .Open = open, .High = high, .Low = low, .Close = close, .Volume = volume, .AdjClose = adjClose}
            Dim pifin = TryCast(CObj(q), PIFINHistoricalParameter)
            If pifin IsNot Nothing Then pifin.OpenInterest = openInterest
            Return q
        End Function

        Private Shared Function OpenInterest(q As YahooHistoricalParameter) As Long
            Dim pifin = TryCast(q, PIFINHistoricalParameter)
            Return If(pifin Is Nothing, 0, pifin.OpenInterest)
        End Function

        ' options columns: Type (C/P),Name,Expiration,Strike,Last,Change,Bid,Ask,Volume,OpenInterest; by expiry, then strike.
        Private Shared Function ReadOptions(request As AxdlRequest) As ILookup(Of String, CBOEOption)
            Return (From f In Fetch(request, "options")
                    Let o = New CBOEOption With {.Name = f(1), .ExpirationDate = ToDate(f(2)), .Strike = Utils.ToNumber(f(3)),
                        .LastSalePrice = Utils.ToNumber(f(4)), .Change = Utils.ToNumber(f(5)), .Net = Utils.ToNumber(f(5)), .Bid = Utils.ToNumber(f(6)),
                        .Ask = Utils.ToNumber(f(7)), .Volume = Utils.ToNumber(f(8)), .OpenInterest = Utils.ToNumber(f(9))}
                    Order By o.ExpirationDate, o.Strike
                    Select Kind = f(0).Trim().ToUpperInvariant(), o).ToLookup(Function(x) x.Kind, Function(x) x.o)
        End Function
    End Class

    Public NotInheritable Class Utils
        Private Sub New()
        End Sub

        ' Reads a number written with a dot as decimal separator (e.g. "14.0"); throws FormatException otherwise.
        Public Shared Function ToNumber(value As String) As Decimal
            Return Decimal.Parse(value, NumberStyles.Number, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
