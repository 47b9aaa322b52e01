/*
 * Turns downloaded historical quotes, dividends and option chains into two-dimensional arrays and
 * writes them to Excel sheets, one ticker per call. Each Invoke handler takes a response, builds
 * the array through the matching CreateMas builder, gets a sheet name from ReturnOutputSheetName,
 * and adds macros when _RunFormDownloaderXL is set. It then composes a title and calls
 * ViewDataToSheetExcel, yields with DoEvents, advances indexTicker and calls StartProcess to go on
 * to the next ticker. The builders share three pieces of form state: FieldsOutputToSheet picks the
 * columns, DirectionOfData picks the row order, and ListNumberFormats is cleared and refilled by
 * each builder with one format per column.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Linq;
using AxdlLibrary.Api.Data;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : Form
    {
        /// <summary>
        /// Create array of Yahoo historical data.
        /// </summary>
        object CreateMasYahooHistoricalData(ref YahooHistoricalData data)
        {
            // Every step below sits in this try, so a failure anywhere, such as a bad element cast
            // or a negative decimalPlaceFormatValue, ends in the catch with a null result instead
            // of a partial array.
            try
            {
                // x ends as the highest column index, that is the number of selected columns minus
                // one; y is the column cursor, i the row cursor and s the row step.
                long x;
                long y;
                long i;
                dynamic[,] MasData;
                String decSeparat;
                long s;
                DownloaderXLManager.TypeDirectionOfData direct;
                // x and y start at -1 so that the first increment gives index 0.
                x = -1L; y = -1L; i = 0L;

                // Each letter found anywhere in FieldsOutputToSheet adds one column, whatever its
                // position in the string; the column order comes from the order of these tests,
                // not from the string. For example "CDV" gives x = 2 and the columns Date, Close,
                // Volume. With none of the letters present x stays -1 and the array has zero
                // columns.
                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("O", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("H", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("L", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("C", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("V", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("A", 0) != -1L) x = x + 1L;

                // Row 0 holds the headers and rows 1 to Count the quotes, so 3 quotes with x = 4
                // give a 4 by 5 array; checked makes an overflowing size throw instead of
                // wrapping.
                MasData = new dynamic[checked(data.ParameterList.Count + 1), checked(x + 1L)];

                // Price format string: "0." followed by decimalPlaceFormatValue zeros, so 2 gives
                // "0.00" and 0 gives "0."; a negative value makes the string constructor throw.
                decSeparat = "0." + new string('0', decimalPlaceFormatValue);
                s = 0L;
                // ListNumberFormats is cleared here and receives exactly one entry per header
                // written below, in the same order, so entry k describes column k of MasData and
                // holds nothing from an earlier ticker.
                ListNumberFormats.Clear();

                // Header pass: each block writes a caption into row 0 and adds its format, using
                // the same letter tests in the same order as the count above, so y ends equal to
                // x.
                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Date";
                    // The date column gets its own date format; every other column except Volume
                    // uses decSeparat.
                    ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                }

                if (FieldsOutputToSheet.IndexOf("O", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Open";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("H", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "High";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("L", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Low";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("C", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Close";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("V", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Volume";
                    // Volume uses a whole-number format with space grouping instead of the decimal
                    // price format.
                    ListNumberFormats.Add("### ### ### ##0");
                }

                if (FieldsOutputToSheet.IndexOf("A", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Adj.Close";
                    ListNumberFormats.Add(decSeparat);
                }

                // FTB starts the row cursor one past the last row and steps back, so the first
                // quote lands in the bottom row and the last in row 1; FBT starts at 0 and steps
                // forward, keeping the list order.
                direct = DirectionOfData;
                if (direct == DownloaderXLManager.TypeDirectionOfData.FTB)
                {
                    s = -1;
                    // Count + 1 because the loop steps before it writes; with 3 quotes under FTB,
                    // i goes 4 to 3, 2 and then 1.
                    i = checked(data.ParameterList.Count + 1L);
                }
                else if (direct == DownloaderXLManager.TypeDirectionOfData.FBT)
                {
                    s = 1L;
                    i = 0L;
                }

                // The list is walked once in its own order; only the row index chosen by s and the
                // start value decides where each quote lands.
                foreach (YahooHistoricalParameter Historic in data.ParameterList)
                {
                    // The row moves before any write, which is why FBT starts at 0 and FTB at
                    // Count + 1: neither direction touches the header row 0.
                    i = checked(i + s);
                    // y is reset for each quote so that its values line up under the headers;
                    // these tests must stay in the same order as the header pass or values would
                    // land under the wrong caption.
                    y = -1L;
                    if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.QuoteDate;
                    }

                    if (FieldsOutputToSheet.IndexOf("O", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Open;
                    }

                    if (FieldsOutputToSheet.IndexOf("H", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.High;
                    }

                    if (FieldsOutputToSheet.IndexOf("L", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Low;
                    }

                    if (FieldsOutputToSheet.IndexOf("C", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Close;
                    }

                    if (FieldsOutputToSheet.IndexOf("V", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Volume;
                    }

                    if (FieldsOutputToSheet.IndexOf("A", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.AdjClose;
                    }
                }

                // The array is returned as object, and each caller casts it back to dynamic[,].
                return MasData;
            }
            catch (Exception ex)
            {
                // The error is recorded and at once cleared in the Visual Basic project-error
                // state, so the caller sees the failure only as a null result.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                return null;
            }
        }

        /// <summary>
        /// Writes one Google ticker to its sheet and starts the next one; with no catch here, an
        /// exception goes to the caller before indexTicker is advanced or StartProcess is called.
        /// </summary>
        void InvokeGoogleHistoricalData(ref AxdlLibrary.Api.Responses.LoadGoogleHistoricalDataResponse response)
        {
            GoogleHistoricalData HistoricData;
            dynamic[,] MasData;
            string name;
            string text;

            HistoricData = response.HistoricalData;

            // Builds the header row and data rows from the response, shaped by FieldsOutputToSheet
            // and DirectionOfData.
            MasData = (dynamic[,])CreateMasGoogleHistoricalData(ref HistoricData); // Create array of Google data

            string tickerName = HistoricData.TickerName;
            // ReturnOutputSheetName takes the ticker by ref, so tickerName is reloaded from
            // HistoricData below and CreateMacrosToUserSheet gets the response's name whatever the
            // first call left in the local.
            name = ReturnOutputSheetName(ref tickerName); // return name output page.

            if (_RunFormDownloaderXL == true)
            {
                tickerName = HistoricData.TickerName;
                CreateMacrosToUserSheet(ref name, ref tickerName); // Create button and macros to new sheet.
            }

            // Unlike the PiFin and dividend titles, this title has no TitleTicker part before the
            // timestamp.
            text = MLString.ml_string(86, "Ticker: ") + (object)HistoricData.TickerName + " - " + Strings.FormatDateTime(DateAndTime.Now, DateFormat.GeneralDate) + MLString.ml_string(154, "  Data Source: ") + NameDataCource; // Title for cell A1

            // addressOutput is copied into a local for the ref argument, and whatever
            // ViewDataToSheetExcel leaves in it is written back, so later writes start from the
            // updated address.
            string outputAddress = addressOutput;
            // Three null lists and false are passed for the plain table write; the option-chain
            // write further down passes filled lists and true.
            List<int> LL1 = null;
            List<int> LL2 = null;
            List<int> LL3 = null;
            ViewDataToSheetExcel(ref name, ref MasData, ref outputAddress, ref text, ref LL1, ref LL2, ref LL3, false);
            addressOutput = outputAddress;

            // DoEvents lets the form handle pending messages before the next ticker is started.
            Application.DoEvents();

            // Each handler here ends with this pair of steps, advancing indexTicker and then
            // calling StartProcess, which chains the tickers one after another.
            ++this.indexTicker;

            this.StartProcess();
        }

        /// <summary>
        /// Create array of Google data.
        /// </summary>
        object CreateMasGoogleHistoricalData(ref GoogleHistoricalData data)
        {
            try
            {
                long x;
                long y;
                long i;
                dynamic[,] MasData;
                String decSeparat;
                long s;
                DownloaderXLManager.TypeDirectionOfData direct;
                x = -1L; y = -1L; i = 0L;

                // Same column count, header pass and row placement as
                // CreateMasYahooHistoricalData, reading the A letter for Adj.Close.
                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("O", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("H", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("L", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("C", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("V", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("A", 0) != -1L) x = x + 1L;

                // One header row plus one row per quote, and x + 1 columns; this allocation has no
                // checked block around it.
                MasData = new dynamic[data.ParameterList.Count + 1, x + 1];

                // Same price format rule: "0." followed by decimalPlaceFormatValue zeros.
                decSeparat = "0." + new string('0', decimalPlaceFormatValue);
                s = 0L;
                ListNumberFormats.Clear();

                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Date";
                    ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                }

                if (FieldsOutputToSheet.IndexOf("O", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Open";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("H", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "High";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("L", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Low";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("C", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Close";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("V", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Volume";
                    ListNumberFormats.Add("### ### ### ##0");
                }

                if (FieldsOutputToSheet.IndexOf("A", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Adj.Close";
                    ListNumberFormats.Add(decSeparat);
                }

                // FTB fills rows from the bottom up and FBT from the top down, as in the Yahoo
                // builder.
                direct = DirectionOfData;
                if (direct == DownloaderXLManager.TypeDirectionOfData.FTB)
                {
                    s = -1;
                    i = checked(data.ParameterList.Count + 1L);
                }
                else if (direct == DownloaderXLManager.TypeDirectionOfData.FBT)
                {
                    s = 1L;
                    i = 0L;
                }

                // The foreach casts each element of ParameterList to YahooHistoricalParameter; an
                // element of another type throws InvalidCastException and the method returns null.
                foreach (YahooHistoricalParameter Historic in data.ParameterList)
                {
                    i = checked(i + s);
                    y = -1L;
                    if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.QuoteDate;
                    }

                    if (FieldsOutputToSheet.IndexOf("O", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Open;
                    }

                    if (FieldsOutputToSheet.IndexOf("H", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.High;
                    }

                    if (FieldsOutputToSheet.IndexOf("L", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Low;
                    }

                    if (FieldsOutputToSheet.IndexOf("C", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Close;
                    }

                    if (FieldsOutputToSheet.IndexOf("V", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Volume;
                    }

                    if (FieldsOutputToSheet.IndexOf("A", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.AdjClose;
                    }
                }

                // Returned as object for the caller to cast to dynamic[,].
                return MasData;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                return null;
            }
        }

        /// <summary>
        /// Writes one PiFin ticker and advances to the next ticker. Any exception is shown in a
        /// message box, and the next ticker is then started all the same.
        /// </summary>
        void InvokePIFINHistoricalData(ref AxdlLibrary.Api.Responses.LoadPIFINHistoricalDataResponse response)
        {
            try
            {
                PIFINHistoricalData HistoricData;
                dynamic[,] MasData;
                string name;
                string title;

                HistoricData = response.PIFINHistoricalData;

                // Same array shape as the other quote builders, with an Open Int. column in place
                // of Adj.Close.
                MasData = (dynamic[,])CreateMasPiFinHistoricalData(ref HistoricData); // Create array of PiFin data

                string TickerName = HistoricData.TickerName;
                // The ticker local is passed by ref, so it is reloaded from HistoricData before
                // being handed to CreateMacrosToUserSheet.
                name = ReturnOutputSheetName(ref TickerName); // return name output page.

                if (_RunFormDownloaderXL == true)
                {
                    TickerName = HistoricData.TickerName;
                    CreateMacrosToUserSheet(ref name, ref TickerName); // Create button and macros to new sheet.
                }

                // This title puts TitleTicker between the ticker name and the timestamp.
                title = MLString.ml_string(86, "Ticker: ") + (object)HistoricData.TickerName + " - " + TitleTicker + Strings.FormatDateTime(DateAndTime.Now, DateFormat.GeneralDate) + MLString.ml_string(154, "  Data Source: ") + NameDataCource; // Title for cell A1

                // addressOutput goes through a local because it is passed by ref, and the updated
                // value is copied back afterwards.
                string addr = addressOutput;
                List<int> LL1 = null;
                List<int> LL2 = null;
                List<int> LL3 = null;
                ViewDataToSheetExcel(ref name, ref MasData, ref addr, ref title, ref LL1, ref LL2, ref LL3, false);
                addressOutput = addr;

                // Pending messages are handled before the chain moves on.
                Application.DoEvents();

                ++this.indexTicker;

                this.StartProcess();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // The message box shows only the exception text with the package name as caption.
                Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
                ++this.indexTicker;
                this.StartProcess();
            }
        }

        /// <summary>
        /// Create array of PiFin historical data.
        /// </summary>
        object CreateMasPiFinHistoricalData(ref PIFINHistoricalData data)
        {
            try
            {
                long x;
                long y;
                long i;
                dynamic[,] MasData;
                String decSeparat;
                long s;
                DownloaderXLManager.TypeDirectionOfData direct;
                x = -1L; y = -1L; i = 0L;

                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("O", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("H", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("L", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("C", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("V", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("I", 0) != -1L) x = x + 1L;

                // ParameterList is counted with LINQ Count(), here and again for the FTB start
                // row, and is then enumerated once more by the foreach.
                MasData = new dynamic[data.ParameterList.Count() + 1, x + 1];

                // Price format: "0." followed by decimalPlaceFormatValue zeros.
                decSeparat = "0." + new string('0', decimalPlaceFormatValue);
                s = 0L;
                ListNumberFormats.Clear();

                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Date";
                    ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                }

                if (FieldsOutputToSheet.IndexOf("O", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Open";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("H", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "High";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("L", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Low";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("C", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Close";
                    ListNumberFormats.Add(decSeparat);
                }

                if (FieldsOutputToSheet.IndexOf("V", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Volume";
                    ListNumberFormats.Add("### ### ### ##0");
                }
                if (FieldsOutputToSheet.IndexOf("I", 0) != -1L)
                {
                    y = checked(y + 1L);
                    // Open interest takes the decimal format decSeparat, not the whole-number
                    // format used for Volume.
                    MasData[i, y] = "Open Int.";
                    ListNumberFormats.Add(decSeparat);
                }
                direct = DirectionOfData;
                // Same row placement as the other builders: FTB fills from the bottom up, FBT from
                // the top down.
                if (direct == DownloaderXLManager.TypeDirectionOfData.FTB)
                {
                    s = -1;
                    i = checked(data.ParameterList.Count() + 1L);
                }
                else if (direct == DownloaderXLManager.TypeDirectionOfData.FBT)
                {
                    s = 1L;
                    i = 0L;
                }

                foreach (YahooHistoricalParameter Historic in data.ParameterList)
                {
                    i = checked(i + s);
                    y = -1L;
                    if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.QuoteDate;
                    }

                    if (FieldsOutputToSheet.IndexOf("O", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Open;
                    }

                    if (FieldsOutputToSheet.IndexOf("H", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.High;
                    }

                    if (FieldsOutputToSheet.IndexOf("L", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Low;
                    }

                    if (FieldsOutputToSheet.IndexOf("C", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Close;
                    }

                    if (FieldsOutputToSheet.IndexOf("V", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Historic.Volume;
                    }
                    if (FieldsOutputToSheet.IndexOf("I", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = ((PIFINHistoricalParameter)Historic).OpenInterest;
                    }
                }

                return MasData;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                return null;
            }
        }

        /// <summary>
        /// Writes the dividends of one ticker, or an unavailable notice when there are none, and
        /// then advances to the next ticker in every case; any exception is shown in a message box
        /// and the run goes on.
        /// </summary>
        void InvokeDividendsData(ref AxdlLibrary.Api.Responses.LoadYahooDividendsDataResponse response)
        {
            try
            {
                YahooDividendData DividendsData = response.YahooDividendData;
                string title = null;

                // A null DividendsData and an empty list give the same notice, built from
                // currentTicker and the requested startDate and endDate, since the null case has
                // no response data to read.
                if (DividendsData == null)
                {
                    title = DownloaderXLManager.textDividendDataUnavailable + MLString.ml_string(153, " Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource + MLString.ml_string(156, "  Start date: ") + Conversions.ToString(startDate) +
                       MLString.ml_string(157, "  End date: ") + Conversions.ToString(endDate);
                    // The notice goes to the sheet through OutputErrorMessageToSheetExcel, and no
                    // table or macros are written for this ticker.
                    OutputErrorMessageToSheetExcel(ref title);
                }
                else if (DividendsData.Dividends.Count == 0L)
                {
                    title = DownloaderXLManager.textDividendDataUnavailable + MLString.ml_string(153, " Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource + MLString.ml_string(156, "  Start date: ") + Conversions.ToString(startDate) + MLString.ml_string(157, "  End date: ") + Conversions.ToString(endDate);
                    OutputErrorMessageToSheetExcel(ref title);
                }
                else
                {
                    // Only a non-empty dividend list reaches the builder, so the array always has
                    // at least one data row below the header.
                    dynamic[,] MasData = (dynamic[,])CreateMasYahooDividendData(ref DividendsData);

                    string dopTickerName = DividendsData.TickerName;
                    // The name is passed by ref and reloaded from DividendsData before the macro
                    // call, as in the quote handlers.
                    string name = ReturnOutputSheetName(ref dopTickerName);

                    if (_RunFormDownloaderXL == true)
                    {
                        dopTickerName = DividendsData.TickerName;
                        // Dividends use their own macro builder, CreateMacrosDividendsToUserSheet.
                        CreateMacrosDividendsToUserSheet(ref name, ref dopTickerName);
                    }

                    title =  MLString.ml_string(86, "Ticker: ") + (object)DividendsData.TickerName + " - " + TitleTicker + Strings.FormatDateTime(DateAndTime.Now, DateFormat.GeneralDate) + MLString.ml_string(154, "  Data Source: ") + NameDataCource; // Title for cell A1

                    // The write address goes through a local and is copied back after the write.
                    string address = addressOutput;
                    List<int> LL1 = null;
                    List<int> LL2 = null;
                    List<int> LL3 = null;
                    ViewDataToSheetExcel(ref name, ref MasData, ref address, ref title, ref LL1, ref LL2, ref LL3, false);
                    addressOutput = address;
                }
                // These steps follow both the notice and the table, so an empty or missing result
                // still moves on to the next ticker.
                Application.DoEvents();
                ++this.indexTicker;
                StartProcess();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
                ++this.indexTicker;
                StartProcess();
            }
        }

        /// <summary>
        /// Create array of Yahoo Dividends data.
        /// </summary>
        object CreateMasYahooDividendData(ref YahooDividendData data)
        {
            try
            {
                long x;
                long y;
                long i;
                dynamic[,] MasData;
                String decSeparat;
                long s;
                DownloaderXLManager.TypeDirectionOfData direct;
                x = -1L; y = -1L; i = 0L;

                // Only the letters D and P count here, and any other letter in FieldsOutputToSheet
                // is ignored; "DOHLCP" gives x = 1 and the two columns Date and Dividends.
                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L) x = x + 1L;
                if (FieldsOutputToSheet.IndexOf("P", 0) != -1L) x = x + 1L;

                // One header row plus one row per dividend, with overflow checked.
                MasData = new dynamic[checked(data.Dividends.Count + 1), checked(x + 1L)];
                // Dividend amounts use the same "0." plus zeros format as prices.
                decSeparat = "0." + new string('0', decimalPlaceFormatValue);
                s = 0L;
                // The list is cleared and then refilled with at most two formats, matching the
                // columns of this array.
                ListNumberFormats.Clear();

                if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Date";
                    ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                }

                if (FieldsOutputToSheet.IndexOf("P", 0) != -1L)
                {
                    y = checked(y + 1L);
                    MasData[i, y] = "Dividends";
                    ListNumberFormats.Add(decSeparat);
                }

                direct = DirectionOfData;
                // FTB fills from the bottom row up, FBT from row 1 down, exactly as in the quote
                // builders.
                if (direct == DownloaderXLManager.TypeDirectionOfData.FTB)
                {
                    s = -1;
                    i = checked(data.Dividends.Count + 1L);
                }
                else if (direct == DownloaderXLManager.TypeDirectionOfData.FBT)
                {
                    s = 1L;
                    i = 0L;
                }

                // Each dividend gets its date and amount in the selected columns; the row step
                // happens before the writes.
                foreach (YahooDividend Dividend in data.Dividends)
                {
                    i = checked(i + s);
                    y = -1L;
                    if (FieldsOutputToSheet.IndexOf("D", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Dividend.DividendDate;
                    }

                    if (FieldsOutputToSheet.IndexOf("P", 0) != -1L)
                    {
                        y = checked(y + 1L);
                        MasData[i, y] = Dividend.Dividend;
                    }
                }

                // Returned as object for InvokeDividendsData to cast to dynamic[,].
                return MasData;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                return null;
            }
        }


        /// <summary>
        /// Writes one CBOE option chain: a title block first, then the chain at the cell two rows
        /// below the address left by that write, in classic or vertical layout, and then advances
        /// to the next ticker; any exception is shown in a message box and the run goes on.
        /// </summary>
        void InvokeCBOEOptionsData(ref AxdlLibrary.Api.Responses.LoadCBOEOptionDataResponse response)
        {
            try
            {
                CBOEStock optionsData = response.Stock;

                // With no calls and no puts the loading-error handler is called and this method
                // returns at once, skipping the DoEvents, indexTicker and StartProcess steps at
                // its end.
                if (optionsData.CallOptions.Count == 0L && optionsData.PutOptions.Count == 0L)
                {
                    InvokeYahooOptionsDataLoadingError();
                    return;
                }

                dynamic[,] MasData;
                string name;
                string address;
                string title;
                List<int> columnsVertical;
                List<int> colorsVertical;
                List<int> columnsFormatChange;

                // The first array holds only the title block for the chain.
                MasData = (dynamic[,])CreateMasCboeOptionsDataTitle(ref optionsData); // Create array of Options data

                if (DopCurrentTickerOption != null) {
                    // A non-null DopCurrentTickerOption is appended to currentTicker with the
                    // separator from the settings; this changes the shared currentTicker field
                    // itself, and the extended value is used for the sheet name and the macros.
                    currentTicker = string.Concat(currentTicker, DownloaderXLLibrary.My.MySettingsProperty.Settings.SeparatorForOption, DopCurrentTickerOption);
                }
                name = ReturnOutputSheetName(ref currentTicker); // return name output page.

                // The title uses optionsData.Name from the response and has no timestamp.
                title = string.Concat(MLString.ml_string(86, "Ticker: "), optionsData.Name, MLString.ml_string(154, "  Data Source: "), NameDataCource); // Title for cell A1
                // Here columnsFormatChange holds the single value 1 and is used only for the title write below. It
                // is refilled before each later write.
                columnsVertical = new List<int>(); colorsVertical = new List<int>(); columnsFormatChange = new List<int>(); columnsFormatChange.Clear(); columnsFormatChange.Add(1);

                string dopAddress = addressOutput;
                List<int> noList1 = null;
                List<int> noList2 = null;
                // Title write: only columnsFormatChange is passed, holding 1, and the resulting
                // address is copied back into addressOutput.
                ViewDataToSheetExcel(ref name, ref MasData, ref dopAddress, ref title, ref noList1, ref noList2, ref columnsFormatChange, false);
                addressOutput = dopAddress;
                // The chain array is built only after the title write, and DopCurrentTickerOption
                // is passed to the builder by ref.
                MasData = (dynamic[,])CreateMasCboeOptionsData(ref optionsData, ref DopCurrentTickerOption); // Create array of Options data
                // Late-bound Excel call: Range(addressOutput).Cells(3, 1) is the cell two rows
                // below the top-left cell of addressOutput, and Address(false, false) gives it
                // without $ signs, so "B2" yields "B4".
                address = Conversions.ToString(NewLateBinding.LateGet((object)((Microsoft.Office.Interop.Excel._Application)MyExcelProperties.MyExcel).Range[addressOutput, System.Reflection.Missing.Value].Cells[3, 1], null, "Address", new object[2] { false, false }, null, null, null));

                if (_RunFormDownloaderXL == true)
                {
                    // Macros are created after both arrays exist, with the possibly extended
                    // currentTicker.
                    CreateMacrosOptionsToUserSheet(ref name, ref currentTicker); // Create button and macros to new sheet.
                }

                // Only a ticker without an option suffix can take the classic layout; a suffixed
                // ticker always goes to the vertical write in the outer else branch.
                if (DopCurrentTickerOption == null)
                {
                    if (_typeViewOptions == DownloaderXLManager.TypeViewOptions.VerticalClassic)
                    {
                        List<int> columnsFormatDate = new List<int>(); List<int> nextColumnFormatConditions = new List<int>();
                        // columnsFormatDate and nextColumnFormatConditions are filled by MasCBOEOptionsDataClassic and then passed on
                        // to the classic sheet writer.
                        TypeOptionsClassic[] dataArr = (TypeOptionsClassic[])MasCBOEOptionsDataClassic(ref MasData, ref columnsFormatDate, ref nextColumnFormatConditions);
                        // The classic records are turned back into a 2D array for
                        // ViewOptionClassicToSheetExcel.
                        MasData = (dynamic[,])CreateMasCBOEOptionsDataClassic(ref dataArr);
                        // The classic layout passes 4 and 12 as format-change columns where the
                        // vertical write passes 4 and 13, and columnsVertical is still empty here.
                        columnsFormatChange.Clear(); columnsFormatChange.Add(4); columnsFormatChange.Add(12);
                        ViewOptionClassicToSheetExcel(ref name, ref MasData, ref address, ref title, ref columnsVertical, ref columnsFormatChange, ref columnsFormatDate, ref nextColumnFormatConditions);
                    }
                    else
                    {
                        // Vertical layout: the three lists get fixed column indices and codes, no
                        // title is passed because the title block is already on the sheet, and the
                        // last argument is true.
                        columnsVertical.Clear(); columnsVertical.Add(0); columnsVertical.Add(9);
                        colorsVertical.Clear(); colorsVertical.Add(32); colorsVertical.Add(34); colorsVertical.Add(3); colorsVertical.Add(34);
                        columnsFormatChange.Clear(); columnsFormatChange.Add(4); columnsFormatChange.Add(13);
                        string noTitle = null;
                        ViewDataToSheetExcel(ref name, ref MasData, ref address, ref noTitle, ref columnsVertical, ref colorsVertical, ref columnsFormatChange, true);
                    }
                }
                else
                {
                    // Same lists and call as the vertical branch above, used for every ticker with
                    // an option suffix.
                    columnsVertical.Clear(); columnsVertical.Add(0); columnsVertical.Add(9);
                    colorsVertical.Clear(); colorsVertical.Add(32); colorsVertical.Add(34); colorsVertical.Add(3); colorsVertical.Add(34);
                    columnsFormatChange.Clear(); columnsFormatChange.Add(4); columnsFormatChange.Add(13);
                    string noTitle = null;
                    ViewDataToSheetExcel(ref name, ref MasData, ref address, ref noTitle, ref columnsVertical, ref colorsVertical, ref columnsFormatChange, true);
                }

                // Pending messages are handled, then the chain moves to the next ticker.
                Application.DoEvents();
                ++indexTicker;

                StartProcess();
            }
            catch (Exception ex1)
            {
                ProjectData.SetProjectError(ex1);
                // The error text is shown, and the ticker is still counted and StartProcess
                // called, so one failing chain does not stop the run.
                Interaction.MsgBox(ex1.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
                ++indexTicker;
                StartProcess();
            }
        }
    }
}
