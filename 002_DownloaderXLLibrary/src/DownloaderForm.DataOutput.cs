/*
 * Writes a two-dimensional array into an Excel worksheet as a table and then styles it, using
 * late-bound COM calls on the shared Excel application. ViewDataToSheetExcel derives every address
 * from addressOutput and the array's size. It resets a slightly larger area with ClearRangeValue,
 * writes an optional title into addressOutput and writes the data into the block that starts one
 * row below it. It then applies number formats, header and banded row colours, borders, per-column
 * colours and conditional formatting, may call StockChart when DrawChart is set, and can fit
 * column widths. Form fields read along the way (ListNumberFormats, StyleTableExcel, DrawChart,
 * DrawChartType, currentTicker) must be set before the call, and any exception stops the work at
 * that step, shows its message in a box and makes the method return false.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : System.Windows.Forms.Form
    {
        #region Form Code
        /// <summary>
        /// Returns true only when every step below completes. The first row of MasData becomes the
        /// header row. Each of the three list parameters is optional: null skips the matching step,
        /// and AutoFit widens the table's columns at the end.
        /// </summary>
        private bool ViewDataToSheetExcel(ref string SheetName, ref object[,] MasData, ref string addressOutput, ref string strTitle, [Optional, DefaultParameterValue(null)] ref List<int> ListColumnVertical, [Optional, DefaultParameterValue(null)] ref List<int> ListColorVertical, [Optional, DefaultParameterValue(null)] ref List<int> ListColumnFormatChange, bool AutoFit = false)
        {
            // Stays false unless the try block runs to its end, so any failure is reported as
            // false.
            bool functionReturnValue = false;

            int Lign;
            int Col;
            string searchRange2;
            string searchRange4;
            string Currange;

            int j;
            int tmpIndex;
            int i;
            int rowsCount;
            string strRange;
            string formatrange;
            string clearRange;
            int tmpPosition;
            int styleColor;
            string tmpFormat;
            string formatAddress;
            string headerAddress;
            string rowAddress;

            int StyleTableBlue;
            int StyleTableYellow;
            int StyleTableGreen;

            long xlContinuous;
            long xlThin;
            long xlEdgeLeft;
            long xlEdgeTop;
            long xlEdgeBottom;
            long xlEdgeRight;
            long xlInsideVertical;
            long TableLineStyle;
            long TableLineWeight;
            long TableLineColorIndex;

            object TableBorder;

            string[] StyleTable;
            Microsoft.Office.Interop.Excel.Application MyExcel;
            object MyWorksheet;
            try
            {
                Lign = 0;
                Col = 0;
                // GetUpperBound plus one is the count for an array whose lower bound is zero, so
                // upper bounds 9 and 4 give Lign 10 and Col 5.
                Lign = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(MasData.GetUpperBound(0)) + 1;
                Col = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(MasData.GetUpperBound(1)) + 1;
                // This is the title cell; the table itself starts one row below it.
                Currange = addressOutput;
                searchRange2 = null;
                searchRange4 = null;
                j = 1;
                tmpIndex = 0;
                i = 1;
                tmpFormat = null;
                formatAddress = null;
                headerAddress = null;
                rowsCount = 0;
                rowAddress = null;
                // These are local copies of Excel constants passed by value through late binding:
                // continuous line style, thin weight, the five border indexes used below, and
                // -4105 as the automatic colour index for the title font and the borders.
                xlContinuous = 1;
                xlThin = 2;
                // These colour values are handed on as styleColor to FormatConditionsColorRange,
                // and only the one chosen by StyleTableExcel is used.
                StyleTableBlue = 8061142;
                StyleTableYellow = 15698432;
                StyleTableGreen = 2668287;
                xlEdgeLeft = 7;
                xlEdgeTop = 8;
                xlEdgeBottom = 9;
                xlEdgeRight = 10;
                xlInsideVertical = 11;
                TableLineStyle = xlContinuous;
                TableLineWeight = xlThin;
                TableLineColorIndex = -4105;
                clearRange = null;
                formatrange = null;
                // Every address below is computed against this application's Range and taken with
                // Address(false, false), which gives a relative string with no dollar signs or
                // sheet name, so it can be reapplied to MyWorksheet later. searchRange4 is the
                // cell one row under addressOutput: A1 gives A2.
                MyExcel = MyExcelProperties.MyExcel;
                // Номер первой строки для таблицы экспорта
                searchRange4 = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(NewLateBinding.LateGet(MyExcel.get_Range(addressOutput, System.Reflection.Missing.Value).Cells[2, 1], null,
                    "Address", new object[] { false, false }, null, null, null));
                // This is the full table block, running from searchRange4 across Lign rows and Col
                // columns. With A2, Lign 10 and Col 5 it is A2:E11.
                searchRange2 =
                    Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(searchRange4 + ":",
                    NewLateBinding.LateGet(MyExcel.get_Range(searchRange4, System.Reflection.Missing.Value).Cells[Lign, (object)Col], null, "Address", new object[] { false, false }, null, null, null)));
                // The same block is extended by four rows (A2:E15 in the example), so up to four
                // rows under the table are reset as well. ClearRangeValue runs on it before
                // anything is written.
                clearRange = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(searchRange4 + ":",
                    NewLateBinding.LateGet(MyExcel.get_Range(searchRange4, System.Reflection.Missing.Value).Cells[Lign + 4, (object)Col], null, "Address", new object[] { false, false }, null, null, null)));
                // Адрес диапазона для заголовка
                strRange = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(searchRange4 + ":",
                    NewLateBinding.LateGet(MyExcel.get_Range(searchRange4, System.Reflection.Missing.Value).Cells[1, (object)Col], null, "Address", new object[] { false, false }, null, null, null)));
                // Очистили диапазон или весь лист 
                ClearRangeValue(ref SheetName, ref clearRange);
                // Если есть "Закрытие" то найдем адрес колонки для выполнения условного форматирования (выделения цветом дня в ктором был максимум или минимум цены за период)
                // Определил в какой колонке находится "Закрытие"
                tmpPosition = ReturnIndexColumnClose(MasData);
                // tmpPosition is a zero-based column index from ReturnIndexColumnClose, where -1
                // means none, and adding one turns it into the 1-based Cells column. With index 3
                // and the example block, formatrange becomes D2:D11, with the header cell
                // included.
                if (tmpPosition > -1)
                {
                    // В неудалённой таблице определим адрес колонки "Закрытие"
                    formatrange = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(checked(Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(
                        (Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(
                            Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(MyExcel.get_Range(searchRange4, System.Reflection.Missing.Value).Cells[1, (object)(tmpPosition + 1)],
                            null, "Address", new object[] { false, false }, null, null, null),
                        ":")),
                        NewLateBinding.LateGet(MyExcel.get_Range(searchRange4, System.Reflection.Missing.Value).Cells[Lign, (object)(tmpPosition + 1)], null,
                        "Address", new object[] { false, false }, null, null, null))));
                }

                // The sheet is looked up by name, and an unknown name throws into the catch. The
                // clearing above has already happened by this point.
                MyWorksheet = MyExcel.Worksheets.get__Default(SheetName);
                // A null title leaves whatever is already in the addressOutput cell, because the
                // cleared block starts one row lower.
                if (strTitle != null)
                {
                    NewLateBinding.LateSetComplex(NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { Currange }, null, null, null), null, "Value", new object[] { strTitle },
                        null, null, false, true);
                    NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { Currange }, null, null, null),
                        null, "Font", new object[] { }, null, null, null), null, "ColorIndex", new object[] { TableLineColorIndex }, null,
                        null, false, true);
                }

                // A single assignment writes the whole array. searchRange2 is exactly Lign by Col,
                // matching the shape of MasData.
                NewLateBinding.LateSetComplex(NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { searchRange2 }, null, null, null), null, "Value",
                    new object[] { MasData }, null, null, false, true);

                // strRange is the first table row (A2:E2 in the example), so the array's first row
                // is set in bold as the header.
                NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { strRange }, null,
                    null, null), null, "Font", new object[] { }, null, null, null), null, "Bold", new object[] { true }, null, null,
                    false, true);

                // j and i re-read the block's row and column counts from Excel, and they equal
                // Lign and Col.
                j = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                    null, "Range", new object[] { searchRange2 }, null, null, null), null, "Rows", new object[] { }, null, null, null), null, "Count", new object[] { }, null, null,
                    null));
                i = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                    null, "Range", new object[] { searchRange2 }, null, null, null), null, "Columns", new object[] { }, null, null, null), null, "Count", new object[] { }, null, null,
                    null));

                rowsCount = j;

                // форматирование исключительно чисел
                foreach (object tmpvalue in ListNumberFormats)
                {
                    tmpFormat = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(tmpvalue);
                    // tmpIndex starts at 0 and counts the formats, so the n-th entry of
                    // ListNumberFormats goes to the n-th column.
                    tmpIndex += 1;
                    // Cells with a single index counts across the block's first row first, so
                    // index 3 of A2:E11 is C2.
                    object formatCell = NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                        null, "Range", new object[] { searchRange2 }, null, null, null), null, "Cells", new object[] { tmpIndex }, null, null, null);

                    // Resizing to j rows stretches that cell down the whole column: C2 becomes
                    // C2:C11, header row included.
                    formatCell = NewLateBinding.LateGet(formatCell, null, "Resize", new object[] { j }, null, null, null);
                    // Address(false, false) again yields a plain relative string, which is then
                    // looked up on MyWorksheet rather than on the application range.
                    formatAddress = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(NewLateBinding.LateGet(formatCell, null, "Address", new object[] { false, false }, null, null, null));

                    // Formats are set in list order, and a column with no list entry keeps the
                    // format it had after clearing.
                    NewLateBinding.LateSetComplex(NewLateBinding.LateGet(MyWorksheet,
                        null, "Range", new object[] { formatAddress }, null, null, null), null, "NumberFormat", new object[] { tmpFormat }, null, null, false, true);
                }

                //Строка заголовка
                object headerCells = Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                    null, "Range", new object[] { searchRange2 }, null, null, null), null, "Cells", new object[] { 1, 1 }, null, null, null);
                // The header row is built as a 1 by i block, which covers the same cells as
                // strRange.
                headerCells = Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(headerCells, null, "Resize", new object[] { 1, i }, null, null, null);
                headerAddress = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(headerCells, null, "Address", new object[] { false, false }, null, null, null));

                // Each style is an eight-entry list of colour indexes kept as strings, and only
                // entries 0 to 3 are used here: header font, header fill, even-row fill and
                // odd-row fill.
                switch (StyleTableExcel)
                {
                    case DownloaderXLManager.IndexTableStil.IndexTableStillGreen:
                        {
                            StyleTable = Strings.Split("2,50,2,35,7,6,36,1", ",");
                            styleColor = StyleTableGreen;
                            break;
                        }

                    case DownloaderXLManager.IndexTableStil.IndexTableStillBlue:
                        {
                            StyleTable = Strings.Split("2,23,2,19,7,6,24,1", ",");
                            styleColor = StyleTableBlue;
                            break;
                        }

                    // IndexTableStillYellow
                    case DownloaderXLManager.IndexTableStil.IndexTableStillYellow:
                        {
                            StyleTable = Strings.Split("2,16,2,36,14,6,27,1", ",");
                            styleColor = StyleTableYellow;
                            break;
                        }

                    // Any other value, including None, lands here. With None the block below is
                    // skipped, so these values go unused.
                    default:
                        {
                            StyleTable = Strings.Split("2,50,2,35,7,6,24,1", ",");
                            styleColor = StyleTableBlue;
                            break;
                        }
                }

                // None skips the header colours, borders, banding, per-column colours, right
                // alignment and conditional formatting together, while the number formats and bold
                // header are already set.
                if (StyleTableExcel != DownloaderXLManager.IndexTableStil.IndexTableStillNone)
                {
                    object headerRange = NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { headerAddress }, null, null, null);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(headerRange, null, "Font", new object[] { }, null, null, null), null, "ColorIndex", new object[] { StyleTable[0] }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(headerRange, null, "Interior", new object[] { }, null, null, null), null, "ColorIndex", new object[] { StyleTable[1] }, null, null, false, true);
                    // References are cleared after use here and below, leaving the COM wrappers to
                    // the garbage collector.
                    headerRange = null;

                    object tableRange = NewLateBinding.LateGet(MyWorksheet,
                        null, "Range", new object[] { searchRange2 }, null, null, null);

                    // The outer edges and the inside vertical lines get a thin, continuous,
                    // automatic-colour border. There is no inside horizontal border, so rows are
                    // told apart only by the banded fill.
                    TableBorder = NewLateBinding.LateGet(tableRange, null, "Borders", new object[] { xlEdgeLeft }, null, null, null);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "LineStyle", new object[] { TableLineStyle }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "Weight", new object[] { TableLineWeight }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "ColorIndex", new object[] { TableLineColorIndex }, null, null, false, true);
                    TableBorder = null;

                    TableBorder = NewLateBinding.LateGet(tableRange, null, "Borders", new object[] { xlEdgeTop }, null, null, null);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "LineStyle", new object[] { TableLineStyle }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "Weight", new object[] { TableLineWeight }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "ColorIndex", new object[] { TableLineColorIndex }, null, null, false, true);
                    TableBorder = null;

                    TableBorder = NewLateBinding.LateGet(tableRange, null, "Borders", new object[] { xlEdgeBottom }, null, null, null);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "LineStyle", new object[] { TableLineStyle }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "Weight", new object[] { TableLineWeight }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "ColorIndex", new object[] { TableLineColorIndex }, null, null, false, true);
                    TableBorder = null;

                    TableBorder = NewLateBinding.LateGet(tableRange, null, "Borders", new object[] { xlEdgeRight }, null, null, null);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "LineStyle", new object[] { TableLineStyle }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "Weight", new object[] { TableLineWeight }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "ColorIndex", new object[] { TableLineColorIndex }, null, null, false, true);
                    TableBorder = null;

                    TableBorder = NewLateBinding.LateGet(tableRange, null, "Borders", new object[] { xlInsideVertical }, null, null, null);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "LineStyle", new object[] { TableLineStyle }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "Weight", new object[] { TableLineWeight }, null, null, false, true);
                    Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(TableBorder, null, "ColorIndex", new object[] { TableLineColorIndex }, null, null, false, true);
                    TableBorder = null;
                    tableRange = null;

                    int loopTo1 = j;
                    // The loop starts at 2 to skip the header row. The even test below compares
                    // tmpIndex/2 with its integer part: 4 gives 2.0 and 2, so the row counts as
                    // even and gets StyleTable[2]; 5 gives 2.5 and 2, so it counts as odd and gets
                    // StyleTable[3].
                    for (tmpIndex = 2; tmpIndex <= loopTo1; tmpIndex++)
                    {
                        object rowCells = NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                            null, "Range", new object[] { searchRange2 }, null, null, null), null, "Cells", new object[] { tmpIndex, 1 }, null, null, null);
                        // The lower-case resize still resolves, because late-bound member lookup
                        // on the Excel object ignores case.
                        rowCells = Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(rowCells, null, "resize", new object[] { 1, i }, null, null, null);

                        // Each data row is the 1 by i strip at its row, so row 3 of A2:E11 is
                        // A4:E4.
                        rowAddress = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(rowCells, null, "Address", new object[] { false, false }, null, null, null));

                        object rowRange = NewLateBinding.LateGet(MyWorksheet,
                            null, "Range", new object[] { rowAddress }, null, null, null);

                        if (tmpIndex / 2d == Microsoft.VisualBasic.Conversion.Int(tmpIndex / 2d))
                        {
                            Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(rowRange,
                                null, "Interior", new object[] { }, null, null, null), null, "ColorIndex", new object[] { StyleTable[2] }, null, null, false,
                                true);
                        }
                        else
                        {
                            Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(rowRange,
                                null, "Interior", new object[] { }, null, null, null), null, "ColorIndex", new object[] { StyleTable[3] }, null, null, false, true);
                        }

                        rowRange = null;
                    }

                    if (ListColumnVertical != null)
                    {
                        // ListColorVertical is read in pairs, font colour then fill colour.
                        // tmpIndex starts at -1 and is bumped before each read, so the k-th listed
                        // column (counting from 0) uses entries 2k and 2k+1. The list must hold
                        // two entries per column; a list that is shorter or null throws into the
                        // catch.
                        tmpIndex = -1;
                        foreach (int tmpPosition2 in ListColumnVertical)
                        {
                            // Column indexes are zero-based, and Cells row 2 relative to
                            // searchRange4 skips the header. With column 2, A2 and Lign 10, the
                            // span is C3:C11, covering the data rows only.
                            object columnStart = Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                                null, "Range", new object[] { searchRange4 }, null, null, null), null, "Cells", new object[] { 2, tmpPosition2 + 1 }, null, null, null), null, "Address", new object[] { false, false }, null, null, null), ":");

                            string columnAddress = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(columnStart,
                                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                                null, "Range", new object[] { searchRange4 }, null, null, null), null, "Cells", new object[] { Lign, tmpPosition2 + 1 }, null, null, null), null, "Address", new object[] { false, false }, null, null, null)));

                            object columnRange = NewLateBinding.LateGet(MyWorksheet,
                                    null, "Range", new object[] { columnAddress }, null, null, null);

                            tmpIndex = checked(tmpIndex + 1);

                            Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(columnRange,
                                null, "Font", new object[] { }, null, null, null), null, "ColorIndex", new object[] { ListColorVertical[tmpIndex] }, null, null, false,
                                true);

                            tmpIndex = checked(tmpIndex + 1);

                            Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(columnRange,
                                null, "Interior", new object[] { }, null, null, null), null, "ColorIndex", new object[] { ListColorVertical[tmpIndex] }, null, null, false, true);

                            columnRange = null;
                        }
                    }

                    if (ListColumnFormatChange != null)
                    {
                        // Each listed column gets the same data-row span as above, is
                        // right-aligned and has its conditional formats removed.
                        foreach (var columnInt in ListColumnFormatChange)
                        {
                            object columnStart = Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                                null, "Range", new object[] { searchRange4 }, null, null, null), null, "Cells", new object[] { 2, columnInt + 1 }, null, null, null), null, "Address", new object[] { false, false }, null, null, null), ":");

                            string columnAddress = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Operators.ConcatenateObject(columnStart,
                                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                                null, "Range", new object[] { searchRange4 }, null, null, null), null, "Cells", new object[] { Lign, columnInt + 1 }, null, null, null), null, "Address", new object[] { false, false }, null, null, null)));

                            object columnRange = NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { columnAddress }, null, null, null);

                            NewLateBinding.LateSetComplex(columnRange, null, "HorizontalAlignment", new object[] { Microsoft.Office.Interop.Excel.Constants.xlRight }, null, null, false, true);
                            NewLateBinding.LateCall(NewLateBinding.LateGet(columnRange, null, "FormatConditions", new object[] { }, null, null, null), null, "Delete", new object[] { },
                                null, null, null, true);

                            columnRange = null;
                        }
                    }

                    // This call runs after the deletions above, so a column that is also in
                    // ListColumnFormatChange has its conditions removed before this call works on
                    // formatrange.
                    if (formatrange != null)
                    {
                        FormatConditionsColorRange(ref SheetName, ref formatrange, ref styleColor);
                    }
                }

                // rowsCount above one means there is at least one data row under the header.
                if (rowsCount > 1 && DrawChart)
                {
                    Microsoft.Office.Interop.Excel.Application MyExcel2 = MyExcelProperties.MyExcel;
                    // Screen updating is turned off while the chart is built and set back to the
                    // saved value afterwards.
                    bool tmpSave = MyExcel2.ScreenUpdating;
                    MyExcel2.ScreenUpdating = false;
                    // The chart gets only the block's top-left cell, A2 in the example, together
                    // with the column count Col.
                    string chartRange = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet,
                        null, "Range", new object[] { searchRange2 }, null, null, null), null, "Resize", new object[] { 1, 1 }, null, null, null), null, "Address", new object[] { false, false }, null, null, null));
                    // Both stay at 0, so every StockChart call below receives 0 and 0 for these
                    // two arguments.
                    double maxPrice = 0d;
                    double minPrice = 0d;
                    Microsoft.Office.Interop.Excel.Worksheet chartSheet = null;

                    // Each chart type maps to a mode string. The dividend line also adds "
                    // (Dividend)" to the ticker, and any other type falls back to the candlestick
                    // mode "OHLC".
                    switch (DrawChartType)
                    {
                        case DownloaderXLManager.TypeChartLine.CandlestickChart:
                            {
                                StockChart(currentTicker, chartRange, Col, "OHLC", checked((long)Math.Round(maxPrice)), checked((long)Math.Round(minPrice)), ref chartSheet);
                                break;
                            }

                        case DownloaderXLManager.TypeChartLine.BarChart:
                            {
                                StockChart(currentTicker, chartRange, Col, "HLC", checked((long)Math.Round(maxPrice)), checked((long)Math.Round(minPrice)), ref chartSheet);
                                break;
                            }

                        case DownloaderXLManager.TypeChartLine.LineChartOfClosePrices:
                            {
                                StockChart(currentTicker, chartRange, Col, "LineClose", checked((long)Math.Round(maxPrice)), checked((long)Math.Round(minPrice)), ref chartSheet);
                                break;
                            }

                        case DownloaderXLManager.TypeChartLine.LineChartOfDividendPrices:
                            {
                                StockChart(currentTicker + " (Dividend)", chartRange, Col, "LineDividend", checked((long)Math.Round(maxPrice)), checked((long)Math.Round(minPrice)), ref chartSheet);
                                break;
                            }

                        default:
                            {
                                StockChart(currentTicker, chartRange, Col, "OHLC", checked((long)Math.Round(maxPrice)), checked((long)Math.Round(minPrice)), ref chartSheet);
                                break;
                            }
                    }

                    // The value is restored through MyExcelProperties.MyExcel, which is the same
                    // object that was read into MyExcel2 above.
                    MyExcelProperties.MyExcel.ScreenUpdating = tmpSave;
                }

                if (AutoFit == true)
                {
                    // EntireColumn fits whole sheet columns, so text outside the table also counts
                    // toward the width, such as a title in addressOutput's column.
                    NewLateBinding.LateCall(NewLateBinding.LateGet(NewLateBinding.LateGet(MyWorksheet, null, "Range", new object[] { searchRange2 }, null, null,
                    null), null, "EntireColumn", new object[] { }, null, null, null), null, "AutoFit", new object[] { }, null, null, null, true);
                }

                // The worksheet and application references are dropped before success is reported.
                MyWorksheet = null;
                MyExcel = null;

                functionReturnValue = true;
            }
            catch (Exception ex)
            {
                // The project error state is set and cleared around the message box, as in
                // ViewErrorToSheetExcel. Nothing is rolled back, so the steps already done stay on
                // the sheet.
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

            return functionReturnValue;
        }
        #endregion
    }
}
