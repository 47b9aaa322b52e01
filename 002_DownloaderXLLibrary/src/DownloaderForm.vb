' Shows a small progress window that downloads market data for a list of tickers one at a time
' through a MainLoader and writes the results, or an error text, into Excel sheets. Callers fill
' the public properties first. The Shown event sizes the progress bar and calls ProcessNextTicker
' at index 0. Completions arrive through the loader's OnRequestFinished event in HandleResponse,
' which either marshals the typed response to a UI-thread processing method or writes the pending
' error text. Either path advances indexTicker and calls ProcessNextTicker again, so the tickers
' form a callback chain rather than a loop, and the form closes itself once the index passes the
' end of the list.
Imports System.Net
Imports AxdlLibrary
Imports AxdlLibrary.Api.Data
Imports AxdlLibrary.Api.Requests
Imports AxdlLibrary.Api.Responses
Imports RefEditControl

Namespace DownloaderXLLibrary
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DownloaderForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for designer components; Dispose releases it only when disposing is True.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents LabelMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressBarProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelQuery As System.Windows.Forms.Label
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

#Region "DeclarationsVar"

    '************************************************************************************************************************

    Private ReadOnly _mainLoader As AxdlLibrary.MainLoader

    ''' <summary>
    ''' Tickers to process, read by index; each item's ToString is the symbol, and for option
    ''' requests it may carry an expiry part after the configured separator.
    ''' </summary>
    Private _tickers As ArrayList
    Private _startDateValue As Date
    Private _endDateValue As Date
    Private _periodicityValue As String
    ''' <summary>
    ''' Selects which MainLoader start method ProcessNextTicker calls and, used as an index, which
    ''' data-source name NameDataCource returns.
    ''' </summary>
    Private _webRequestType As DownloaderXLManager.TypeWebRequest
    Private _sheetPrefix As String
    Private _fieldsOutput As String
    Private _outputAddress As String
    Private _decimalPlaces As Int32
    Private _dataDirection As DownloaderXLManager.TypeDirectionOfData
    Private _useDateRange As Boolean
    Private _tableStyle As DownloaderXLManager.IndexTableStil
    Private _drawChartFlag As Boolean
    Private _chartLineType As DownloaderXLManager.TypeChartLine
    Private _chartWidth As Double
    Private _chartHeight As Double
    Private _showVolumeFlag As Boolean
    Private _chartStyleIndex As DownloaderXLManager.IndexChartStill
    Private _tickerTitle As String
    Private _viewMode As DownloaderXLManager.TypeViewOptions
    ''' <summary>
    ''' Sheet mode for ResolveSheetName; the constructor stores a raw -1 here, and a value matching
    ''' none of the three checked modes leaves the resolved sheet name Nothing.
    ''' </summary>
    Private _sheetCreation As DownloaderXLManager.CreateSheet
    ''' <summary>
    ''' When set, overrides the sheet mode: every output goes to this sheet, passed through
    ''' EnsureSheetExists first.
    ''' </summary>
    Private _vbaSheetName As String = Nothing
    ''' <summary>
    ''' Exposed as RunFormDownloaderXL; when True, historical output calls CreateMacrosSheet for the
    ''' target sheet before writing.
    ''' </summary>
    Private _appendToSheet As Boolean
    Private _chartTitleSize As Int32
    Private _legendSize As Int32
    Private _trendLineType As Int32
    Private _trendLineOrder As Int32
    Private _movingAveragePeriod As Int32
    Private _forwardPeriods As Int32
    ''' <summary>
    ''' Cursor into the ticker list; advanced by one after each ticker finishes, whether with data,
    ''' an error text or a caught exception in the historical processing.
    ''' </summary>
    Private _tickerIndex As Int32

#End Region

#Region "PrivateVarDeclaration"

    ' Paramete for Pogress bare
    Private _closeRequested As Boolean = False
    ''' <summary>
    ''' Ticker count taken in OnShown; also used as the progress bar Maximum.
    ''' </summary>
    Private _totalRequests As Long = 0
    ''' <summary>
    ''' Incremented in place by UpdateProgress each time a ticker starts, so it reads 1 while the
    ''' first ticker is loading.
    ''' </summary>
    Private _completedRequests As Long = 0
    Private _columnHeaders As New ArrayList

    ''' <summary>
    ''' Symbol of the ticker in flight, used in messages and, through WriteOutput, to pick the
    ''' sheet; for option requests the expiry part has been stripped off.
    ''' </summary>
    Private _baseSymbol As String = Nothing
    ''' <summary>
    ''' Text after the separator in an option ticker entry, or Nothing when the entry has no
    ''' separator.
    ''' </summary>
    Private _expirySuffix As String = Nothing
    ''' <summary>
    ''' Error text from the timeout or web-exception handlers for the current ticker; cleared at the
    ''' start of every ProcessNextTicker and written to the sheet when HandleResponse takes its
    ''' fallback path.
    ''' </summary>
    Private _errorMessage As String = Nothing

    ''' <summary>
    ''' Assigned to Location in OnShown.
    ''' </summary>
    Private _formLocation As Point

#End Region

#Region "Constructor"


    ''' <summary>
    ''' Wires four loader events to this form's handlers and seeds output defaults (cell A1, no
    ''' decimals, FTB direction, no table style, no chart or volume, classic view); callers override
    ''' these through the properties before showing the form.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Create a new Loader
        _mainLoader = New MainLoader()

        '***************************************************************************

        'Add the onRequestFinished Event of the plugin
        AddHandler _mainLoader.OnRequestFinished, AddressOf HandleResponse

        ' Add the onRequestStart Event of the plugin
        AddHandler _mainLoader.OnRequestStart, AddressOf OnRequestStarted

        ' Add the onRequestTimeOut Event of the plugin
        AddHandler _mainLoader.OnRequestTimeOut, AddressOf SetRequestErrorMessage

        ' Paired with DetachLoaderEvents, which removes these same four handlers when the form is
        ' disposed.
        AddHandler _mainLoader.OnRequestWebExceprion, AddressOf SetWebExceptionMessage

        DisableCloseButton.Disable(Me)

        _sheetPrefix = Nothing
        _outputAddress = "A1"
        _decimalPlaces = 0
        _dataDirection = DownloaderXLManager.TypeDirectionOfData.FTB
        _tableStyle = DownloaderXLManager.IndexTableStil.IndexTableStillNone
        _drawChartFlag = False
        _showVolumeFlag = False
        _viewMode = DownloaderXLManager.TypeViewOptions.Classic
        ' Raw -1 as the sheet mode; ResolveSheetName returns Nothing unless this is later set to
        ' ActiveSheet, NewSheet or TickerSheet.
        _sheetCreation = CType(-1, DownloaderXLManager.CreateSheet)
        _appendToSheet = False

        ' Language changes from the runtime call ml_UpdateControls on this form.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

#End Region

#Region "Designer"

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Base disposal sits in Finally so the form is still released if disposing the component
        ' container throws.
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DownloaderForm))
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.ProgressBarProcess = New System.Windows.Forms.ProgressBar()
        Me.LabelQuery = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelMessage
        '
        resources.ApplyResources(Me.LabelMessage, StringTable.GetString(-635233165))
        Me.LabelMessage.Name = StringTable.GetString(-635233165)
        '
        'ProgressBarProcess
        '
        resources.ApplyResources(Me.ProgressBarProcess, StringTable.GetString(-635232945))
        Me.ProgressBarProcess.Name = StringTable.GetString(-635232945)
        '
        'LabelQuery
        '
        resources.ApplyResources(Me.LabelQuery, StringTable.GetString(-635233152))
        Me.LabelQuery.Name = StringTable.GetString(-635233152)
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, StringTable.GetString(-635233105))
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Name = StringTable.GetString(-635233105)
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'DownloaderForm
        '
        resources.ApplyResources(Me, StringTable.GetString(-635232840))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.LabelQuery)
        Me.Controls.Add(Me.LabelMessage)
        Me.Controls.Add(Me.ProgressBarProcess)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.GetString(-635233092)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

#Region "PublicProperty"


    ''' <summary>
    ''' Must be set before the form is shown; OnShown reads its Count outside any Try, so a Nothing
    ''' list throws there.
    ''' </summary>
    Public Property TickerArrayList As ArrayList
        Get
            Return _tickers
        End Get
        Set(value As ArrayList)
            _tickers = value
        End Set
    End Property

    Public Property startDate As Date
        Get
            Return _startDateValue
        End Get
        Set(value As Date)
            _startDateValue = value
        End Set
    End Property

    Public Property endDate As Date
        Get
            Return _endDateValue
        End Get
        Set(value As Date)
            _endDateValue = value
        End Set
    End Property

    Public Property periodicity As String
        Get
            Return _periodicityValue
        End Get
        Set(value As String)
            _periodicityValue = value
        End Set
    End Property

    Public Property WebRequest As DownloaderXLManager.TypeWebRequest
        Get
            Return _webRequestType
        End Get
        Set(value As DownloaderXLManager.TypeWebRequest)
            _webRequestType = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the WebRequest enum value as an index into DownloaderXLManager.ArrayDataSource, giving
    ''' Nothing for values above its Count; the result names the source in error and
    ''' unavailable-data messages.
    ''' </summary>
    Public ReadOnly Property NameDataCource As String
        Get
            If WebRequest <= DownloaderXLManager.ArrayDataSource.Count() Then
                Return DownloaderXLManager.ArrayDataSource(WebRequest)
            End If
            Return Nothing
        End Get
    End Property


    Public Property PrefixSheetName As String
        Get
            Return _sheetPrefix
        End Get
        Set(value As String)
            _sheetPrefix = value
        End Set
    End Property

    Public Property FieldsOutputToSheet As String
        Get
            Return _fieldsOutput
        End Get
        Set(value As String)
            _fieldsOutput = value
        End Set
    End Property

    Public Property addressOutput As String
        Get
            Return _outputAddress
        End Get
        Set(value As String)
            _outputAddress = value
        End Set
    End Property

    Public Property DecimalPlaceFormat As Int32
        Get
            Return _decimalPlaces
        End Get
        Set(value As Int32)
            _decimalPlaces = value
        End Set
    End Property

    Public Property DirectionOfData As DownloaderXLManager.TypeDirectionOfData
        Get
            Return _dataDirection
        End Get
        Set(value As DownloaderXLManager.TypeDirectionOfData)
            _dataDirection = value
        End Set
    End Property

    Public Property DateRange As Boolean
        Get
            Return _useDateRange
        End Get
        Set(value As Boolean)
            _useDateRange = value
        End Set
    End Property

    Public Property StyleTableExcel As DownloaderXLManager.IndexTableStil
        Get
            Return _tableStyle
        End Get
        Set(value As DownloaderXLManager.IndexTableStil)
            _tableStyle = value
        End Set
    End Property

    Public Property DrawChart As Boolean
        Get
            Return _drawChartFlag
        End Get
        Set(value As Boolean)
            _drawChartFlag = value
        End Set
    End Property

    Public Property DrawChartType As DownloaderXLManager.TypeChartLine
        Get
            Return _chartLineType
        End Get
        Set(value As DownloaderXLManager.TypeChartLine)
            _chartLineType = value
        End Set
    End Property

    Public Property WithChart As Double
        Get
            Return _chartWidth
        End Get
        Set(value As Double)
            _chartWidth = value
        End Set
    End Property

    Public Property HeightChart As Double
        Get
            Return _chartHeight
        End Get
        Set(value As Double)
            _chartHeight = value
        End Set
    End Property

    Public Property ShowVolume As Boolean
        Get
            Return _showVolumeFlag
        End Get
        Set(value As Boolean)
            _showVolumeFlag = value
        End Set
    End Property

    Public Property ChartStyle As DownloaderXLManager.IndexChartStill
        Get
            Return _chartStyleIndex
        End Get
        Set(value As DownloaderXLManager.IndexChartStill)
            _chartStyleIndex = value
        End Set
    End Property

    Public Property TitleTicker As String
        Get
            Return _tickerTitle
        End Get
        Set(value As String)
            _tickerTitle = value
        End Set
    End Property

    Public Property typeViewOptions As DownloaderXLManager.TypeViewOptions
        Get
            Return _viewMode
        End Get
        Set(value As DownloaderXLManager.TypeViewOptions)
            _viewMode = value
        End Set
    End Property


#End Region

#Region "FormFaceParameters"

    Public Property CreateNewSheet As DownloaderXLManager.CreateSheet
        Get
            Return _sheetCreation
        End Get
        Set(value As DownloaderXLManager.CreateSheet)
            _sheetCreation = value
        End Set
    End Property

    ''' <summary>
    ''' When non-Nothing, takes precedence over CreateNewSheet in ResolveSheetName.
    ''' </summary>
    Public Property SheetNameRunVBAMacros As String
        Get
            Return _vbaSheetName
        End Get
        Set(value As String)
            _vbaSheetName = value
        End Set
    End Property

    ''' <summary>
    ''' Backs _appendToSheet; see ProcessYahooHistoricalData for its only effect.
    ''' </summary>
    Public Property RunFormDownloaderXL As Boolean
        Get
            Return _appendToSheet
        End Get
        Set(value As Boolean)
            _appendToSheet = value
        End Set
    End Property


    Public Property TitleChartSize As Int32
        Get
            Return _chartTitleSize
        End Get
        Set(value As Int32)
            _chartTitleSize = value
        End Set
    End Property


    Public Property LegendChartSize As Int32
        Get
            Return _legendSize
        End Get
        Set(value As Int32)
            _legendSize = value
        End Set
    End Property

    Public Property typeTrendLyne As Int32
        Get
            Return _trendLineType
        End Get
        Set(value As Int32)
            _trendLineType = value
        End Set
    End Property

    Public Property OrderTrendLine As Int32
        Get
            Return _trendLineOrder
        End Get
        Set(value As Int32)
            _trendLineOrder = value
        End Set
    End Property

    Public Property PeriodMovAvg As Int32
        Get
            Return _movingAveragePeriod
        End Get
        Set(value As Int32)
            _movingAveragePeriod = value
        End Set
    End Property

    Public Property Forward As Int32
        Get
            Return _forwardPeriods
        End Get
        Set(value As Int32)
            _forwardPeriods = value
        End Set
    End Property

#End Region


#Region "RunStateProperties"


    ''' <summary>
    ''' Reset to 0 in OnShown; ProcessNextTicker closes the form once it exceeds the last list
    ''' index.
    ''' </summary>
    Public Property indexTicker As Int32
        Get
            Return _tickerIndex
        End Get
        Set(value As Int32)
            _tickerIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Read once in OnShown and applied to Location.
    ''' </summary>
    Public Property FormLocationValue As Point
        Get
            Return _formLocation
        End Get
        Set(value As Point)
            _formLocation = value
        End Set
    End Property

#End Region


#Region "Thread"

#Region "MainThreadThatLoop"


    ''' <summary>
    ''' Starts the download for the ticker at indexTicker or, past the end, closes the form. It only
    ''' starts the request; the result comes back later through HandleResponse, which (directly or
    ''' via a processing method) advances indexTicker and calls this method again.
    ''' </summary>
    Private Sub ProcessNextTicker()

        Try

            Dim yahooSeparatorPos As Integer

            Dim cboeSeparatorPos As Integer

            ' Cleared first so an error text from the previous ticker cannot be written for this
            ' one.
            _errorMessage = Nothing

            If indexTicker <= TickerArrayList.Count - 1 Then
                _expirySuffix = Nothing
                _baseSymbol = TickerArrayList.Item(indexTicker).ToString()

                ' Progress shows the full list entry, before any option entry is split into base
                ' and suffix.
                UpdateProgress(_baseSymbol, _completedRequests, _totalRequests)

                ' A WebRequest value matching no case starts no request for this ticker.
                Select Case WebRequest
                    Case DownloaderXLManager.TypeWebRequest.WebYahooServer
                        _mainLoader.StartLoadYahooHistoricalData(startDate, endDate, _baseSymbol, periodicity)
                    Case DownloaderXLManager.TypeWebRequest.WebGoogleServer
                        _mainLoader.StartLoadGoogleHistoricalData(startDate, endDate, _baseSymbol, periodicity)
                    Case DownloaderXLManager.TypeWebRequest.WebPiFinServer
                        _mainLoader.StartLoadPifinHistoricalData(_baseSymbol, startDate, endDate)
                    Case DownloaderXLManager.TypeWebRequest.WebYahooServerDividends
                        _mainLoader.StartLoadYahooDividendsData(_baseSymbol, startDate, endDate)
                    Case (DownloaderXLManager.TypeWebRequest.WebCboeServerOptions)
                        ' Splits at the first separator, compared case-insensitively: for "ABC|X1"
                        ' with separator "|", the position is 4, so the suffix is Mid from 5,
                        ' "X1", and the base is the first 3 characters, "ABC"; an entry without
                        ' the separator is used whole.
                        cboeSeparatorPos = InStr(_baseSymbol, My.Settings.SeparatorForOption, CompareMethod.Text)
                        If cboeSeparatorPos > 0 Then
                            _expirySuffix = Mid(_baseSymbol, cboeSeparatorPos + 1)
                            _baseSymbol = Mid(_baseSymbol, 1, cboeSeparatorPos - 1)
                        End If
                        _mainLoader.StartLoadCBOEOptionsData(_baseSymbol)
                    Case (DownloaderXLManager.TypeWebRequest.WebYahooServerOptions)
                        ' Same split as the CBOE branch; only the base symbol is passed to the
                        ' loader.
                        yahooSeparatorPos = InStr(_baseSymbol, My.Settings.SeparatorForOption, CompareMethod.Text)
                        If yahooSeparatorPos > 0 Then
                            _expirySuffix = Mid(_baseSymbol, yahooSeparatorPos + 1)
                            _baseSymbol = Mid(_baseSymbol, 1, yahooSeparatorPos - 1)
                        End If
                        _mainLoader.StartLoadYahooOptionsData(_baseSymbol)

                End Select


            Else
                ' Reached when indexTicker is past the last item, including an empty list on the
                ' first call.
                _closeRequested = True

            End If

            If (_closeRequested = True) Then
                ' Invoke runs CloseForm on the form's UI thread even when this method is reached
                ' from another thread.
                Invoke(New CloseFormDelegate(AddressOf CloseForm))
            End If

        Catch ex As Exception
            ' Failures only show a message box; the chain is not advanced here, so no further
            ' ticker starts.
            MsgBox(ex.Message, , StringTable.GetString(-635233236))
        End Try

    End Sub

#End Region

#Region "MainThreadOnDone"

    ''' <summary>
    ''' Called through Invoke from ProcessNextTicker, so Close runs on the UI thread.
    ''' </summary>
    Private Sub CloseForm()

        Me.Close()
    End Sub

#End Region

#Region "Progress Indication"

    ' Procedura to Progress Information (and another information)
    Private Sub UpdateProgress(ByRef textLabel As String, ByRef indexofTickers As Long, ByRef totalTickers As Long)
        ' indexofTickers is ByRef, so the caller's counter (_completedRequests) advances here, not
        ' just the shown number; with 3 tickers the first call turns 0 into 1, sets the bar to 1
        ' and shows 1 of 3.
        Try
            indexofTickers = indexofTickers + 1

            LabelMessage.Text = TextBuilder.GetText(86, StringTable.GetString(-635233081)) & textLabel

            ' Bar and count label are updated only while the counter is at most twice the total;
            ' the message label above is always updated.
            If indexofTickers <= 2 * totalTickers Then

                ProgressBarProcess.Value = CType(indexofTickers, Integer)

                LabelQuery.Text = TextBuilder.GetText(85, StringTable.GetString(-635233064)) & CStr(indexofTickers) & TextBuilder.GetText(152, StringTable.GetString(-635233257)) & CStr(totalTickers)

            End If

        Catch ex As Exception
            MsgBox(ex.Message, , StringTable.GetString(-635233236))
        End Try
    End Sub


#End Region

#Region "Sheet Output"

    ''' <summary>
    ''' A non-Nothing SheetNameRunVBAMacros wins; otherwise CreateNewSheet picks the active sheet's
    ''' name, CreateUniqueSheet on PrefixSheetName plus the ticker, or EnsureSheetExists on that
    ''' same name. Any other mode returns Nothing.
    ''' </summary>
    Private Function ResolveSheetName(ByRef tickerName As String) As String
        Dim sheetName As String = Nothing

        If SheetNameRunVBAMacros IsNot Nothing Then
            sheetName = SheetNameRunVBAMacros
            ' Return value ignored because the name is already known.
            EnsureSheetExists(sheetName)
        ElseIf CreateNewSheet = DownloaderXLManager.CreateSheet.ActiveSheet Then
            ' Reads a property of Excel's active sheet by late binding; the property name comes
            ' from the string table.
            sheetName = CStr(CallByName(MyExcelProperties.MyExcel.ActiveSheet, StringTable.GetString(-635233046), CallType.Get))
        ElseIf CreateNewSheet = DownloaderXLManager.CreateSheet.NewSheet Then
            sheetName = CreateUniqueSheet(PrefixSheetName & tickerName)
        ElseIf CreateNewSheet = DownloaderXLManager.CreateSheet.TickerSheet Then
            sheetName = EnsureSheetExists(PrefixSheetName & tickerName)
        End If

        Return sheetName
    End Function

    ''' <summary>
    ''' Writes one text (an error or unavailable-data message) at addressOutput on the sheet chosen
    ''' for _baseSymbol; exceptions only show a message box, so callers still move on to the next
    ''' ticker.
    ''' </summary>
    Private Sub WriteOutput(ByRef text As String)
        Try
            Dim sheetName As String = ResolveSheetName(_baseSymbol)
            TrySetCellValue(sheetName, addressOutput, text)
        Catch ex As Exception
            MsgBox(ex.Message, , StringTable.GetString(-635233236))
        End Try
    End Sub

#End Region

#Region "Event"

    ''' <summary>
    ''' Starts the run once the form is visible: positions the window, sizes the progress bar to the
    ''' ticker count and starts the first ticker.
    ''' </summary>
    Private Sub OnShown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown


        Location = FormLocationValue

        ' Cleared so a close request left from an earlier run does not end this one at once.
        _closeRequested = False

        _totalRequests = TickerArrayList.Count

        Dim progressControl As System.Windows.Forms.ProgressBar = ProgressBarProcess
        progressControl.Minimum = 0
        progressControl.Maximum = CType(_totalRequests, Integer)
        progressControl = Nothing

        indexTicker = 0

        ProcessNextTicker()

    End Sub


    ''' <summary>
    ''' Removes the same four handlers added in the constructor, so the loader's events no longer
    ''' hold delegates to this disposed form.
    ''' </summary>
    Private Sub DetachLoaderEvents(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed

        RemoveHandler _mainLoader.OnRequestFinished, AddressOf HandleResponse

        RemoveHandler _mainLoader.OnRequestStart, AddressOf OnRequestStarted

        RemoveHandler _mainLoader.OnRequestTimeOut, AddressOf SetRequestErrorMessage

        RemoveHandler _mainLoader.OnRequestWebExceprion, AddressOf SetWebExceptionMessage
    End Sub

#End Region


#Region "Basic Handler Message"

    ''' <summary>
    ''' Wired to the loader's web-exception event; stores the exception message, symbol and source
    ''' name for HandleResponse to write when no data is processed.
    ''' </summary>
    Private Sub SetWebExceptionMessage(ByVal ex As WebException, ByVal request As AxdlRequest)

        _errorMessage = ex.Message.ToString() & TextBuilder.GetText(153, StringTable.GetString(-635233025)) & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource

    End Sub

    ''' <summary>
    ''' Timeout case: same message shape, but it begins with the request URL instead of an exception
    ''' message.
    ''' </summary>
    Private Sub SetRequestErrorMessage(ByVal request As AxdlRequest)

        _errorMessage = request.GetRequestUrl().ToString() & TextBuilder.GetText(155, StringTable.GetString(-635232487)) & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource

    End Sub

#End Region

#End Region

#Region "Running Code in Main Thread"

#Region "CalledSubThread"

    ''' <summary>
    ''' Start notifications are subscribed but need no action.
    ''' </summary>
    Private Sub OnRequestStarted(ByVal request As AxdlRequest)
    End Sub

    ''' <summary>
    ''' Completion handler for every request. For a known type with a non-Nothing response, when
    ''' called off the UI thread, it clears AddStringDataToSheet and Invokes the matching processing
    ''' method, which advances the chain itself. In every other case (no response, already on the UI
    ''' thread, unknown type) it writes _errorMessage and advances the chain here.
    ''' </summary>
    Private Sub HandleResponse(ByVal request As AxdlRequest)

        ' True selects the fallback path below: write the error text and start the next ticker
        ' from here.
        Dim AddStringDataToSheet As Boolean = True
        Try


            If TypeOf request Is LoadYahooHistoricalDataRequest Then

                Dim response As LoadYahooHistoricalDataResponse = CType(request.Response, LoadYahooHistoricalDataResponse)

                If response IsNot Nothing Then


                    If InvokeRequired Then

                        AddStringDataToSheet = False

                        ' Invoke blocks this thread until ProcessYahooHistoricalData, including
                        ' its start of the next ticker, has finished on the UI thread.
                        Invoke(New LoadYahooHistoricalDataHandler(AddressOf ProcessYahooHistoricalData), New Object() {response})

                    End If

                End If

            ElseIf TypeOf request Is LoadGoogleHistoricalDataRequest Then
                Dim response As LoadGoogleHistoricalDataResponse = CType(request.Response, LoadGoogleHistoricalDataResponse)

                If response IsNot Nothing Then

                    If InvokeRequired Then

                        AddStringDataToSheet = False

                        Invoke(New GoogleHistoricalDelegate(AddressOf ProcessGoogleHistoricalResponse), New Object() {response})

                    End If

                End If

            ElseIf TypeOf request Is LoadPIFINHistoricalDataRequest Then

                Dim response As LoadPIFINHistoricalDataResponse = CType(request.Response, LoadPIFINHistoricalDataResponse)

                If response IsNot Nothing Then
                    If InvokeRequired Then

                        AddStringDataToSheet = False

                        Invoke(New LoadPifinHistoricalDataHandler(AddressOf ProcessPifinHistoricalResponse), New Object() {response})

                    End If


                End If

            ElseIf TypeOf request Is LoadYahooDividendsDataRequest Then

                Dim response As LoadYahooDividendsDataResponse = CType(request.Response, LoadYahooDividendsDataResponse)

                If response IsNot Nothing Then

                    If InvokeRequired Then

                        AddStringDataToSheet = False

                        Invoke(New LoadYahooDividendsDataHandler(AddressOf ProcessYahooDividendsResponse), New Object() {response})

                    End If

                End If

            ElseIf TypeOf request Is LoadOptionExpirationDatesRequest Then
                ' Expiration-date results have no response check and go to ReportNoData whenever
                ' this runs off the UI thread.
                If InvokeRequired Then
                    AddStringDataToSheet = False
                    Invoke(New FailedHandler(AddressOf ReportNoData))
                End If

            ElseIf TypeOf request Is LoadYahooOptionsDataRequest Then

                Dim response As LoadYahooOptionsDataResponse = CType(request.Response, LoadYahooOptionsDataResponse)

                ' Both conditions combined in one test; same outcome as the nested checks in the
                ' other branches.
                If response IsNot Nothing AndAlso InvokeRequired Then
                    AddStringDataToSheet = False
                    Invoke(New LoadYahooOptionsDataHandler(AddressOf HandleOptionsResponse), New Object() {response})
                End If

            ElseIf TypeOf request Is LoadCBOEOptionDataRequest Then

                Dim response As LoadCBOEOptionDataResponse = CType(request.Response, LoadCBOEOptionDataResponse)

                If response IsNot Nothing Then
                    If InvokeRequired Then
                        AddStringDataToSheet = False
                        Invoke(New CboeOptionsDelegate(AddressOf ProcessCboeOptionDataResponse), New Object() {response})
                    End If

                End If

            End If

            If AddStringDataToSheet Then
                ' When no timeout or web exception was reported for this ticker, the text written
                ' here is Nothing.
                WriteOutput(_errorMessage)
                ' Lets queued window messages, such as the progress bar repaint, run before the
                ' next ticker starts.
                Application.DoEvents()

                ' Increase the Indix of Main loop
                indexTicker = indexTicker + 1

                ' Recursive call to the LoopThrought Tickers
                Invoke(New CancelledHandler(AddressOf ProcessNextTicker))
            End If

        Catch exception As Exception
            ' An exception here skips the advance, so the run stops at this ticker.
            MsgBox(exception.Message, , StringTable.GetString(-635233236))
        End Try

    End Sub

#End Region

#Region "SubForHistoricalProcessing"


    ''' <summary>
    ''' Runs on the UI thread through Invoke. Writes either an unavailable-data line or the full
    ''' table, then advances indexTicker and starts the next ticker; the Catch advances too, so one
    ''' failing ticker does not end the batch.
    ''' </summary>
    Private Sub ProcessYahooHistoricalData(ByRef response As LoadYahooHistoricalDataResponse)

        ' Up Var
        Dim inputData As YahooHistoricalData
        Dim outputFirstRowToExcel As String
        Dim valuesToExcel(,) As Object
        Dim ActiveExcelSheet As String

        Try


            inputData = response.HistoricalData

            outputFirstRowToExcel = Nothing

            ' A Nothing data set and an empty ParameterList produce the same message, naming
            ' symbol, source and date range.
            If inputData Is Nothing = True Then
                outputFirstRowToExcel = DownloaderXLManager.textHistoricalQuoteDataUnavailable & TextBuilder.GetText(153, StringTable.GetString(-635233025)) & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource & TextBuilder.GetText(156, StringTable.GetString(-635232450)) & CStr(startDate) & TextBuilder.GetText(157, StringTable.GetString(-635232439)) & CStr(endDate)

                WriteOutput(outputFirstRowToExcel)

            ElseIf inputData.ParameterList.Count = 0 Then

                outputFirstRowToExcel = DownloaderXLManager.textHistoricalQuoteDataUnavailable & TextBuilder.GetText(153, StringTable.GetString(-635233025)) & _baseSymbol & TextBuilder.GetText(154, StringTable.GetString(-635232497)) & NameDataCource & TextBuilder.GetText(156, StringTable.GetString(-635232450)) & CStr(startDate) & TextBuilder.GetText(157, StringTable.GetString(-635232439)) & CStr(endDate)
                WriteOutput(outputFirstRowToExcel)

            Else

                ' Table for WriteDataToSheet; if BuildYahooHistoryArray's result is not an
                ' Object(,), CType throws into the Catch.
                valuesToExcel = CType(BuildYahooHistoryArray(inputData), Object(,))

                ' Sheet is chosen from the ticker name in the response, not from _baseSymbol as
                ' WriteOutput does.
                ActiveExcelSheet = ResolveSheetName(inputData.TickerName)

                If _appendToSheet Then
                    CreateMacrosSheet(ActiveExcelSheet, inputData.TickerName)
                End If

                ' Header line written with the table: prefix text, ticker name, TitleTicker and
                ' the current date and time in general format.
                outputFirstRowToExcel = TextBuilder.GetText(86, StringTable.GetString(-635233081)) & inputData.TickerName & StringTable.GetString(-635232426) & TitleTicker & FormatDateTime(Now, DateFormat.GeneralDate)

                ' Table and header are placed starting at addressOutput on the resolved sheet.
                WriteDataToSheet(ActiveExcelSheet, valuesToExcel, addressOutput, outputFirstRowToExcel, Nothing, Nothing, Nothing, False)

            End If

            Application.DoEvents()
            ' Increase the Indix of Main loop
            indexTicker = indexTicker + 1

            ' Recursive call to the LoopThrought Tickers
            ProcessNextTicker()

        Catch exception As Exception
            MsgBox(exception.Message, , StringTable.GetString(-635233236))
            ' Advances even after a failure so the next ticker is still requested.
            indexTicker = indexTicker + 1
            ProcessNextTicker()
        End Try


    End Sub

#End Region

#End Region


End Class
End Namespace
