/*
 * Inserts option records into an expiry-and-strike ordered array, writes one BTC-e history
 * response to an Excel sheet, and creates worksheets by name. FindNICall finds where a record
 * belongs, and moveRecord then opens an empty slot at that index. InvokeBtcEData turns the
 * response into a grid with CreateMasBtcEData, which also refills the shared ListNumberFormats
 * with one format per column. It hands both to ViewDataToSheetExcel and then moves to the next
 * ticker through indexTicker and StartProcess. CreateSheetName adds a sheet only when none has the
 * name; CreateNewSheetName always adds one, suffixing "(n)" until the name is free.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DownloaderXLLibrary.My;


namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : Form
    {
        /// <summary>
        /// Grows mArray to iCallsCount + 1 elements and shifts records from iCall upward by one.
        /// iCallsCount is the element count before the call. The loop runs from the top down, so
        /// each record is copied before it is overwritten. For example, iCallsCount 5 and iCall 2
        /// give indices 0..5, with copies 4→5, 3→4 and 2→3. Only the fields named below move.
        /// </summary>
        private void moveRecord(ref TypeYahooOptions[] mArray, ref int iCall, int iCallsCount)
        {
            mArray = (TypeYahooOptions[])Utils.CopyArray((Array)mArray, (Array)new TypeYahooOptions[iCallsCount + 1]);
            int lowestIndex = iCall + 1;
            int index = iCallsCount;
            while (index >= lowestIndex)
            {
                mArray[index].AskCall = mArray[index - 1].AskCall;
                mArray[index].BidCall = mArray[index - 1].BidCall;
                mArray[index].LastSalePriceCall = mArray[index - 1].LastSalePriceCall;
                mArray[index].NameCall = mArray[index - 1].NameCall;
                mArray[index].ChangeCall = mArray[index - 1].ChangeCall;
                mArray[index].OpenInterestCall = mArray[index - 1].OpenInterestCall;
                mArray[index].VolumeCall = mArray[index - 1].VolumeCall;
                mArray[index].ExpirationDate = mArray[index - 1].ExpirationDate;
                mArray[index].Strike = mArray[index - 1].Strike;
                index += -1;
            }
            // Clears the call fields at iCall. ExpirationDate and Strike there keep the values
            // they already held.
            mArray[iCall].AskCall = new Decimal();
            mArray[iCall].BidCall = new Decimal();
            mArray[iCall].LastSalePriceCall = new Decimal();
            mArray[iCall].NameCall = (string)null;
            mArray[iCall].ChangeCall = new Decimal();
            mArray[iCall].OpenInterestCall = new Decimal();
            mArray[iCall].VolumeCall = new Decimal();
        }

        /// <summary>
        /// Scans forward from iCall for the record with this expiry and strike, relying on the
        /// array being ordered by expiry and then strike. Returns true with iCall at the match; on
        /// no match returns false, with iCall at the first greater strike of the same expiry, at
        /// the first later expiry, or past the last record.
        /// </summary>
        private bool FindNICall(ref TypeYahooOptions[] mArray, ref int iCall, DateTime ExpirationDate, Decimal Strike)
        {
            bool flag = false;
            int index = iCall;
            // Upper bound of the array. It is -1 when empty, so the loop then does not run.
            int lastIndex = Information.UBound(mArray, 1);
            while (index <= lastIndex)
            {
                if (DateTime.Compare(mArray[index].ExpirationDate, ExpirationDate) == 0)
                {
                    if (Decimal.Compare(mArray[index].Strike, Strike) == 0)
                    {
                        iCall = index;
                        flag = true;
                        break;
                    }
                    if (Decimal.Compare(mArray[index].Strike, Strike) > 0)
                    {
                        iCall = index;
                        break;
                    }
                }
                else if (DateTime.Compare(mArray[index].ExpirationDate, ExpirationDate) > 0)
                {
                    // A later expiry means the date is absent, so iCall points at that later
                    // expiry, where moveRecord opens the new slot.
                    iCall = index;
                    break;
                }
                // If the scan reaches the end without a match or a later key, iCall becomes the
                // slot after the last record.
                ++index;
            }
            // Only a scan that runs off the end gets here with index past the bound, because every
            // break leaves index within it. With an upper bound of 4 and no match, iCall becomes
            // 5.
            if (index > lastIndex)
                iCall = index;
            return flag;
        }

        /// <summary>
        /// Writes one ticker's history to its own sheet, or an error line when the response has no
        /// rows, then advances indexTicker and calls StartProcess for the next ticker. Any
        /// exception is shown, and the next ticker is then started the same way.
        /// </summary>
        private void InvokeBtcEData(ref AxdlLibrary.Api.Responses.LoadBtcEDataResponse response)
        {
            try
            {
                AxdlLibrary.Api.Data.CryptoEHistoricalData data = response.HistoricalData;
                string TitleMessage = (string)null;
                if (data.ParameterList.Count == 0)
                {
                    TitleMessage = DownloaderXLManager.textNoDataTicker + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
                    OutputErrorMessageToSheetExcel(ref TitleMessage);
                }
                else
                {
                    // Appends the option part to the currentTicker field itself, so the sheet name
                    // and the title both use the combined ticker.
                    if (DopCurrentTickerOption != null)
                        currentTicker = currentTicker + MySettingsProperty.Settings.SeparatorForOption + DopCurrentTickerOption;
                    string sheetName = ReturnOutputSheetName(ref currentTicker);
                    TitleMessage = MLString.ml_string(86, "Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
                    // These three lists are passed by reference to ViewDataToSheetExcel below. The
                    // values added to them have meaning only inside that method.
                    List<int> arrayList = new List<int>();
                    List<int> arrayList2 = new List<int>();
                    List<int> arrayList3 = new List<int>();
                    AxdlLibrary.Api.Data.BtcE[] mArray = data.ParameterList.ToArray();
                    // If building the grid threw, this is null and is passed on as is.
                    object[,] outputData = (object[,])CreateMasBtcEData(ref mArray);
                    List<int> NumberFormatArray1 = arrayList;
                    NumberFormatArray1.Clear();
                    NumberFormatArray1.Add(0);
                    NumberFormatArray1.Add(9);
                    List<int> FillArray = arrayList2;
                    FillArray.Clear();
                    FillArray.Add(32);
                    FillArray.Add(34);
                    FillArray.Add(3);
                    FillArray.Add(34);
                    List<int> arrayList4 = arrayList3;
                    arrayList4.Clear();
                    arrayList4.Add(4);
                    arrayList4.Add(13);
                    // Copied to a local and written back after the call, so any output address
                    // ViewDataToSheetExcel sets through the ref is kept for later tickers.
                    string AddrOutput = addressOutput;
                    ViewDataToSheetExcel(ref sheetName, ref outputData, ref AddrOutput, ref TitleMessage, ref arrayList, ref arrayList2, ref arrayList3, true);
                    addressOutput = AddrOutput;
                }
                // Lets the form process pending window messages before the next ticker starts.
                Application.DoEvents();
                indexTicker = indexTicker + 1;
                StartProcess();
            }
            catch (Exception ex)
            {
                // Records and clears the Visual Basic Err state around the message box, as the
                // other handlers here do.
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                Interaction.MsgBox(exception.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
                indexTicker = indexTicker + 1;
                StartProcess();
            }
        }

        /// <summary>
        /// Builds a grid with one header row plus one row per record and seven columns: date, open,
        /// high, low, close and the two volumes. ListNumberFormats is cleared and given one format
        /// per column in the same order. On any exception it returns null without a message.
        /// </summary>
        private object CreateMasBtcEData(ref AxdlLibrary.Api.Data.BtcE[] mArray)
        {
            object result;
            try
            {
                int num1 = 7;
                int num2 = 0;
                object[,] objArray = new object[mArray.Length + 1, num1];
                // Fixed-decimal format with decimalPlaceFormatValue zeros after the point; a value
                // of 2 gives "0.00".
                string str = "0." + new string('0', decimalPlaceFormatValue);
                ListNumberFormats.Clear();
                objArray[num2, 0] = (object)"Date";
                // Date column format with a locale prefix. Every other column gets the
                // fixed-decimal format.
                ListNumberFormats.Add((object)"[$-409]dd-mmm-yyyy;@");
                objArray[num2, 1] = (object)"Open";
                ListNumberFormats.Add((object)str);
                objArray[num2, 2] = (object)"High";
                ListNumberFormats.Add((object)str);
                objArray[num2, 3] = (object)"Low";
                ListNumberFormats.Add((object)str);
                objArray[num2, 4] = (object)"Close";
                ListNumberFormats.Add((object)str);
                objArray[num2, 5] = (object)"VolumeFrom";
                ListNumberFormats.Add((object)str);
                objArray[num2, 6] = (object)"VolumeTo";
                ListNumberFormats.Add((object)str);
                foreach (AxdlLibrary.Api.Data.BtcE btcE in mArray)
                {
                    ++num2;
                    objArray[num2, 0] = (object)btcE.QuoteDate;
                    // A zero decimal is stored as the boxed integer 0, and any other value as the
                    // boxed decimal. IIf evaluates both branches before choosing.
                    objArray[num2, 1] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Decimal.Compare(btcE.Open, new Decimal()) == 0, (object)0, (object)btcE.Open));
                    objArray[num2, 2] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Decimal.Compare(btcE.High, new Decimal()) == 0, (object)0, (object)btcE.High));
                    objArray[num2, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Decimal.Compare(btcE.Low, new Decimal()) == 0, (object)0, (object)btcE.Low));
                    objArray[num2, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Decimal.Compare(btcE.Close, new Decimal()) == 0, (object)0, (object)btcE.Close));
                    objArray[num2, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Decimal.Compare(btcE.VolFrom, new Decimal()) == 0, (object)0, (object)btcE.VolFrom));
                    objArray[num2, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Decimal.Compare(btcE.VolTo, new Decimal()) == 0, (object)0, (object)btcE.VolTo));
                }
                result = objArray;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                result = null;
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Always returns the name it was given. As a side effect it adds a worksheet with that
        /// name to the active workbook when no existing sheet matches. An empty name does nothing,
        /// and errors are shown in a message box.
        /// </summary>
        private string CreateSheetName(ref string SheetName)
        {
            string str = SheetName;
            try
            {
                bool flag = false;
                if (Strings.Len(SheetName) > 0)
                {
                    Microsoft.Office.Interop.Excel.Sheets Worksheets = MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets;
                    int num = Worksheets.Count;
                    // Excel sheet collections are indexed from 1. CompareMethod.Text makes the
                    // match ignore case, so "btc" counts as existing when "BTC" is present.
                    for (int index = 1; index <= num; ++index)
                    {
                        if (Strings.StrComp(NewLateBinding.LateGet(Worksheets[(object)index], (Type)null, "Name", new object[0], (string[])null, (Type[])null, (bool[])null).ToString(), SheetName, CompareMethod.Text) == 0)
                        {
                            flag = true;
                            break;
                        }
                    }
                    // Worksheets.Add with all arguments missing uses Excel's default placement.
                    // The new sheet is then renamed through late binding.
                    if (!flag)
                        NewLateBinding.LateSetComplex(Worksheets.Add(
              RuntimeHelpers.GetObjectValue(Missing.Value),
              RuntimeHelpers.GetObjectValue(Missing.Value),
              RuntimeHelpers.GetObjectValue(Missing.Value),
              RuntimeHelpers.GetObjectValue(Missing.Value)), (Type)null, "Name", new object[1]
                        {
              (object) SheetName
                        }, (string[])null, (Type[])null, false, true);
                    Worksheets = null;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                Interaction.MsgBox((object)exception.Message, MsgBoxStyle.OkOnly, (object)"DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
            return str;
        }

        /// <summary>
        /// Returns a name that was free in the active workbook and creates a sheet with it. If
        /// "BTC" and "BTC(1)" exist, it creates "BTC(2)". On any exception it shows the message and
        /// returns the name it was given.
        /// </summary>
        private string CreateNewSheetName(ref string SheetName)
        {
            string str = SheetName;
            try
            {
                bool flag = false;
                string text = null;
                int suffixNumber = 1;
                if (Strings.Len(SheetName) > 0)
                {
                    Microsoft.Office.Interop.Excel.Workbook activeWorkbook = MyExcelProperties.MyExcel.ActiveWorkbook;
                    text = SheetName;
                    Microsoft.Office.Interop.Excel.Sheets Worksheets;
                    // Each pass rereads the sheet collection and tests the current candidate
                    // against every sheet name, ignoring case. A taken candidate is replaced by
                    // the base name plus the next suffix.
                    while (true)
                    {
                        flag = false;
                        Worksheets = activeWorkbook.Worksheets;
                        int Count = Worksheets.Count;
                        int index = 1;
                        while (index <= Count)
                        {
                            if (Strings.StrComp(NewLateBinding.LateGet(Worksheets[(object)index], (Type)null, "Name", new object[0], (string[])null, (Type[])null, (bool[])null).ToString(), text, CompareMethod.Text) == 0)
                            {
                                flag = true;
                                break;
                            }
                            // The checked increments throw on overflow, and the catch below then
                            // handles it.
                            checked { ++index; }
                        }
                        if (flag)
                        {
                            // The suffix is always added to the original name, not to the last
                            // candidate, so names become "BTC(1)", "BTC(2)" rather than
                            // "BTC(1)(2)".
                            text = SheetName + "(" + Conversions.ToString(suffixNumber) + ")";
                            checked { ++suffixNumber; }
                        }
                        else
                            break;
                    }
                    NewLateBinding.LateSetComplex(Worksheets.Add(
              RuntimeHelpers.GetObjectValue(Missing.Value),
              RuntimeHelpers.GetObjectValue(Missing.Value),
              RuntimeHelpers.GetObjectValue(Missing.Value),
              RuntimeHelpers.GetObjectValue(Missing.Value)), (Type)null, "Name", new object[1]
                    {
              (object) text
                    }, (string[])null, (Type[])null, false, true);
                    Worksheets = (Microsoft.Office.Interop.Excel.Sheets)null;
                    activeWorkbook = (Microsoft.Office.Interop.Excel.Workbook)null;
                    // Returns the name actually given to the new sheet, which may differ from the
                    // one passed in.
                    str = text;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                Interaction.MsgBox((object)exception.Message, MsgBoxStyle.OkOnly, (object)"DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
            return str;
        }
    }
}
