/*
 * Downloads market data for a list of tickers one at a time and writes each result into an Excel
 * sheet, while showing progress in a small tool window. The caller sets the public properties
 * before showing the form. The Shown handler resets the counters and calls StartProcess.
 * StartProcess takes the ticker at indexTicker, updates the progress display and starts an
 * asynchronous request on the loader that matches WebRequest. When the loader raises its finished
 * event, the handler either passes the typed response to a UI-thread method or, if none was
 * dispatched, writes the recorded error text to the sheet and moves on to the next ticker. Once
 * indexTicker runs past the list, the form closes itself.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using DownloaderXLLibrary.My;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm
    {
        /// <summary>
        /// Wires the form's own events, puts the per-run state into its initial values, builds the
        /// controls and loader, and sets the default output options. Callers may overwrite those
        /// defaults through the properties before the form is shown.
        /// </summary>
        public DownloaderForm()
        {
            Shown += DownloaderForm_Shown;
            // Two Disposed handlers are attached. This one detaches the loader events so that a
            // loader outliving the form does not call back into it.
            Disposed += Form1_Disposed;
            Disposed += DownloaderForm_Disposed;
            // These assignments run before InitializeComponent, so the fields already hold defined
            // values while the controls are being created.
            _SheetNameRunVBAMacros = null;
            stopProcess = false;
            CountProgresBar = 0L;
            iProgresBar = 0L;
            ListNumberFormats = new ArrayList();
            currentTicker = null;
            DopCurrentTickerOption = null;
            WebExceptionMessage = null;
            currentExchange = null;

            // Необходимый вызов конструктора конструктора форм Windows Form.
            InitializeComponent();

            // Добавить код инициализации

            _mainLoader = new AxdlLibrary.MainLoader();

            // These four loader events are the only way results and failures come back to the
            // form; every request started in StartProcess ends in one or more of them.
            _mainLoader.OnRequestFinished += _mainLoader_OnRequestFinnishedEvent;
            _mainLoader.OnRequestStart += _mainLoader_OnRequestStartEvent;
            _mainLoader.OnRequestTimeOut += _mainLoader_OnTimedOutEvent;
            _mainLoader.OnRequestWebExceprion += _mainLoader_OnWebExceptionEvent;

            // Запрет кнопочки Cancel  в заголовке
            RefEditControl.DisableCloseButton.Disable(this);

            // Переменные свойств
            PrefixSheetNameValue = null;
            // Output starts at cell A1 unless the caller changes it. The sheet writers may move
            // this address after each ticker is written.
            addressOutputValue = "A1";
            decimalPlaceFormatValue = 0;
            DirectionOfDataValue = DownloaderXLManager.TypeDirectionOfData.FTB;
            StyleTableExcelValue = DownloaderXLManager.IndexTableStil.IndexTableStillNone;
            DrawChartValue = false;
            _ShowVolume = false;
            _typeViewOptions = DownloaderXLManager.TypeViewOptions.Classic;
            // The enum starts at the value -1. If SheetNameRunVBAMacros is also null and the
            // caller never sets this property, ReturnOutputSheetName matches none of its branches
            // and returns null.
            _CreateNewSheet = (DownloaderXLManager.CreateSheet)(-1);
            _RunFormDownloaderXL = false;
            // Локализация
            MlRuntime.MlRuntime.LanguageChanged += ml_UpdateControls;
        }

        /// <summary>
        /// Created once per form and never replaced; the constructor subscribes to its events and
        /// Form1_Disposed unsubscribes from them.
        /// </summary>
        private readonly AxdlLibrary.MainLoader _mainLoader;
        private ArrayList TickerArrayListValue;

        /// <summary>
        /// The tickers to download, read by position through indexTicker. It must be set before the
        /// form is shown, because Shown reads its Count outside any exception handler.
        /// </summary>
        public ArrayList TickerArrayList
        {
            get
            {
                return TickerArrayListValue;
            }
            set
            {
                TickerArrayListValue = value;
            }
        }

        // Физзначения свойств
        private DateTime startDateValue;

        /// <summary>
        /// The backing field, not this property, is passed by ref to the Yahoo, Google, PiFin and
        /// dividends loaders. Any change the loader makes to it is therefore seen here.
        /// </summary>
        public DateTime startDate
        {
            get
            {
                return startDateValue;
            }
            set
            {
                startDateValue = value;
            }
        }

        private DateTime endDateValue;

        /// <summary>
        /// Passed by ref through its backing field in the same way as startDate, and also included
        /// in the "no data" message.
        /// </summary>
        public DateTime endDate
        {
            get
            {
                return endDateValue;
            }
            set
            {
                endDateValue = value;
            }
        }

        private string periodicityValue;

        /// <summary>
        /// Only the Yahoo and Google historical loaders receive this value, by ref through its
        /// backing field.
        /// </summary>
        public string periodicity
        {
            get
            {
                return periodicityValue;
            }
            set
            {
                periodicityValue = value;
            }
        }

        private DownloaderXLManager.TypeWebRequest WebRequestValue;

        /// <summary>
        /// Selects the loader call in StartProcess and the entry NameDataCource reads from
        /// ArrayDataSource.
        /// </summary>
        public DownloaderXLManager.TypeWebRequest WebRequest
        {
            get
            {
                return WebRequestValue;
            }
            set
            {
                WebRequestValue = value;
            }
        }

        /// <summary>
        /// Uses the enum's integer value as an index into ArrayDataSource. For example, a value of
        /// 2 returns ArrayDataSource[2]. A value greater than the array's count returns null.
        /// </summary>
        public string NameDataCource
        {
            get
            {
                if ((int)WebRequest <= DownloaderXLManager.ArrayDataSource.Count())
                    return DownloaderXLManager.ArrayDataSource[(int)WebRequest];
                return null;
            }
        }

        private string PrefixSheetNameValue;

        /// <summary>
        /// Put in front of the ticker name when CreateNewSheet is NewSheet or TickerSheet. For
        /// example, "H_" and "MSFT" give "H_MSFT".
        /// </summary>
        public string PrefixSheetName
        {
            get
            {
                return PrefixSheetNameValue;
            }
            set
            {
                PrefixSheetNameValue = value;
            }
        }

        private string FieldsOutputToSheetValue;

        public string FieldsOutputToSheet
        {
            get
            {
                return FieldsOutputToSheetValue;
            }
            set
            {
                FieldsOutputToSheetValue = value;
            }
        }

        private string addressOutputValue;

        /// <summary>
        /// The top-left cell for the next block of output. Each sheet write passes a copy by ref
        /// and stores the returned value back here, so one ticker's output can move the start point
        /// for the next.
        /// </summary>
        public string addressOutput
        {
            get
            {
                return addressOutputValue;
            }
            set
            {
                addressOutputValue = value;
            }
        }

        private int decimalPlaceFormatValue;

        public int DecimalPlaceFormat
        {
            get
            {
                return decimalPlaceFormatValue;
            }
            set
            {
                decimalPlaceFormatValue = value;
            }
        }

        private DownloaderXLManager.TypeDirectionOfData DirectionOfDataValue;

        public DownloaderXLManager.TypeDirectionOfData DirectionOfData
        {
            get
            {
                return DirectionOfDataValue;
            }
            set
            {
                DirectionOfDataValue = value;
            }
        }

        private bool _DateRange;

        public bool DateRange
        {
            get
            {
                return _DateRange;
            }
            set
            {
                _DateRange = value;
            }
        }

        private DownloaderXLManager.IndexTableStil StyleTableExcelValue;

        public DownloaderXLManager.IndexTableStil StyleTableExcel
        {
            get
            {
                return StyleTableExcelValue;
            }
            set
            {
                StyleTableExcelValue = value;
            }
        }

        private bool DrawChartValue;

        public bool DrawChart
        {
            get
            {
                return DrawChartValue;
            }
            set
            {
                DrawChartValue = value;
            }
        }

        private DownloaderXLManager.TypeChartLine DrawChartTypeValue;

        public DownloaderXLManager.TypeChartLine DrawChartType
        {
            get
            {
                return DrawChartTypeValue;
            }
            set
            {
                DrawChartTypeValue = value;
            }
        }

        private double _WithChart;

        public double WithChart
        {
            get
            {
                return _WithChart;
            }
            set
            {
                _WithChart = value;
            }
        }

        private double _HeightChart;

        public double HeightChart
        {
            get
            {
                return _HeightChart;
            }
            set
            {
                _HeightChart = value;
            }
        }

        private bool _ShowVolume;

        public bool ShowVolume
        {
            get
            {
                return _ShowVolume;
            }
            set
            {
                _ShowVolume = value;
            }
        }

        private DownloaderXLManager.IndexChartStill _ChartStyle;

        public DownloaderXLManager.IndexChartStill ChartStyle
        {
            get
            {
                return _ChartStyle;
            }
            set
            {
                _ChartStyle = value;
            }
        }

        private string TitleTickerValue;

        public string TitleTicker
        {
            get
            {
                return TitleTickerValue;
            }
            set
            {
                TitleTickerValue = value;
            }
        }

        private DownloaderXLManager.TypeViewOptions _typeViewOptions;

        public DownloaderXLManager.TypeViewOptions typeViewOptions
        {
            get
            {
                return _typeViewOptions;
            }
            set
            {
                _typeViewOptions = value;
            }
        }

        private DownloaderXLManager.CreateSheet _CreateNewSheet;

        public DownloaderXLManager.CreateSheet CreateNewSheet
        {
            get
            {
                return _CreateNewSheet;
            }
            set
            {
                _CreateNewSheet = value;
            }
        }

        private string _SheetNameRunVBAMacros;

        /// <summary>
        /// When not null, this name wins over every CreateNewSheet choice in ReturnOutputSheetName.
        /// </summary>
        public string SheetNameRunVBAMacros
        {
            get
            {
                return _SheetNameRunVBAMacros;
            }
            set
            {
                _SheetNameRunVBAMacros = value;
            }
        }

        private bool _RunFormDownloaderXL;

        /// <summary>
        /// When true, InvokeHistoricalData also calls CreateMacrosToUserSheet for the output sheet
        /// after it resolves the sheet name.
        /// </summary>
        public bool RunFormDownloaderXL
        {
            get
            {
                return _RunFormDownloaderXL;
            }
            set
            {
                _RunFormDownloaderXL = value;
            }
        }

        private int _TitleChartSize;

        public int TitleChartSize
        {
            get
            {
                return _TitleChartSize;
            }
            set
            {
                _TitleChartSize = value;
            }
        }

        private int _LegendChartSize;

        public int LegendChartSize
        {
            get
            {
                return _LegendChartSize;
            }
            set
            {
                _LegendChartSize = value;
            }
        }

        private int _typeTrendLyne;

        public int typeTrendLyne
        {
            get
            {
                return _typeTrendLyne;
            }
            set
            {
                _typeTrendLyne = value;
            }
        }

        private int _OrderTrendLine;

        public int OrderTrendLine
        {
            get
            {
                return _OrderTrendLine;
            }
            set
            {
                _OrderTrendLine = value;
            }
        }

        private int _PeriodMovAvg;

        public int PeriodMovAvg
        {
            get
            {
                return _PeriodMovAvg;
            }
            set
            {
                _PeriodMovAvg = value;
            }
        }

        private int _Forward;

        public int Forward
        {
            get
            {
                return _Forward;
            }
            set
            {
                _Forward = value;
            }
        }


        // Local content

        private int indexTickerValue;

        /// <summary>
        /// Zero-based position of the ticker being processed. Shown resets it to 0, and it goes up
        /// by one after each ticker, whether that ticker succeeded or failed.
        /// </summary>
        public int indexTicker
        {
            get
            {
                return indexTickerValue;
            }
            set
            {
                indexTickerValue = value;
            }
        }

        /// <summary>
        /// Set only when indexTicker has run past the list. StartProcess then closes the form.
        /// </summary>
        private bool stopProcess; // Первый признак остановки процесса

        /// <summary>
        /// Holds the ticker count and serves as the progress bar's maximum. iProgresBar goes up by
        /// one each time StartProcess handles a ticker.
        /// </summary>
        private long CountProgresBar; // Счетчик максимальной степени прогресс-бара
        private long iProgresBar;
        private ArrayList ListNumberFormats; // Список номеров формата ячеек.
        /// <summary>
        /// Set from the list for each ticker. For option requests it is cut down to the part before
        /// the separator, and the error messages use this cut-down form.
        /// </summary>
        private string currentTicker;
        /// <summary>
        /// The text after the option separator. It is reset to null for each ticker and is only
        /// filled in for CBOE and Yahoo option requests.
        /// </summary>
        private string DopCurrentTickerOption;
        /// <summary>
        /// Cleared at the start of each ticker and filled in only by the web-exception and time-out
        /// events. The finished handler writes it to the sheet when no response was dispatched.
        /// </summary>
        private string WebExceptionMessage;
        /// <summary>
        /// Applied to Location when the form is shown, so the caller can place the window before it
        /// appears.
        /// </summary>
        private Point locationValue;

        public Point FormLocationValue
        {
            get
            {
                return locationValue;
            }
            set
            {
                locationValue = value;
            }
        }

        /// <summary>
        /// Reset to "CCCAGG" on every ticker and passed by ref only to the BtcE loader.
        /// </summary>
        private string currentExchange;

        /// <summary>
        /// Starts the request for the ticker at indexTicker, or finishes the run when there are no
        /// tickers left. The request is asynchronous, so the next call to this method comes from a
        /// loader event handler after the response arrives.
        /// </summary>
        private void StartProcess()
        {
            try
            {
                WebExceptionMessage = null;
                currentExchange = "CCCAGG";
                // For 3 tickers, indexes 0 to 2 start a request. Index 3 takes the else branch and
                // closes the form.
                if (indexTicker <= TickerArrayList.Count - 1)
                {
                    DopCurrentTickerOption = null;
                    currentTicker = TickerArrayList[indexTicker].ToString();
                    string currentTicker2;
                    // A separate copy is passed by ref to the progress display, so anything
                    // written back to it does not change currentTicker.
                    currentTicker2 = TickerArrayList[indexTicker].ToString();
                    viewProgresBar(ref currentTicker2, ref iProgresBar, ref CountProgresBar);
                    // Выбираем Историю с сервера
                    switch (WebRequest)
                    {
                        case DownloaderXLManager.TypeWebRequest.WebYahooServer:
                            {
                                _mainLoader.StartLoadYahooHistoricalData(ref startDateValue, ref endDateValue, ref currentTicker, ref periodicityValue);
                                break;
                            }

                        case DownloaderXLManager.TypeWebRequest.WebGoogleServer:
                            {
                                _mainLoader.StartLoadGoogleHistoricalData(ref startDateValue, ref endDateValue, ref currentTicker, ref periodicityValue);
                                break;
                            }

                        case DownloaderXLManager.TypeWebRequest.WebPiFinServer:
                            {
                                _mainLoader.StartLoadPifinHistoricalData(ref currentTicker, ref startDateValue, ref endDateValue);
                                break;
                            }

                        case DownloaderXLManager.TypeWebRequest.WebYahooServerDividends:
                            {
                                _mainLoader.StartLoadYahooDividendsData(ref currentTicker, ref startDateValue, ref endDateValue);
                                break;
                            }

                        case DownloaderXLManager.TypeWebRequest.WebCboeServerOptions:
                            {
                                checked
                                {
                                    // InStr is 1-based and returns 0 when the separator is
                                    // missing. With a separator of "|", "ABC|X" gives i = 4, so
                                    // the option part becomes "X" and the ticker becomes "ABC".
                                    int i = Strings.InStr(currentTicker, MySettingsProperty.Settings.SeparatorForOption, CompareMethod.Text);
                                    if (i > 0)
                                    {
                                        DopCurrentTickerOption = Strings.Mid(currentTicker, i + 1);
                                        currentTicker = Strings.Mid(currentTicker, 1, i - 1);
                                    }
                                }

                                _mainLoader.StartLoadCBOEOptionsData(ref currentTicker);
                                break;
                            }

                        case DownloaderXLManager.TypeWebRequest.WebYahooServerOptions:
                            {
                                checked
                                {
                                    // Splits the ticker on the option separator in the same way as
                                    // the CBOE case. For example, "ABC|X" becomes "ABC" and "X",
                                    // and a ticker with no separator is left as it is.
                                    int i2 = Strings.InStr(currentTicker, MySettingsProperty.Settings.SeparatorForOption, CompareMethod.Text);
                                    if (i2 > 0)
                                    {
                                        DopCurrentTickerOption = Strings.Mid(currentTicker, i2 + 1);
                                        currentTicker = Strings.Mid(currentTicker, 1, i2 - 1);
                                    }
                                }

                                _mainLoader.StartLoadYahooOptionsData(ref currentTicker);
                                break;
                            }

                        case DownloaderXLManager.TypeWebRequest.WebBtcEServer:
                            {
                                // Only the copy sent to the loader is lowercased. currentTicker
                                // keeps its original case for the messages written to the sheet.
                                currentTicker2 = currentTicker.ToLower();
                                _mainLoader.StartLoadBtcEHistoricalData(ref currentTicker2, ref currentExchange);
                                break;
                            }
                    }
                }
                else
                {
                    // Reached only when indexTicker has passed the last ticker.
                    stopProcess = true;
                }

                // Invoke runs the close on the form's UI thread, whichever thread this method was
                // called from.
                if (stopProcess)
                    Invoke(new meCloseForm(ProcCloseForm));
            }
            catch (Exception ex)
            {
                // After an error the message is shown, but no further ticker is started here, so
                // the run stops at this point.
                ProjectData.SetProjectError(ex);
                Exception exprojectError = ex;
                Interaction.MsgBox(exprojectError.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        private void ProcCloseForm()
        {
            Close();
        }

        /// <summary>
        /// Counts one more query and shows the ticker and "n of total" in the labels. The ref
        /// parameters are the form's counter fields, passed in under the same names.
        /// </summary>
        private void viewProgresBar(ref string ticker, ref long iProgresBar, ref long CountProgresBar)
        {
            try
            {
                checked
                {
                    iProgresBar += 1L;
                    LabelMessage.Text = MLString.ml_string(86, "Ticker: ") + ticker;
                    // The bar and query label are updated only while the counter is at most twice
                    // the total. For 3 tickers, the first call shows "Query: 1 of 3" and sets the
                    // bar to 1.
                    if (iProgresBar <= 2L * CountProgresBar)
                    {
                        ProgressBarProcess.Value = Conversions.ToInteger(iProgresBar);
                        LabelQuery.Text = MLString.ml_string(85, "Query: ") + Conversions.ToString(iProgresBar) + MLString.ml_string(152, " of ") + Conversions.ToString(CountProgresBar);
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exprojectError = ex;
                Interaction.MsgBox(exprojectError.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Works out which sheet the output goes to. The order of checks is: the sheet named by
        /// SheetNameRunVBAMacros, then the active sheet, then a new sheet, then the ticker's sheet.
        /// The name comes back null when none of these apply.
        /// </summary>
        private string ReturnOutputSheetName(ref string sheetName)
        {
            string outputSheetName = null;
            if (SheetNameRunVBAMacros is object)
            {
                outputSheetName = SheetNameRunVBAMacros;
                // The name is passed by ref, and that variable, after the call, is what this
                // branch returns.
                CreateSheetName(ref outputSheetName);
            }
            else if (CreateNewSheet == DownloaderXLManager.CreateSheet.ActiveSheet)
            {
                // Reads the Name property of the Excel active sheet through late binding.
                outputSheetName = Conversions.ToString(NewLateBinding.LateGet(MyExcelProperties.MyExcel.ActiveSheet, null, "Name", new object[] {}, null, null, null));
            }
            else if (CreateNewSheet == DownloaderXLManager.CreateSheet.NewSheet)
            {
                // The prefixed ticker name is passed to CreateNewSheetName, and its return value
                // is used as the output sheet.
                string sName = PrefixSheetName + sheetName;
                outputSheetName = CreateNewSheetName(ref sName);
            }
            else if (CreateNewSheet == DownloaderXLManager.CreateSheet.TickerSheet)
            {
                // Same prefixed name as the NewSheet branch, but it goes through CreateSheetName.
                string sName = PrefixSheetName + sheetName;
                outputSheetName = CreateSheetName(ref sName);
            }
            return outputSheetName;
        }

        /// <summary>
        /// Writes an error line for the current ticker to the same sheet and address that data
        /// would have used, then stores the possibly moved address back.
        /// </summary>
        private void OutputErrorMessageToSheetExcel(ref string errorMessage)
        {
            try
            {
                // currentTicker is the cut-down form for option requests, so the sheet name is
                // based on the part before the separator.
                string sheetName = ReturnOutputSheetName(ref currentTicker);
                string outputAddress = addressOutput;
                ViewErrorToSheetExcel(ref sheetName, ref outputAddress, ref errorMessage);
                addressOutput = outputAddress;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exprojectError = ex;
                Interaction.MsgBox(exprojectError.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Starts the whole run. The form's position and the progress range are set from the
        /// caller's properties, and then the first request is started.
        /// </summary>
        private void DownloaderForm_Shown(object sender, EventArgs e)
        {
            checked
            {
                Location = locationValue;
                stopProcess = false;
                CountProgresBar = TickerArrayList.Count;
                ProgressBarProcess.Minimum = 0;
                // The checked block turns a ticker count above int.MaxValue into an
                // OverflowException rather than a wrapped maximum.
                ProgressBarProcess.Maximum = (int)CountProgresBar;
                indexTicker = 0;
                StartProcess();
            }
        }

        /// <summary>
        /// Detaches every loader event attached in the constructor, so the loader holds no
        /// references to this disposed form.
        /// </summary>
        private void Form1_Disposed(object sender, EventArgs e)
        {
            _mainLoader.OnRequestFinished -= _mainLoader_OnRequestFinnishedEvent;
            _mainLoader.OnRequestStart -= _mainLoader_OnRequestStartEvent;
            _mainLoader.OnRequestTimeOut -= _mainLoader_OnTimedOutEvent;
            _mainLoader.OnRequestWebExceprion -= _mainLoader_OnWebExceptionEvent;
        }

        /// <summary>
        /// Only records the failure text. Moving to the next ticker is left to the finished event.
        /// </summary>
        private void _mainLoader_OnWebExceptionEvent(WebException exception, AxdlLibrary.Api.Requests.AxdlRequest request)
        {
            WebExceptionMessage = exception.Message.ToString() + MLString.ml_string(153, " Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
        }

        /// <summary>
        /// Records the request URL and ticker as a time-out message. As with web exceptions, the
        /// finished event decides what happens next.
        /// </summary>
        private void _mainLoader_OnTimedOutEvent(AxdlLibrary.Api.Requests.AxdlRequest request)
        {
            WebExceptionMessage = request.GetRequestUrl().ToString() + MLString.ml_string(155, " Time out.  Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
        }

        private void _mainLoader_OnRequestStartEvent(AxdlLibrary.Api.Requests.AxdlRequest request)
        {
        }

        /// <summary>
        /// Routes a completed request by its runtime type. When the response is present and the
        /// event came in on another thread, it is passed to the matching UI-thread method.
        /// Otherwise the handler falls back to writing the error text and moving on.
        /// </summary>
        private void _mainLoader_OnRequestFinnishedEvent(AxdlLibrary.Api.Requests.AxdlRequest request)
        {
            try
            {
                // Stays true when no case dispatches: the response is null, the event is already
                // on the UI thread, or the request type has no case. The fallback below then
                // advances indexTicker itself.
                var doesConnect = true;
                switch (request)
                {
                    case AxdlLibrary.Api.Requests.LoadYahooHistoricalDataRequest _:
                        {
                            var HistoricalDatac = (AxdlLibrary.Api.Responses.LoadYahooHistoricalDataResponse)request.Response;
                            // Invoke blocks this thread until the UI-thread method has run, so the
                            // dispatched method runs before this handler returns.
                            if (HistoricalDatac is object && InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnHisotricalDataLoad(InvokeHistoricalData), HistoricalDatac);
                            }

                            break;
                        }

                    case AxdlLibrary.Api.Requests.LoadGoogleHistoricalDataRequest _:
                        {
                            var HistoricalDatac = (AxdlLibrary.Api.Responses.LoadGoogleHistoricalDataResponse)request.Response;
                            if (HistoricalDatac is object && InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnGoogleHistoricalDataLoad(InvokeGoogleHistoricalData), HistoricalDatac);
                            }

                            break;
                        }

                    case AxdlLibrary.Api.Requests.LoadPIFINHistoricalDataRequest _:
                        {
                            var HistoricalDatac = (AxdlLibrary.Api.Responses.LoadPIFINHistoricalDataResponse)request.Response;
                            if (HistoricalDatac is object && InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnPIFINHistoricalDataLoad(InvokePIFINHistoricalData), HistoricalDatac);
                            }

                            break;
                        }

                    case AxdlLibrary.Api.Requests.LoadYahooDividendsDataRequest _:
                        {
                            var dividendsResponse = (AxdlLibrary.Api.Responses.LoadYahooDividendsDataResponse)request.Response;
                            if (dividendsResponse is object && InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnYahooDividendsLoad(InvokeDividendsData), dividendsResponse);
                            }

                            break;
                        }

                    // This request type carries no response here. When InvokeRequired, it is
                    // always sent to the options error method.
                    case AxdlLibrary.Api.Requests.LoadOptionExpirationDatesRequest _:
                        {
                            if (InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnYahooOptionsDataLoadingError(InvokeYahooOptionsDataLoadingError));
                            }

                            break;
                        }

                    case AxdlLibrary.Api.Requests.LoadYahooOptionsDataRequest _:
                        {
                            var optionsResponse = (AxdlLibrary.Api.Responses.LoadYahooOptionsDataResponse)request.Response;
                            // Unlike the other cases, the response is not checked for null before
                            // dispatch, so a null options response still goes to
                            // InvokeYahooOptionsData.
                            if (InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnYahooOptionsDataLoaded(InvokeYahooOptionsData), optionsResponse);
                            }

                            break;
                        }

                    case AxdlLibrary.Api.Requests.LoadCBOEOptionDataRequest _:
                        {
                            var OptionsDatac = (AxdlLibrary.Api.Responses.LoadCBOEOptionDataResponse)request.Response;
                            if (OptionsDatac is object && InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnCBOEOptionsDataLoad(InvokeCBOEOptionsData), OptionsDatac);
                            }

                            break;
                        }

                    case AxdlLibrary.Api.Requests.LoadBtcEDataRequest _:
                        {
                            var BtcEDatac = (AxdlLibrary.Api.Responses.LoadBtcEDataResponse)request.Response;
                            if (BtcEDatac is object && InvokeRequired)
                            {
                                doesConnect = false;
                                Invoke(new OnBtcEDataLoad(InvokeBtcEData), BtcEDatac);
                            }

                            break;
                        }
                }

                // WebExceptionMessage may still be null here if no exception or time-out event
                // fired for this ticker.
                if ((doesConnect))
                {
                    OutputErrorMessageToSheetExcel(ref WebExceptionMessage);
                    // Pumps pending window messages so the labels and progress bar can repaint
                    // before the next request.
                    System.Windows.Forms.Application.DoEvents();
                    indexTicker = checked(indexTicker + 1);
                    // Starts the next ticker on the UI thread.
                    Invoke(new OnWebException(StartProcess));
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exprojectError = ex;
                Interaction.MsgBox(exprojectError.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Runs on the UI thread after a Yahoo historical response arrives. A null or empty data
        /// set writes an "unavailable" line that includes the ticker, source and date range.
        /// Otherwise the data is turned into a 2D table and written under a header line. In either
        /// case the method then moves on to the next ticker.
        /// </summary>
        private void InvokeHistoricalData(ref AxdlLibrary.Api.Responses.LoadYahooHistoricalDataResponse response)
        {
            try
            {
                AxdlLibrary.Api.Data.YahooHistoricalData HistoricalData;
                HistoricalData = response.HistoricalData;
                string ViewMessage;
                if (HistoricalData is null)
                {
                    checked
                    {
                        ViewMessage = DownloaderXLManager.textHistoricalQuoteDataUnavailable + MLString.ml_string(153, " Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource + MLString.ml_string(156, "  Start date: ") + Conversions.ToString(startDate) + MLString.ml_string(157, "  End date: ") + Conversions.ToString(endDate);
                        OutputErrorMessageToSheetExcel(ref ViewMessage);
                    }
                }
                else if (HistoricalData.ParameterList.Count == 0)
                {
                    checked
                    {
                        ViewMessage = DownloaderXLManager.textHistoricalQuoteDataUnavailable + MLString.ml_string(153, " Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource + MLString.ml_string(156, "  Start date: ") + Conversions.ToString(startDate) + MLString.ml_string(157, "  End date: ") + Conversions.ToString(endDate);
                        OutputErrorMessageToSheetExcel(ref ViewMessage);
                    }
                }
                else
                {
                    // The table comes back as an object and is cast to object[,] here, which is
                    // the shape ViewDataToSheetExcel takes.
                    object[,] tableData = (object[,])CreateMasYahooHistoricalData(ref HistoricalData);
                    string sheetName;
                    string tickerName;
                    tickerName = HistoricalData.TickerName;
                    // The sheet is named from the ticker that the response reports, not from
                    // currentTicker.
                    sheetName = ReturnOutputSheetName(ref tickerName);
                    if (_RunFormDownloaderXL)
                    {
                        tickerName = HistoricalData.TickerName;
                        CreateMacrosToUserSheet(ref sheetName, ref tickerName);
                    }

                    // The header line is the ticker, TitleTicker and the current date and time.
                    ViewMessage = MLString.ml_string(86, "Ticker: ") + HistoricalData.TickerName + " - " + TitleTicker + Strings.FormatDateTime(DateAndTime.Now, DateFormat.GeneralDate);
                    string outputAddress = addressOutput;
                    // These three lists are passed as null. The final false argument belongs to
                    // the same call.
                    var arrayListNumbersFormatsENP = default(List<int>);
                    var arrayIndChartColumnsENP = default(List<int>);
                    var arrayIndChartColumns2ENP = default(List<int>);
                    ViewDataToSheetExcel(ref sheetName, ref tableData, ref outputAddress, ref ViewMessage, ref arrayListNumbersFormatsENP, ref arrayIndChartColumnsENP, ref arrayIndChartColumns2ENP, false);
                    addressOutput = outputAddress;

                }

                System.Windows.Forms.Application.DoEvents();
                // Moves on to the next ticker whether this one produced data or only an error
                // line.
                indexTicker = checked(indexTicker + 1);
                StartProcess();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exprojectError = ex;
                Interaction.MsgBox(exprojectError.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
                // Unlike StartProcess, an error here still moves on to the next ticker, so one bad
                // response does not stop the run.
                indexTicker = checked(indexTicker + 1);
                StartProcess();
            }
        }
    }
}
