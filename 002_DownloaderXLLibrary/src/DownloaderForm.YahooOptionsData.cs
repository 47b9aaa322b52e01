/*
 * Turns lists of call and put option quotes into object grids with a label row, ready for
 * spreadsheet output. NewMasYahooOptionsData pairs calls and puts with the same expiration and
 * strike into combined TypeYahooOptions rows. MasYahooOptionsDataClassic copies such rows into a
 * TypeOptionsClassic array, inserting a date record before each run of one expiration and
 * recording grid row numbers in two caller-owned lists. CreateMasYahooOptionsDataStandart (18
 * columns) and CreateMasYahooOptionsDataClassic (15 columns) lay the rows out and rebuild the
 * shared ListNumberFormats with one format per column. The parameter types let each method's
 * output feed the next; every method returns object and returns null on any exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AxdlLibrary.Api.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : Form
    {
        /// <summary>
        /// Builds the standard grid: row 0 holds column labels, and each later row holds one
        /// TypeYahooOptions record with call data in columns 0-8 and put data in columns 9-17,
        /// expiration and strike repeated on both sides. With FindNameOption null every record
        /// becomes a row; otherwise only records whose call or put name matches it are kept,
        /// compared case-insensitively through CompareMethod.Text. Any exception, for example a
        /// null mArray, makes the method return null instead of a grid.
        /// </summary>
        private object CreateMasYahooOptionsDataStandart(ref YahooOptionsData data, ref TypeYahooOptions[] mArray,
            [Optional, DefaultParameterValue(null)] ref string FindNameOption)
        {
            try
            {
                // Columns 0 to 17; the label and format steps below must add exactly one entry per
                // column, in column order.
                int numColumnsExpirationStandart = 18;
                int numFound = 0;
                // GetUpperBound(0)+1 is the array length; an empty array gives -1+1 = 0 data rows,
                // leaving only the label row.
                int numRecords = checked(mArray.GetUpperBound(0) + 1);

                int cnt = 0;
                object[,] mLines;

                // This first pass only counts matches so the grid can be sized before it is
                // filled. A record matching on both its call and put name counts once because of
                // the else-if, which agrees with the fill loop putting both halves on one row.
                if (FindNameOption != null) // найти только определённую акцию
                {
                    foreach (var option in mArray)
                    {
                        if (Strings.StrComp(FindNameOption, option.NameCall, CompareMethod.Text) == 0)
                        {
                            numFound = checked(numFound + 1); // реально для использования
                        }
                        else if (Strings.StrComp(FindNameOption, option.NamePut, CompareMethod.Text) == 0)
                        {
                            numFound = checked(numFound + 1); // реально для использования
                        }
                    }
                    // Example: three records where only the second one's put name matches give
                    // numRecords 1 and a 2-by-18 grid.
                    numRecords = numFound; // реально для использования
                }

                // One extra row for the labels; numColumnsExpirationStandart - 1 + 1 is simply 18.
                mLines = new object[checked(numRecords + 1), checked(numColumnsExpirationStandart - 1 + 1)];

                // Spreadsheet format for prices; with decimalPlaceFormatValue 2 this is "0.00".
                string totalFormat = "0." + new string('0', decimalPlaceFormatValue);
                // ListNumberFormats is form state shared by both grid builders and rebuilt on each
                // call, so it describes only the most recently built grid, entry i being the
                // format of column i.
                ListNumberFormats.Clear();

                mLines[0, 0] = "Calls";
                ListNumberFormats.Add("General");
                mLines[0, 1] = "Expiration";
                // Excel date format with the English (US) locale tag [$-409]; the "@" section
                // shows text values unchanged.
                ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                mLines[0, 2] = "Strike";
                ListNumberFormats.Add("0.0");
                mLines[0, 3] = "Last";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 4] = "Chg";
                // Two sections, positive;negative, so with 2 decimals 1.5 shows "+ 1.50" and -1.5
                // shows "- 1.50".
                ListNumberFormats.Add("+ " + totalFormat + ";- " + totalFormat);
                mLines[0, 5] = "Bid";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 6] = "Ask";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 7] = "Volume";
                // Spaces group the digits, so 1234567 shows "1 234 567".
                ListNumberFormats.Add("### ### ### ##0");
                mLines[0, 8] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");
                mLines[0, 9] = "Puts";
                ListNumberFormats.Add("General");
                mLines[0, 10] = "Expiration";
                ListNumberFormats.Add("[$-409]dd-mmm-yyyy;@");
                mLines[0, 11] = "Strike";
                ListNumberFormats.Add("0.0");
                mLines[0, 12] = "Last";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 13] = "Chg";
                ListNumberFormats.Add("+ " + totalFormat + ";- " + totalFormat);
                mLines[0, 14] = "Bid";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 15] = "Ask";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 16] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                mLines[0, 17] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");

                // Unfiltered: rows follow mArray order, row cnt holding record cnt-1.
                if (FindNameOption == null)
                {
                    // Search quotations and store in arrays (все котировки по выбранному символу в таблицу)
                    foreach (var option in mArray)
                    {
                        cnt = checked(cnt + 1); // реально для использования
                        mLines[cnt, 0] = option.NameCall;
                        mLines[cnt, 1] = option.ExpirationDate;
                        mLines[cnt, 2] = option.Strike;
                        // IIf evaluates both branches and returns object; a zero value becomes
                        // null so the cell is left blank rather than showing 0. The same rule
                        // holds for every numeric column below except expiration and strike.
                        mLines[cnt, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.LastSalePriceCall, Decimal.Zero) == 0, null,
                            option.LastSalePriceCall));
                        mLines[cnt, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.ChangeCall, Decimal.Zero) == 0, null, option.ChangeCall));
                        mLines[cnt, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.BidCall, Decimal.Zero) == 0, null, option.BidCall));
                        mLines[cnt, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.AskCall, Decimal.Zero) == 0, null, option.AskCall));
                        mLines[cnt, 7] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.VolumeCall, Decimal.Zero) == 0, null, option.VolumeCall));
                        mLines[cnt, 8] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.OpenInterestCall, Decimal.Zero) == 0, null,
                            option.OpenInterestCall));
                        mLines[cnt, 9] = option.NamePut;
                        mLines[cnt, 10] = option.ExpirationDate;
                        mLines[cnt, 11] = option.Strike;
                        mLines[cnt, 12] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.LastSalePricePut, Decimal.Zero) == 0, null,
                            option.LastSalePricePut));
                        mLines[cnt, 13] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.ChangePut, Decimal.Zero) == 0, null, option.ChangePut));
                        mLines[cnt, 14] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.BidPut, Decimal.Zero) == 0, null, option.BidPut));
                        mLines[cnt, 15] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.AskPut, Decimal.Zero) == 0, null, option.AskPut));
                        mLines[cnt, 16] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.VolumePut, Decimal.Zero) == 0, null, option.VolumePut));
                        mLines[cnt, 17] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                            Decimal.Compare(option.OpenInterestPut, Decimal.Zero) == 0, null,
                            option.OpenInterestPut));
                    }
                }
                else
                {
                    // Records whether this record already took a new row for its call half, so a
                    // matching put lands on that same row rather than the next one.
                    bool call = false;
                    foreach (var option in mArray)
                    {
                        call = false;
                        if (Strings.StrComp(FindNameOption, option.NameCall, CompareMethod.Text) == 0)
                        {
                            // cnt only advances on a match, so it never exceeds numFound, the row
                            // count used to size mLines.
                            cnt = checked(cnt + 1); // реально для использования
                            call = true;
                            mLines[cnt, 0] = option.NameCall;
                            mLines[cnt, 1] = option.ExpirationDate;
                            mLines[cnt, 2] = option.Strike;
                            mLines[cnt, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.LastSalePriceCall, Decimal.Zero) == 0, null,
                                option.LastSalePriceCall));
                            mLines[cnt, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.ChangeCall, Decimal.Zero) == 0, null, option.ChangeCall));
                            mLines[cnt, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.BidCall, Decimal.Zero) == 0, null, option.BidCall));
                            mLines[cnt, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.AskCall, Decimal.Zero) == 0, null, option.AskCall));
                            mLines[cnt, 7] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.VolumeCall, Decimal.Zero) == 0, null, option.VolumeCall));
                            mLines[cnt, 8] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.OpenInterestCall, Decimal.Zero) == 0, null,
                                option.OpenInterestCall));
                        }

                        // A separate if, not else-if: a record matching on both names fills all 18
                        // columns of one row, while a put-only match leaves columns 0-8 null.
                        if (Strings.StrComp(FindNameOption, option.NamePut, CompareMethod.Text) == 0)
                        {
                            if (!call)
                            {
                                cnt = checked(cnt + 1); // реально для использования
                            }

                            mLines[cnt, 9] = option.NamePut;
                            mLines[cnt, 10] = option.ExpirationDate;
                            mLines[cnt, 11] = option.Strike;
                            mLines[cnt, 12] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.LastSalePricePut, Decimal.Zero) == 0, null,
                                option.LastSalePricePut));
                            mLines[cnt, 13] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.ChangePut, Decimal.Zero) == 0, null, option.ChangePut));
                            mLines[cnt, 14] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.BidPut, Decimal.Zero) == 0, null, option.BidPut));
                            mLines[cnt, 15] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.AskPut, Decimal.Zero) == 0, null, option.AskPut));
                            mLines[cnt, 16] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.VolumePut, Decimal.Zero) == 0, null, option.VolumePut));
                            mLines[cnt, 17] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                                Decimal.Compare(option.OpenInterestPut, Decimal.Zero) == 0, null,
                                option.OpenInterestPut));
                        }
                    }
                }

                // Returned as object; it must be cast back to object[,] to be read.
                return mLines;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Builds the classic grid of 15 columns: call Bid, Ask, Last, Chg, Volume and Open Int,
        /// the strike in column 7, then the same put fields, with labels in row 0 and one row per
        /// record after it. Zero quotes become null. A negative strike shows as "-", which is how
        /// the date records from MasYahooOptionsDataClassic appear, their Strike being -1 and their
        /// names holding the date text. Any exception returns null.
        /// </summary>
        private object CreateMasYahooOptionsDataClassic(ref TypeOptionsClassic[] mArray)
        {
            try
            {
                int numColumnsExpirationClassic = 15;
                int cnt = 0;
                // Length plus one rows, record i going to row i+1; an empty mArray gives only the
                // label row.
                object[,] mLines =
                    new object[checked(mArray.GetUpperBound(0) + 1 + 1), checked(numColumnsExpirationClassic - 1 + 1)];

                string totalFormat = "0." + new string('0', decimalPlaceFormatValue);

                ListNumberFormats.Clear();

                mLines[0, 0] = "Calls";
                ListNumberFormats.Add("General");
                mLines[0, 1] = "Bid";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 2] = "Ask";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 3] = "Last";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 4] = "Chg";
                ListNumberFormats.Add("+ " + totalFormat + ";- " + totalFormat);
                mLines[0, 5] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                mLines[0, 6] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");
                mLines[0, 7] = "Strike";
                // Strike uses "General" here, not the "0.0" of the standard grid.
                ListNumberFormats.Add("General");
                mLines[0, 8] = "Puts";
                ListNumberFormats.Add("General");
                mLines[0, 9] = "Bid";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 10] = "Ask";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 11] = "Last";
                ListNumberFormats.Add(totalFormat);
                mLines[0, 12] = "Chg";
                ListNumberFormats.Add("+ " + totalFormat + ";- " + totalFormat);
                mLines[0, 13] = "Volume";
                ListNumberFormats.Add("### ### ### ##0");
                mLines[0, 14] = "Open Int";
                ListNumberFormats.Add("### ### ### ##0");

                // Search quotations and store in arrays (все котировки по выбранному символу в таблицу)
                foreach (var option in mArray)
                {
                    cnt = checked(cnt + 1);
                    mLines[cnt, 0] = option.NameCall;
                    mLines[cnt, 1] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.BidCall, Decimal.Zero) == 0, null, option.BidCall));
                    mLines[cnt, 2] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.AskCall, Decimal.Zero) == 0, null, option.AskCall));
                    mLines[cnt, 3] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.LastSalePriceCall, Decimal.Zero) == 0, null,
                        option.LastSalePriceCall));
                    mLines[cnt, 4] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.ChangeCall, Decimal.Zero) == 0, null, option.ChangeCall));
                    mLines[cnt, 5] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.VolumeCall, Decimal.Zero) == 0, null, option.VolumeCall));
                    mLines[cnt, 6] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.OpenInterestCall, Decimal.Zero) == 0, null,
                        option.OpenInterestCall));
                    // Only a negative strike is replaced; a strike of 0 is written as 0, unlike
                    // the zero-to-null rule of the other numeric columns.
                    mLines[cnt, 7] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.Strike, Decimal.Zero) < 0, "-", option.Strike));
                    mLines[cnt, 8] = option.NamePut;
                    mLines[cnt, 9] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.BidPut, Decimal.Zero) == 0, null, option.BidPut));
                    mLines[cnt, 10] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.AskPut, Decimal.Zero) == 0, null, option.AskPut));
                    mLines[cnt, 11] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.LastSalePricePut, Decimal.Zero) == 0, null,
                        option.LastSalePricePut));
                    mLines[cnt, 12] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.ChangePut, Decimal.Zero) == 0, null, option.ChangePut));
                    mLines[cnt, 13] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.VolumePut, Decimal.Zero) == 0, null, option.VolumePut));
                    mLines[cnt, 14] = RuntimeHelpers.GetObjectValue(Interaction.IIf(
                        Decimal.Compare(option.OpenInterestPut, Decimal.Zero) == 0, null,
                        option.OpenInterestPut));
                }

                return mLines;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Copies TypeYahooOptions records into a TypeOptionsClassic array and inserts a date
        /// record before each run of consecutive records sharing one ExpirationDate; a date that
        /// reappears after another date starts a new run and gets another date record. A date
        /// record has NameCall and NamePut set to the date as text, Strike -1 and every other field
        /// at its default. The two lists are cleared and refilled with grid row numbers; any
        /// exception returns null.
        /// </summary>
        private object MasYahooOptionsDataClassic(ref TypeYahooOptions[] mArray,
            ref List<int> ListColumnDE,
            ref List<int> ListNextColumnFormatConditions)
        {
            try
            {
                // Both lists are owned by the caller and passed by ref; clearing them first makes
                // them describe only this call's output.
                ListColumnDE.Clear();
                ListNextColumnFormatConditions.Clear();
                int maxcnt = checked(mArray.GetUpperBound(0));
                // Starting at MinValue makes the first record open a group, unless its own
                // ExpirationDate equals DateTime.MinValue, in which case no date record precedes
                // it.
                DateTime groupDate = DateTime.MinValue;
                TypeOptionsClassic[] TempResultArray = new TypeOptionsClassic[checked(maxcnt + 1)];
                // Despite its name this is the index of the last element written to
                // TempResultArray; -1 means nothing has been written yet.
                int countColumns = -1;
                foreach (var option in mArray)
                {
                    if (DateTime.Compare(groupDate, option.ExpirationDate) != 0)
                    {
                        // INSERT LINE divided by expirationDate
                        countColumns = checked(countColumns + 1);
                        // countColumns+1 is the grid row this date record lands on when one label
                        // row sits above the records, as in CreateMasYahooOptionsDataClassic.
                        ListColumnDE.Add(checked(countColumns + 1));

                        if (checked(countColumns + 1) != 1) // для первого столбца заливка не нужна
                        {
                            // With the same one-row offset, countColumns is the grid row just
                            // above this date record, that is, the last record of the previous
                            // group; for the first group it would be the label row, hence the
                            // skip.
                            ListNextColumnFormatConditions.Add(countColumns);
                        }

                        TempResultArray[countColumns].NameCall = Conversions.ToString(option.ExpirationDate);
                        TempResultArray[countColumns].NamePut = Conversions.ToString(option.ExpirationDate);
                        TempResultArray[countColumns].Strike = -1;

                        // The array starts at the input length, so each inserted date record needs
                        // one more slot, and CopyArray keeps the existing elements in the larger
                        // array. The final length is records plus groups.
                        maxcnt = checked(maxcnt + 1); // добавили ещё одну запись в выборку
                        TempResultArray =
                            (TypeOptionsClassic[])Utils.CopyArray((Array)TempResultArray,
                                new TypeOptionsClassic[checked(maxcnt + 1)]);
                        // Example: input dates D1, D1, D2 give an array of 5 (date D1, two
                        // records, date D2, one record), ListColumnDE [1, 4] and, after the
                        // closing step, ListNextColumnFormatConditions [3, 5].
                        groupDate = option.ExpirationDate;
                    }

                    countColumns = checked(countColumns + 1);

                    TempResultArray[countColumns].NameCall = option.NameCall;
                    TempResultArray[countColumns].BidCall = option.BidCall;
                    TempResultArray[countColumns].AskCall = option.AskCall;
                    TempResultArray[countColumns].LastSalePriceCall = option.LastSalePriceCall;
                    TempResultArray[countColumns].ChangeCall = option.ChangeCall;
                    TempResultArray[countColumns].VolumeCall = option.VolumeCall;
                    TempResultArray[countColumns].OpenInterestCall = option.OpenInterestCall;
                    TempResultArray[countColumns].Strike = option.Strike;
                    TempResultArray[countColumns].NamePut = option.NamePut;
                    TempResultArray[countColumns].BidPut = option.BidPut;
                    TempResultArray[countColumns].AskPut = option.AskPut;
                    TempResultArray[countColumns].LastSalePricePut = option.LastSalePricePut;
                    TempResultArray[countColumns].ChangePut = option.ChangePut;
                    TempResultArray[countColumns].VolumePut = option.VolumePut;
                    TempResultArray[countColumns].OpenInterestPut = option.OpenInterestPut;
                }

                // After the loop countColumns+1 is the grid row of the last record, which closes
                // the final group. It is skipped for empty input, which returns an empty array and
                // two empty lists.
                if (ListColumnDE.Count > 0)
                {
                    countColumns = checked(countColumns + 1);
                    ListNextColumnFormatConditions.Add(countColumns);
                }

                return TempResultArray;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Merges data.CallOptions and data.PutOptions into TypeYahooOptions rows, each holding a
        /// call and a put with the same expiration and strike. Calls are copied first, one row each
        /// in their order. Puts are then walked once against a cursor cnt that only moves forward,
        /// passing call rows with an earlier date or a smaller strike. A put with no matching call
        /// gets a row of its own with empty call fields. Each element is cast to CBOEOption, and a
        /// failed cast or any other exception returns null.
        /// </summary>
        private object NewMasYahooOptionsData(ref YahooOptionsData data)
        {
            try
            {
                object result = null;
                // With no calls, maxcnt is -1 and mArray is empty. Each put then gets a row of
                // its own, as does every put left once cnt has passed the last row.
                int maxcnt = checked(data.CallOptions.Count() - 1);
                // Example: 2 calls give maxcnt 1 and a 2-element array.
                var mArray = new TypeYahooOptions[checked(maxcnt + 1)];
                int cnt = -1;
                foreach (var option in data.CallOptions)
                {
                    cnt = checked(cnt + 1);
                    // Most fields need the CBOEOption cast, but Change is read directly from the
                    // element type.
                    mArray[cnt].ExpirationDate = ((CBOEOption)option).ExpirationDate;
                    mArray[cnt].Strike = ((CBOEOption)option).Strike;
                    mArray[cnt].AskCall = ((CBOEOption)option).Ask;
                    mArray[cnt].BidCall = ((CBOEOption)option).Bid;
                    mArray[cnt].LastSalePriceCall = ((CBOEOption)option).LastSalePrice;
                    mArray[cnt].NameCall = ((CBOEOption)option).Name;
                    mArray[cnt].ChangeCall = option.Change;
                    mArray[cnt].OpenInterestCall = ((CBOEOption)option).OpenInterest;
                    mArray[cnt].VolumeCall = ((CBOEOption)option).Volume;
                }

                // cnt is the call row being compared; j is the row the next put is written to.
                // Both start at row 0.
                int j = 0;
                cnt = 0;
                foreach (var option in data.PutOptions)
                {
                    // The cnt <= maxcnt test comes first so that && skips reading mArray[cnt] past
                    // the end, which would throw and make the whole method return null.
                    if (cnt <= maxcnt && DateTime.Compare(mArray[cnt].ExpirationDate, ((CBOEOption)option).ExpirationDate) == 0)
                    {
                        if (Decimal.Compare(mArray[cnt].Strike, ((CBOEOption)option).Strike) == 0)
                        {
                            // Writes to row j while the test read row cnt. j equals cnt after this
                            // branch, after FindNICall's true branch and after the
                            // insert-and-advance branch, but is one ahead of cnt after the three
                            // branches that insert without moving cnt. Example: calls (D1,10),
                            // (D1,20) and puts (D1,10), (D1,20) fill rows 0 and 1 here, leaving
                            // cnt = j = 2.
                            mArray[j].AskPut = ((CBOEOption)option).Ask;
                            mArray[j].BidPut = ((CBOEOption)option).Bid;
                            mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                            mArray[j].NamePut = ((CBOEOption)option).Name;
                            mArray[j].ChangePut = option.Change;
                            mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                            mArray[j].VolumePut = ((CBOEOption)option).Volume;
                            cnt = checked(cnt + 1);
                            j = checked(j + 1);
                        }
                        else if (Decimal.Compare(mArray[cnt].Strike, ((CBOEOption)option).Strike) < 0)
                        {
                            cnt = checked(cnt + 1);
                            // FindNICall takes cnt by ref; when it returns true the put fields go
                            // into row cnt, which keeps its own expiration and strike.
                            if (FindNICall(ref mArray, ref cnt, ((CBOEOption)option).ExpirationDate, ((CBOEOption)option).Strike))
                            {
                                j = cnt;
                                mArray[j].AskPut = ((CBOEOption)option).Ask;
                                mArray[j].BidPut = ((CBOEOption)option).Bid;
                                mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                                mArray[j].NamePut = ((CBOEOption)option).Name;
                                mArray[j].ChangePut = option.Change;
                                mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                                mArray[j].VolumePut = ((CBOEOption)option).Volume;
                                cnt = checked(cnt + 1);
                                j = checked(j + 1);
                            }
                            else
                            {
                                // No call row matched: maxcnt grows by one and moveRecord, given
                                // cnt and the new maxcnt, supplies row cnt for a put-only row.
                                // ExpirationDate and Strike are set from the put because no call
                                // supplies them; cnt is not advanced here.
                                maxcnt = checked(maxcnt + 1);
                                moveRecord(ref mArray, ref cnt, maxcnt);
                                j = cnt;
                                mArray[j].AskPut = ((CBOEOption)option).Ask;
                                mArray[j].BidPut = ((CBOEOption)option).Bid;
                                mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                                mArray[j].NamePut = ((CBOEOption)option).Name;
                                mArray[j].ChangePut = option.Change;
                                mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                                mArray[j].VolumePut = ((CBOEOption)option).Volume;
                                mArray[j].ExpirationDate = ((CBOEOption)option).ExpirationDate;
                                mArray[j].Strike = ((CBOEOption)option).Strike;
                                j = checked(j + 1);
                            }
                        }
                        else
                        {
                            // The call at cnt has a larger strike than the put, so this put has no
                            // call with its date and strike; a put-only row is made at cnt and cnt
                            // then advances by one, unlike the other insert branches.
                            maxcnt = checked(maxcnt + 1);
                            moveRecord(ref mArray, ref cnt, maxcnt);
                            j = cnt;
                            mArray[j].AskPut = ((CBOEOption)option).Ask;
                            mArray[j].BidPut = ((CBOEOption)option).Bid;
                            mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                            mArray[j].NamePut = ((CBOEOption)option).Name;
                            mArray[j].ChangePut = option.Change;
                            mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                            mArray[j].VolumePut = ((CBOEOption)option).Volume;
                            mArray[j].ExpirationDate = ((CBOEOption)option).ExpirationDate;
                            mArray[j].Strike = ((CBOEOption)option).Strike;
                            cnt = checked(cnt + 1);
                            j = checked(j + 1);
                        }
                    }
                    else if (cnt <= maxcnt && DateTime.Compare(mArray[cnt].ExpirationDate, ((CBOEOption)option).ExpirationDate) < 0)
                    {
                        // The call row's date is earlier than the put's, so cnt moves past it and
                        // FindNICall searches further, with the same found and not-found handling
                        // as the smaller-strike case.
                        cnt = checked(cnt + 1);
                        if (FindNICall(ref mArray, ref cnt, ((CBOEOption)option).ExpirationDate, ((CBOEOption)option).Strike))
                        {
                            j = cnt;
                            mArray[j].AskPut = ((CBOEOption)option).Ask;
                            mArray[j].BidPut = ((CBOEOption)option).Bid;
                            mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                            mArray[j].NamePut = ((CBOEOption)option).Name;
                            mArray[j].ChangePut = option.Change;
                            mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                            mArray[j].VolumePut = ((CBOEOption)option).Volume;
                            cnt = checked(cnt + 1);
                            j = checked(j + 1);
                        }
                        else
                        {
                            maxcnt = checked(maxcnt + 1);
                            moveRecord(ref mArray, ref cnt, maxcnt);
                            j = cnt;
                            mArray[j].AskPut = ((CBOEOption)option).Ask;
                            mArray[j].BidPut = ((CBOEOption)option).Bid;
                            mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                            mArray[j].NamePut = ((CBOEOption)option).Name;
                            mArray[j].ChangePut = option.Change;
                            mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                            mArray[j].VolumePut = ((CBOEOption)option).Volume;
                            mArray[j].ExpirationDate = ((CBOEOption)option).ExpirationDate;
                            mArray[j].Strike = ((CBOEOption)option).Strike;
                            j = checked(j + 1);
                        }
                    }
                    else
                    {
                        // The put's expiration is earlier than the current row's, or cnt is past
                        // the last row, so a row is inserted at cnt. cnt does not move.
                        maxcnt = checked(maxcnt + 1);
                        moveRecord(ref mArray, ref cnt, maxcnt);
                        j = cnt;
                        mArray[j].AskPut = ((CBOEOption)option).Ask;
                        mArray[j].BidPut = ((CBOEOption)option).Bid;
                        mArray[j].LastSalePricePut = ((CBOEOption)option).LastSalePrice;
                        mArray[j].NamePut = ((CBOEOption)option).Name;
                        mArray[j].ChangePut = option.Change;
                        mArray[j].OpenInterestPut = ((CBOEOption)option).OpenInterest;
                        mArray[j].VolumePut = ((CBOEOption)option).Volume;
                        mArray[j].ExpirationDate = ((CBOEOption)option).ExpirationDate;
                        mArray[j].Strike = ((CBOEOption)option).Strike;
                        j = checked(j + 1);
                    }
                }
                // Returned as object; it must be cast back to TypeYahooOptions[] to be used.
                result = mArray;
                return result;
            }
            catch
            {
                return null;
            }
        }
    }
}
