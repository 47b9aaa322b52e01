/*
 * Turns option-chain data into two-dimensional object grids, plus per-column Excel number-format
 * lists, and drives the per-ticker flow for Yahoo option responses. CreateMasCboeOptionsData lays
 * calls and puts side by side in 18 columns. MasCBOEOptionsDataClassic reads a grid in that layout
 * back into TypeOptionsClassic records, inserting a separator entry before each new expiration
 * date. CreateMasCBOEOptionsDataClassic then turns those records into a 15-column classic grid.
 * The three Create builders each clear and refill the shared ListNumberFormats list, so it must be
 * read after the grid it describes is built and before another builder runs. All four builders
 * swallow exceptions and return null; InvokeYahooOptionsData and its loading-error counterpart
 * write to a sheet, then advance indexTicker and call StartProcess.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : Form
    {
        /// <summary>
        /// Reads a grid whose row 0 is a heading and whose rows 1..UBound hold calls in columns 0–8
        /// and puts in columns 9–17, the layout CreateMasCboeOptionsData builds, and returns a
        /// TypeOptionsClassic array, or null if a conversion throws. Whenever column 1 differs from
        /// the current group's date, a separator entry comes first: both names hold that column-1
        /// text and Strike is -1. Example: dates A, A, B give entries [sep A, row1, row2, sep B,
        /// row3], ListColumnDE [1,4] and ListNextColumnFormatConditions [3,5].
        /// </summary>
        private object MasCBOEOptionsDataClassic(ref object[,] MasViewCBOE, ref List<int> ListColumnDE, ref List<int> ListNextColumnFormatConditions)
        {
            object result = null;
            try
            {
                // Both output lists are emptied first, so when null is returned they may still
                // hold the entries added before the exception.
                ListColumnDE.Clear();
                ListNextColumnFormatConditions.Clear();
                // The array starts with UBound slots, one per data row (rows 1..UBound); each
                // separator grows it by one, so its final length is data rows plus groups.
                int m = Information.UBound(MasViewCBOE) - 1;
                // Holds the date of the current group, starting at DateTime.MinValue so that the
                // first row normally opens a group.
                DateTime datData = DateTime.MinValue;
                TypeOptionsClassic[] MasStruct = new TypeOptionsClassic[m + 1];
                int indexStruct = -1;
                var loopTo = Information.UBound(MasViewCBOE);
                for (int i = 1; i <= loopTo; i++)
                {
                    // Column 1 is compared with the current group date by Visual Basic object
                    // comparison; a difference means a new expiration group begins here.
                    if (Operators.ConditionalCompareObjectNotEqual(datData, MasViewCBOE[i, 1], false))
                    {
                        indexStruct = checked(indexStruct + 1);
                        // Entry index plus one is the separator's row in the grid
                        // CreateMasCBOEOptionsDataClassic builds, because that grid puts entry k
                        // on row k+1 below its heading.
                        ListColumnDE.Add(indexStruct + 1);
                        // For every group after the first, indexStruct (the separator's own index)
                        // equals the grid row of the previous group's last data entry, marking
                        // where that group ends.
                        if (indexStruct + 1 != 1)
                        {
                            ListNextColumnFormatConditions.Add(indexStruct);
                        }
                        MasStruct[indexStruct].NameCall = Conversions.ToString(MasViewCBOE[i, 1]);
                        MasStruct[indexStruct].NamePut = Conversions.ToString(MasViewCBOE[i, 1]);
                        MasStruct[indexStruct].Strike = -1m;
                        // The separator used up a slot sized for a data row, so the array grows by
                        // one; Utils.CopyArray keeps the existing entries in the larger array.
                        m = checked(m + 1);
                        MasStruct = (TypeOptionsClassic[])Utils.CopyArray(MasStruct, new TypeOptionsClassic[m + 1]);
                        // Later rows are compared against this date; if the value cannot be read
                        // as a date, Conversions.ToDate throws and the method returns null.
                        datData = Conversions.ToDate(MasViewCBOE[i, 1]);
                    }
                    // Each data row takes the next slot. An empty cell arrives as null, which
                    // Conversions.ToDecimal turns into 0, and CreateMasCBOEOptionsDataClassic
                    // shows 0 as an empty cell again.
                    indexStruct = checked(indexStruct + 1);
                    MasStruct[indexStruct].NameCall = Conversions.ToString(MasViewCBOE[i, 0]);
                    MasStruct[indexStruct].BidCall = Conversions.ToDecimal(MasViewCBOE[i, 5]);
                    MasStruct[indexStruct].AskCall = Conversions.ToDecimal(MasViewCBOE[i, 6]);
                    MasStruct[indexStruct].LastSalePriceCall = Conversions.ToDecimal(MasViewCBOE[i, 3]);
                    MasStruct[indexStruct].ChangeCall = Conversions.ToDecimal(MasViewCBOE[i, 4]);
                    MasStruct[indexStruct].VolumeCall = Conversions.ToDecimal(MasViewCBOE[i, 7]);
                    MasStruct[indexStruct].OpenInterestCall = Conversions.ToDecimal(MasViewCBOE[i, 8]);
                    // Strike comes only from the call side (column 2); the put-side expiration and
                    // strike in columns 10 and 11 are not read.
                    MasStruct[indexStruct].Strike = Conversions.ToDecimal(MasViewCBOE[i, 2]);
                    MasStruct[indexStruct].NamePut = Conversions.ToString(MasViewCBOE[i, 9]);
                    MasStruct[indexStruct].BidPut = Conversions.ToDecimal(MasViewCBOE[i, 14]);
                    MasStruct[indexStruct].AskPut = Conversions.ToDecimal(MasViewCBOE[i, 15]);
                    MasStruct[indexStruct].LastSalePricePut = Conversions.ToDecimal(MasViewCBOE[i, 12]);
                    MasStruct[indexStruct].ChangePut = Conversions.ToDecimal(MasViewCBOE[i, 13]);
                    MasStruct[indexStruct].VolumePut = Conversions.ToDecimal(MasViewCBOE[i, 16]);
                    MasStruct[indexStruct].OpenInterestPut = Conversions.ToDecimal(MasViewCBOE[i, 17]);
                }
                // After the loop indexStruct is the last data entry, and plus one gives its grid
                // row, closing the final group. With no data rows both lists stay empty.
                if (ListColumnDE.Count > 0)
                {
                    indexStruct = checked(indexStruct + 1);
                    ListNextColumnFormatConditions.Add(indexStruct);
                }
                result = MasStruct;
            }
            catch (Exception ex)
            {
                // The exception is recorded in the Visual Basic Err state and cleared at once, so
                // the caller gets the initial null instead of an exception.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            return result;
        }
        /// <summary>
        /// Builds the classic grid. Row 0 holds 15 headings: call columns 0–6, strike 7 and put
        /// columns 8–14. Row i holds mArray[i-1], so the grid has one row more than mArray has
        /// entries. ListNumberFormats is refilled with one format per column, in column order, and
        /// null is returned on any exception.
        /// </summary>
        private object CreateMasCBOEOptionsDataClassic(ref TypeOptionsClassic[] mArray)
        {
            object result;
            try
            {
                int numCol = 15;
                int n = 0;
                // The row count is UBound(mArray)+1 entries plus the heading row; for an empty
                // mArray UBound is -1, so only the heading row exists.
                object[,] MasViewCBOE = new object[Information.UBound(mArray) + 1 + 1, numCol - 1 + 1];
                // The decimal pattern is built from decimalPlaceFormatValue: with 2 it is "0.00",
                // and the Net columns then use "+ 0.00;- 0.00", whose second section applies to
                // negative values.
                string strFormat = "0." + new string('0', this.decimalPlaceFormatValue);
                ListNumberFormats.Clear();
                // Calls
                MasViewCBOE[n, 0] = "Calls";
                // Each ListNumberFormats.Add follows the heading of the same column, so the list
                // index equals the column index; adding or moving a column means changing both
                // together.
                ListNumberFormats.Add("General");
                MasViewCBOE[n, 1] = "Bid";
                ListNumberFormats.Add(strFormat);
                MasViewCBOE[n, 2] = "Ask";
                ListNumberFormats.Add(strFormat);
                MasViewCBOE[n, 3] = "Last";
                ListNumberFormats.Add(strFormat);
                MasViewCBOE[n, 4] = "Net";
                ListNumberFormats.Add("+ " + strFormat + ";- " + strFormat);
                MasViewCBOE[n, 5] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                MasViewCBOE[n, 6] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");
                // Strike
                MasViewCBOE[n, 7] = "Strike";
                ListNumberFormats.Add("General");
                // Puts
                MasViewCBOE[n, 8] = "Puts";
                ListNumberFormats.Add("General");
                MasViewCBOE[n, 9] = "Bid";
                ListNumberFormats.Add(strFormat);
                MasViewCBOE[n, 10] = "Ask";
                ListNumberFormats.Add(strFormat);
                MasViewCBOE[n, 11] = "Last";
                ListNumberFormats.Add(strFormat);
                MasViewCBOE[n, 12] = "Net";
                ListNumberFormats.Add("+ " + strFormat + ";- " + strFormat);
                MasViewCBOE[n, 13] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                MasViewCBOE[n, 14] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");
                // GetUpperBound(0) is the last row index, which equals mArray's length, so i-1
                // walks mArray from 0 to its last entry.
                var loopTo = Conversion.CTypeDynamic<int>(MasViewCBOE.GetUpperBound(0));
                for (int i = 0 + 1; i <= loopTo; i++)
                {
                    var struct_ = mArray[i - 1];
                    n = checked(n + 1);
                    MasViewCBOE[n, 0] = struct_.NameCall;
                    // A zero value is written as null so the cell stays empty; separator entries
                    // carry only names, so all their numeric cells come out empty.
                    MasViewCBOE[n, 1] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.BidCall == 0m, null, struct_.BidCall));
                    MasViewCBOE[n, 2] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.AskCall == 0m, null, struct_.AskCall));
                    MasViewCBOE[n, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.LastSalePriceCall == 0m, null, struct_.LastSalePriceCall));
                    MasViewCBOE[n, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.ChangeCall == 0m, null, struct_.ChangeCall));
                    MasViewCBOE[n, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.VolumeCall == 0m, null, struct_.VolumeCall));
                    MasViewCBOE[n, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.OpenInterestCall == 0m, null, struct_.OpenInterestCall));
                    // A strike below zero marks a separator entry and is shown as "-"; a strike of
                    // exactly 0 is written as 0, unlike the zero-blanked columns.
                    MasViewCBOE[n, 7] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.Strike < 0m, "-", struct_.Strike));
                    MasViewCBOE[n, 8] = struct_.NamePut;
                    MasViewCBOE[n, 9] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.BidPut == 0m, null, struct_.BidPut));
                    MasViewCBOE[n, 10] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.AskPut == 0m, null, struct_.AskPut));
                    MasViewCBOE[n, 11] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.LastSalePricePut == 0m, null, struct_.LastSalePricePut));
                    MasViewCBOE[n, 12] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.ChangePut == 0m, null, struct_.ChangePut));
                    MasViewCBOE[n, 13] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.VolumePut == 0m, null, struct_.VolumePut));
                    MasViewCBOE[n, 14] = RuntimeHelpers.GetObjectValue(Interaction.IIf(struct_.OpenInterestPut == 0m, null, struct_.OpenInterestPut));
                }
                result = MasViewCBOE;
            }
            catch (Exception ex)
            {
                // On failure the grid is discarded and null is returned, while ListNumberFormats
                // may already hold part of the new formats.
                ProjectData.SetProjectError(ex);
                result = null;
                ProjectData.ClearProjectError();
            }
            return result;
        }
        /// <summary>
        /// Builds a two-row, seven-column grid for the underlying quote: row 0 holds headings and
        /// row 1 the matching values from data, written as they are with zeros kept.
        /// ListNumberFormats is refilled with seven formats in column order, and null is returned
        /// on any exception.
        /// </summary>
        private object CreateMasCboeOptionsDataTitle(ref AxdlLibrary.Api.Data.CBOEStock data)
        {
            object result;
            try
            {
                int numCol = 7;
                int n = 0;
                object[,] MasViewData = new object[1 + 1, numCol - 1 + 1];
                string strFormat = "0." + new string('0', this.decimalPlaceFormatValue);
                ListNumberFormats.Clear();
                MasViewData[n, 0] = "Price";
                ListNumberFormats.Add(strFormat);
                MasViewData[checked(n + 1), 0] = data.Price;
                MasViewData[n, 1] = "Net";
                ListNumberFormats.Add("+ " + strFormat + ";- " + strFormat);
                MasViewData[checked(n + 1), 1] = data.Net;
                MasViewData[n, 2] = "Date";
                // An Excel date format for the date column; the StockDate value itself is written
                // unchanged.
                ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                MasViewData[checked(n + 1), 2] = data.StockDate;
                MasViewData[n, 3] = "Bid";
                ListNumberFormats.Add(strFormat);
                MasViewData[checked(n + 1), 3] = data.Bid;
                MasViewData[n, 4] = "Ask";
                ListNumberFormats.Add(strFormat);
                MasViewData[checked(n + 1), 4] = data.Ask;
                MasViewData[n, 5] = "Size";
                ListNumberFormats.Add("General");
                MasViewData[checked(n + 1), 5] = data.Size;
                MasViewData[n, 6] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                MasViewData[checked(n + 1), 6] = data.Volume;
                result = MasViewData;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = null;
                ProjectData.ClearProjectError();
            }
            return result;
        }
        /// <summary>
        /// Lays calls (columns 0–8) and puts (columns 9–17) side by side under a heading row.
        /// Without FindNameOption every option is written; with it, only options whose Name equals
        /// it, ignoring case. Calls and puts are numbered separately from row 1, so a row pairs the
        /// k-th call with the k-th put rather than matching strikes. Example: 5 calls and 3 puts
        /// give 6 rows, with the put columns of rows 4 and 5 left null.
        /// </summary>
        private object CreateMasCboeOptionsData(ref AxdlLibrary.Api.Data.CBOEStock data, [Optional, DefaultParameterValue(null)] ref string FindNameOption)
        {
            object result;
            try
            {
                int numCol = 18;
                int n = 0;
                int maxRowCount;
                // The row count is the longer of the two lists; on a tie either count gives the
                // same size.
                if (data.CallOptions.Count > data.PutOptions.Count)
                {
                    maxRowCount = data.CallOptions.Count;
                }
                else
                {
                    maxRowCount = data.PutOptions.Count;
                }
                // This grid is only a placeholder; both branches below replace it with one of the
                // proper size.
                object[,] MasViewData = new object[0 + 1, 0 + 1];
                int count = 0;
                int countCall = 0;
                int countPut = 0;
                if (FindNameOption is null)
                {
                    MasViewData = new object[maxRowCount + 1, numCol - 1 + 1];
                }
                else
                {
                    // With a filter, the grid is sized from the number of matching calls and puts,
                    // counted with the same case-insensitive test used when writing; no matches
                    // leaves only the heading row.
                    foreach (var Option in data.CallOptions)
                    {
                        if (Strings.StrComp(FindNameOption, Option.Name, Constants.vbTextCompare) == 0)
                        {
                            countCall = checked(countCall + 1);
                        }
                    }

                    foreach (var Option in data.PutOptions)
                    {
                        if (Strings.StrComp(FindNameOption, Option.Name, Constants.vbTextCompare) == 0)
                        {
                            countPut = checked(countPut + 1);
                        }
                    }
                    if (countCall > countPut)
                    {
                        count = countCall;
                    }
                    else
                    {
                        count = countPut;
                    }
                    MasViewData = new object[count + 1, numCol - 1 + 1];
                }
                // Uses the same decimal pattern as the classic grid, e.g. "0.000" for three
                // places; ListNumberFormats then gets 18 entries, one per column in column order.
                string strFormat = "0." + new string('0', this.decimalPlaceFormatValue);
                ListNumberFormats.Clear();
                // Calls
                MasViewData[n, 0] = "Calls";
                ListNumberFormats.Add("General");
                MasViewData[n, 1] = "Expiration";
                ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                MasViewData[n, 2] = "Strike";
                // Strike uses a fixed one-decimal format, whatever decimalPlaceFormatValue is.
                ListNumberFormats.Add("0.0");
                MasViewData[n, 3] = "Last";
                ListNumberFormats.Add(strFormat);
                MasViewData[n, 4] = "Net";
                ListNumberFormats.Add("+ " + strFormat + ";- " + strFormat);
                MasViewData[n, 5] = "Bid";
                ListNumberFormats.Add(strFormat);
                MasViewData[n, 6] = "Ask";
                ListNumberFormats.Add(strFormat);
                MasViewData[n, 7] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                MasViewData[n, 8] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");
                // Puts
                MasViewData[n, 9] = "Puts";
                ListNumberFormats.Add("General");
                MasViewData[n, 10] = "Expiration";
                ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                MasViewData[n, 11] = "Strike";
                ListNumberFormats.Add("0.0");
                MasViewData[n, 12] = "Last";
                ListNumberFormats.Add(strFormat);
                MasViewData[n, 13] = "Net";
                ListNumberFormats.Add("+ " + strFormat + ";- " + strFormat);
                MasViewData[n, 14] = "Bid";
                ListNumberFormats.Add(strFormat);
                MasViewData[n, 15] = "Ask";
                ListNumberFormats.Add(strFormat);
                MasViewData[n, 16] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                MasViewData[n, 17] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");
                // Calls fill columns 0–8. Expiration and strike are written as they are; the other
                // numbers become null when zero, leaving the cell empty.
                foreach (var option in data.CallOptions)
                {
                    if (FindNameOption is null)
                    {
                        n = checked(n + 1);
                        MasViewData[n, 0] = option.Name;
                        MasViewData[n, 1] = option.ExpirationDate;
                        MasViewData[n, 2] = option.Strike;
                        MasViewData[n, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.LastSalePrice == 0m, null, option.LastSalePrice));
                        MasViewData[n, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Net == 0m, null, option.Net));
                        MasViewData[n, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Bid == 0m, null, option.Bid));
                        MasViewData[n, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Ask == 0m, null, option.Ask));
                        MasViewData[n, 7] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Volume == 0m, null, option.Volume));
                        MasViewData[n, 8] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.OpenInterest == 0m, null, option.OpenInterest));
                    }
                    else
                    {
                        // StrComp returns 0 for equal strings, and vbTextCompare makes the match
                        // case-insensitive. This is the same test used for sizing, so n never
                        // passes the counted rows.
                        if (Strings.StrComp(FindNameOption, option.Name, Constants.vbTextCompare) == 0)
                        {
                            n = checked(n + 1);
                            MasViewData[n, 0] = option.Name;
                            MasViewData[n, 1] = option.ExpirationDate;
                            MasViewData[n, 2] = option.Strike;
                            MasViewData[n, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.LastSalePrice == 0m, null, option.LastSalePrice));
                            MasViewData[n, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Net == 0m, null, option.Net));
                            MasViewData[n, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Bid == 0m, null, option.Bid));
                            MasViewData[n, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Ask == 0m, null, option.Ask));
                            MasViewData[n, 7] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Volume == 0m, null, option.Volume));
                            MasViewData[n, 8] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.OpenInterest == 0m, null, option.OpenInterest));
                        }
                    }

                }
                // Puts restart at row 1, so they share rows with the calls rather than following
                // below them.
                n = 0;
                foreach (var option in data.PutOptions)
                {
                    if (FindNameOption is null)
                    {
                        n = checked(n + 1);
                        MasViewData[n, 9] = option.Name;
                        MasViewData[n, 10] = option.ExpirationDate;
                        MasViewData[n, 11] = option.Strike;
                        MasViewData[n, 12] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.LastSalePrice == 0m, null, option.LastSalePrice));
                        MasViewData[n, 13] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Net == 0m, null, option.Net));
                        MasViewData[n, 14] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Bid == 0m, null, option.Bid));
                        MasViewData[n, 15] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Ask == 0m, null, option.Ask));
                        MasViewData[n, 16] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Volume == 0m, null, option.Volume));
                        MasViewData[n, 17] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.OpenInterest == 0m, null, option.OpenInterest));
                    }
                    else
                    {
                        if (Strings.StrComp(FindNameOption, option.Name, Constants.vbTextCompare) == 0)
                        {
                            n = checked(n + 1);
                            MasViewData[n, 9] = option.Name;
                            MasViewData[n, 10] = option.ExpirationDate;
                            MasViewData[n, 11] = option.Strike;
                            MasViewData[n, 12] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.LastSalePrice == 0m, null, option.LastSalePrice));
                            MasViewData[n, 13] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Net == 0m, null, option.Net));
                            MasViewData[n, 14] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Bid == 0m, null, option.Bid));
                            MasViewData[n, 15] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Ask == 0m, null, option.Ask));
                            MasViewData[n, 16] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.Volume == 0m, null, option.Volume));
                            MasViewData[n, 17] = RuntimeHelpers.GetObjectValue(Interaction.IIf(option.OpenInterest == 0m, null, option.OpenInterest));
                        }
                    }

                }
                result = MasViewData;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // On failure ListNumberFormats may be partly refilled while the caller receives
                // null.
                result = null;
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Turns an exchange value into its display name. A value with no case here is returned as
        /// its integer text, e.g. an underlying value of 42 gives "42"; the ref parameter is only
        /// read.
        /// </summary>
        private static string DecodeStockExchange(ref AxdlLibrary.Enums.StockExchange code)
        {
            string result;
            switch (code)
            {
                case AxdlLibrary.Enums.StockExchange.AMEX:
                    {
                        result = "AMEX";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.BOX:
                    {
                        result = "BOX";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.CBOE:
                    {
                        result = "CBOE";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.ISE:
                    {
                        result = "ISE";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.NASDAQ:
                    {
                        result = "NASDAQ";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.PCX:
                    {
                        result = "PCX";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.PHLX:
                    {
                        result = "PHLX";
                        break;
                    }

                case AxdlLibrary.Enums.StockExchange.CommandProvider:
                    {
                        result = "CommandProvider";
                        break;
                    }

                default:
                    {
                        result = Conversions.ToString((int)code);
                        break;
                    }
            }
            return result;
        }

        /// <summary>
        /// Writes one Yahoo options response to a sheet, or a no-data message when both lists are
        /// empty. In every case that completes without an exception it then moves on to the next
        /// ticker. If an exception is thrown it is shown, and the run then moves on to the next
        /// ticker as well.
        /// </summary>
        private void InvokeYahooOptionsData(ref AxdlLibrary.Api.Responses.LoadYahooOptionsDataResponse response)
        {
            try
            {
                var data = response.YahooOptionData;
                string viewHeader = null;
                // Both counts are evaluated because & does not short-circuit; the no-data message
                // is written only when both lists are empty.
                if (data.PutOptions.Count == 0 & data.CallOptions.Count() == 0)
                {
                    viewHeader = DownloaderXLManager.textNoDataTicker + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
                    OutputErrorMessageToSheetExcel(ref viewHeader);
                }
                else
                {
                    // A set DopCurrentTickerOption is appended to the currentTicker field itself,
                    // so the sheet name, the header and any later use of currentTicker include the
                    // option suffix.
                    if (!(DopCurrentTickerOption is null))
                    {
                        currentTicker = currentTicker + DownloaderXLLibrary.My.MySettingsProperty.Settings.SeparatorForOption + DopCurrentTickerOption;
                    }

                    string SheetName = ReturnOutputSheetName(ref currentTicker);
                    string headerInfo = MLString.ml_string(86, "Ticker: ") + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
                    // Converts the response into TypeYahooOptions records, which both layouts
                    // below read.
                    TypeYahooOptions[] mArrayStructure = (TypeYahooOptions[])NewMasYahooOptionsData(ref data);
                    object[,] MasViewData;
                    List<int> ListColumnDE = new List<int>();
                    List<int> ListColPercent = new List<int>();
                    List<int> ListColumnCustomFormat = new List<int>();
                    // Macros are added to the sheet only when _RunFormDownloaderXL is set, and
                    // before any data is written to it.
                    if (_RunFormDownloaderXL)
                    {
                        CreateMacrosOptionsToUserSheet(ref SheetName, ref currentTicker);
                    }

                    // The classic layout is chosen only when no option filter is set; with a
                    // filter the standard layout is always used, restricted to that option.
                    if (DopCurrentTickerOption is null)
                    {
                        if (_typeViewOptions == DownloaderXLManager.TypeViewOptions.Classic)
                        {
                            List<int> ListColumnCall = new List<int>();
                            List<int> ListCallMoney = new List<int>();
                            // ListColumnCall and ListCallMoney are handed by ref to
                            // MasYahooOptionsDataClassic and then passed on to the classic sheet
                            // writer.
                            var mArrayClassicStructure = (TypeOptionsClassic[])MasYahooOptionsDataClassic(ref mArrayStructure, ref ListColumnCall, ref ListCallMoney);
                            MasViewData = (object[,])CreateMasYahooOptionsDataClassic(ref mArrayClassicStructure);
                            // Üýóðžåó ñòîëáöû ñ ôîðìàòîì ïðîöåíò äëÿ âûäåëåíèÿ ïîëîæèòåëüíûõ I íåãàòèâíûõ â öâåò
                            ListColumnCustomFormat.Clear();
                            ListColumnCustomFormat.Add(4);
                            ListColumnCustomFormat.Add(12);

                            // addressOutput goes through a local passed by ref, and the value the
                            // writer leaves there is copied back afterwards.
                            string _argaddressOutput = addressOutput;
                            ViewOptionClassicToSheetExcel(ref SheetName, ref MasViewData, ref _argaddressOutput, ref headerInfo, ref ListColumnDE, ref ListColumnCustomFormat, ref ListColumnCall, ref ListCallMoney);
                            addressOutput = _argaddressOutput;
                        }
                        else
                        {
                            string TickerName = null;
                            MasViewData = (object[,])CreateMasYahooOptionsDataStandart(ref data, ref mArrayStructure, ref TickerName);
                            // Îïðåäåëåíèå ñïåöôîðìàòîâ
                            ListColumnDE = new List<int>();
                            ListColumnDE.Clear();
                            // The format column lists are rebuilt here with fixed column indexes
                            // and passed to ViewDataToSheetExcel along with the grid.
                            ListColumnDE.Add(0);
                            ListColumnDE.Add(9);
                            ListColPercent = new List<int>();
                            ListColPercent.Clear();
                            ListColPercent.Add(32);
                            ListColPercent.Add(34);
                            ListColPercent.Add(3);
                            ListColPercent.Add(34);
                            ListColumnCustomFormat = new List<int>();
                            ListColumnCustomFormat.Clear();
                            ListColumnCustomFormat.Add(4);
                            ListColumnCustomFormat.Add(13);
                            // Âûäàåì äàííûå íà ëèñò
                            string _argaddressOutput1 = addressOutput;
                            ViewDataToSheetExcel(ref SheetName, ref MasViewData, ref _argaddressOutput1, ref headerInfo, ref ListColumnDE, ref ListColPercent, ref ListColumnCustomFormat, true);
                            addressOutput = _argaddressOutput1;
                        }
                    }
                    else
                    {
                        // The option filter is passed by ref, so the callee can change
                        // DopCurrentTickerOption.
                        MasViewData = (object[,])CreateMasYahooOptionsDataStandart(ref data, ref mArrayStructure, ref DopCurrentTickerOption);
                        // Îïðåäåëåíèå ñïåöôîðìàòîâ
                        ListColumnDE = new List<int>();
                        ListColumnDE.Clear();
                        ListColumnDE.Add(0);
                        ListColumnDE.Add(9);
                        ListColPercent = new List<int>();
                        ListColPercent.Clear();
                        ListColPercent.Add(32);
                        ListColPercent.Add(34);
                        ListColPercent.Add(3);
                        ListColPercent.Add(34);
                        ListColumnCustomFormat = new List<int>();
                        ListColumnCustomFormat.Clear();
                        ListColumnCustomFormat.Add(4);
                        ListColumnCustomFormat.Add(13);
                        // Âûäàåì äàííûå íà ëèñò
                        string _argaddressOutput2 = addressOutput;
                        ViewDataToSheetExcel(ref SheetName, ref MasViewData, ref _argaddressOutput2, ref headerInfo, ref ListColumnDE, ref ListColPercent, ref ListColumnCustomFormat, true);
                        addressOutput = _argaddressOutput2;
                    }
                }

                // DoEvents lets the form process pending messages before the next ticker starts.
                System.Windows.Forms.Application.DoEvents();
                // indexTicker is advanced before StartProcess is called again, on this path and on
                // the catch path alike.
                indexTicker = checked(indexTicker + 1);
                StartProcess();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // The message box blocks until it is dismissed, and then the run continues.
                Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
                indexTicker = checked(indexTicker + 1);
                StartProcess();
            }
        }
        /// <summary>
        /// Used when loading failed: writes the same no-data line as an empty response, then
        /// advances to the next ticker as InvokeYahooOptionsData does, with no exception handling
        /// of its own.
        /// </summary>
        private void InvokeYahooOptionsDataLoadingError()
        {
            string viewHeader = DownloaderXLManager.textNoDataTicker + currentTicker + MLString.ml_string(154, "  Data Source: ") + NameDataCource;
            OutputErrorMessageToSheetExcel(ref viewHeader);
            System.Windows.Forms.Application.DoEvents();
            indexTicker = checked(indexTicker + 1);
            StartProcess();
        }
    }
}
