/*
 * Writes a two-dimensional grid to an Excel worksheet through late-bound COM calls and styles it
 * as an options table with date-group rows. It first derives every target address from
 * addressOutput and the grid size, clears the area, and writes the title and data. It then applies
 * the formats in ListNumberFormats column by column. Unless the table style is None, it colours
 * the header, draws borders, stripes rows, adds sign-based conditional formats and merges each
 * date-group row. It ends with an AutoFilter and column auto-fit and returns true; on any
 * exception it shows the message and returns false.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : Form
    {
        /// <summary>
        /// The list parameters hold 0-based grid indexes, which the body shifts by one into 1-based
        /// offsets from the data origin. ListNextColumnFormatConditions is read in step with
        /// ListColumnFormatDate: its k-th entry ends the group headed by the k-th date row.
        /// </summary>
        private bool ViewOptionClassicToSheetExcel(ref string SheetName, ref object[,] MasData, ref string addressOutput, ref string strTitle, [Optional, DefaultParameterValue(null)] ref List<int> ListColumnVertical, [Optional, DefaultParameterValue(null)] ref List<int> ListColumnFormatChange, [Optional, DefaultParameterValue(null)] ref List<int> ListColumnFormatDate, [Optional, DefaultParameterValue(null)] ref List<int> ListNextColumnFormatConditions)
        {
            var functionReturnValue = false;
            int rows, columns;
            string rangeFirstRow, rangeFilter, rangeWrite;
            int nbrow, nbcol, j;
            string numberFormat, formatAddress, rangeW, rangeStrikeColumn;
            string rangeClear, rangeHeader, rangeRow, rangeFirstColumn, rangeNinthColumn, rangeDate, rangeConditions;
            // Excel enumeration values kept as plain numbers so they can be passed through the
            // late-bound property setters below.
            long xlContinuous = 1L, xlMedium = -4138L, xlCenter = -4108L, xlBottom = -4107L, xlAutomatic = -4105L, xlEdgeLeft = 7L, xlEdgeTop = 8L, xlEdgeBottom = 9L, xlEdgeRight = 10L, xlInsideVertical = 11L;
            // The local functions read WSheet, so SheetRange cannot be used before the worksheet
            // is assigned further down.
            object WSheet = null;

            try
            {
                rows = 0;
                columns = 0;
                // Turns upper bounds into counts. For example, a grid indexed 0..20 by 0..14 gives
                // 21 rows and 15 columns. Checked arithmetic sends an overflow to the catch block,
                // which returns false.
                rows = checked(MasData.GetUpperBound(0) + 1);
                columns = checked(MasData.GetUpperBound(1) + 1);
                var SheetRangeExist = addressOutput;
                rangeWrite = null;
                rangeW = null;
                nbrow = 1;
                j = 0;
                nbcol = 1;
                numberFormat = null;
                formatAddress = null;
                rangeHeader = null;
                rangeRow = null;
                var MyExcel = MyExcelProperties.MyExcel;
                // Data starts one row below addressOutput, which keeps that cell free for the
                // title. For example, "A1" gives rangeW "A2". Address is read with both absolute
                // flags false, so no "$" signs appear.
                rangeW = CellAddress(MyExcel.Range[addressOutput], 2, 1);
                // With rangeW "A2", 21 rows and 15 columns this gives "A2:O22".
                rangeWrite = rangeW + ":" + CellAddress(MyExcel.Range[rangeW], rows, columns);
                // Clears four rows beyond the new data, for example "A2:O26", so rows left over
                // from an earlier, longer output are removed.
                rangeClear = rangeW + ":" + CellAddress(MyExcel.Range[rangeW], checked(rows + 4), columns);
                rangeFirstRow = rangeW + ":" + CellAddress(MyExcel.Range[rangeW], 1, columns);
                // Column 8 from the origin (H in the example), body rows only: "H3:H22". The
                // filter range below adds the header row: "H2:H22".
                rangeStrikeColumn = CellAddress(MyExcel.Range[rangeW], 2, 8) + ":" + CellAddress(MyExcel.Range[rangeW], rows, 8);
                rangeFilter = CellAddress(MyExcel.Range[rangeW], 1, 8) + ":" + CellAddress(MyExcel.Range[rangeW], rows, 8);
                rangeFirstColumn = CellAddress(MyExcel.Range[rangeW], 2, 1) + ":" + CellAddress(MyExcel.Range[rangeW], rows, 1);
                rangeNinthColumn = CellAddress(MyExcel.Range[rangeW], 2, 9) + ":" + CellAddress(MyExcel.Range[rangeW], rows, 9);

                // Clearing happens before anything is written, so the new values are not erased.
                ClearRangeValue(ref SheetName, ref rangeClear);

                // From here on SheetRange resolves addresses on this named sheet. The addresses
                // above were only computed, never written.
                WSheet = MyExcel.Worksheets[SheetName];

                // The title goes into the addressOutput cell itself, one row above the grid.
                if (strTitle != null)
                {
                    SetProperty(SheetRange(SheetRangeExist), "Value", strTitle);
                }

                // The whole array is written in one assignment. Its shape must match rangeWrite,
                // rows by columns.
                SetProperty(SheetRange(rangeWrite), "Value", MasData);

                var WRangeW = SheetRange(rangeFirstRow);
                SetProperty(Member(WRangeW, "Font"), "Bold", true);
                SetProperty(WRangeW, "HorizontalAlignment", xlCenter);
                SetProperty(WRangeW, "VerticalAlignment", xlCenter);
                WRangeW = null;

                // Row and column counts are read back from Excel. These counts drive the format
                // loop, the header and the stripes.
                nbrow = Conversions.ToInteger(Member(Member(SheetRange(rangeWrite), "Rows"), "Count"));
                nbcol = Conversions.ToInteger(Member(Member(SheetRange(rangeWrite), "Columns"), "Count"));

                // Formats are matched to columns by position: the j-th entry goes to the j-th
                // column, resized down all nbrow rows. The list must be built in the grid's column
                // order.
                foreach (object format in ListNumberFormats)
                {
                    numberFormat = Conversions.ToString(format);
                    j = checked(j + 1);
                    var WcellsResize = Member(Member(SheetRange(rangeWrite), "Cells", j), "Resize", nbrow);
                    formatAddress = Address(WcellsResize);
                    SetProperty(SheetRange(formatAddress), "NumberFormat", numberFormat);
                    WcellsResize = null;
                }

                // The first row of the grid across all nbcol columns, used as the table header.
                rangeHeader = Address(Member(Member(SheetRange(rangeWrite), "Cells", 1, 1), "Resize", 1, nbcol));

                // Default colour indexes for header fill, header font, stripes and side columns.
                // Any style value not matched below keeps these defaults. headerInterior,
                // headerFont, dateInterior and dateFont are not changed by the switch.
                int ln = 50, bar = 2, dateInterior = 6, dateFont = 0, stripe = 37, headerInterior = 15, headerFont = 0, form = 14;
                switch (StyleTableExcel)
                {
                    case DownloaderXLManager.IndexTableStil.IndexTableStillGreen:
                        {
                            // VERT
                            ln = 10;
                            bar = 2;
                            stripe = 35;
                            form = 50;
                            break;
                        }

                    case DownloaderXLManager.IndexTableStil.IndexTableStillBlue:
                        {
                            // BLEU
                            ln = 11;
                            bar = 2;
                            stripe = 37;
                            form = 14;
                            break;
                        }

                    case DownloaderXLManager.IndexTableStil.IndexTableStillYellow:
                        {
                            // JAUNE
                            ln = 53;
                            bar = 2;
                            stripe = 40;
                            form = 5;
                            break;
                        }
                }

                // None skips all colouring, borders, conditional formats and date-row merging.
                // Values, formats, the filter and auto-fit are still applied.
                if (StyleTableExcel != DownloaderXLManager.IndexTableStil.IndexTableStillNone)
                {
                    var WRangeW1 = SheetRange(rangeHeader);
                    SetProperty(Member(WRangeW1, "Font"), "ColorIndex", bar);
                    SetProperty(Member(WRangeW1, "Interior"), "ColorIndex", ln);
                    WRangeW1 = null;

                    var WrangeWR = SheetRange(rangeWrite);
                    // The same continuous, medium-weight, automatic-colour line goes on the four
                    // outer edges and on every inner vertical line. No inner horizontal lines are
                    // drawn.
                    foreach (long border in new long[] { xlEdgeLeft, xlEdgeTop, xlEdgeBottom, xlEdgeRight, xlInsideVertical })
                    {
                        var WBorder = Member(WrangeWR, "Borders", border);
                        SetProperty(WBorder, "LineStyle", xlContinuous);
                        SetProperty(WBorder, "Weight", xlMedium);
                        SetProperty(WBorder, "ColorIndex", xlAutomatic);
                        WBorder = null;
                    }
                    WrangeWR = null;

                    int loopTo = nbrow;
                    for (j = 2; j <= loopTo; j++)
                    {
                        rangeRow = Address(Member(Member(SheetRange(rangeWrite), "Cells", j, 1), "Resize", 1, nbcol));
                        // True for even j. Row 1 is the header, so data rows 2, 4, 6… are striped
                        // and odd rows keep their fill.
                        if (j / 2d == Conversion.Int(j / 2d))
                            SetProperty(Member(SheetRange(rangeRow), "Interior"), "ColorIndex", stripe);
                    }

                    if (ListColumnFormatChange != null)
                    {
                        foreach (int changeColumn in ListColumnFormatChange)
                        {
                            // changeColumn is 0-based, so +1 gives the origin offset. For example,
                            // 4 targets the fifth column from row 2 through the last row.
                            var rangeChange = CellAddress(SheetRange(rangeW), 2, checked(changeColumn + 1)) + ":" + CellAddress(SheetRange(rangeW), rows, checked(changeColumn + 1));
                            var WrangeChange = SheetRange(rangeChange);
                            SetProperty(WrangeChange, "HorizontalAlignment", Excel.Constants.xlRight);
                            // Existing conditions are deleted first. This makes the two added next
                            // take indexes 1 and 2, which the font settings rely on. A zero value
                            // matches neither condition.
                            NewLateBinding.LateCall(Member(WrangeChange, "FormatConditions"), null, "Delete", new object[0], null, null, null, true);
                            NewLateBinding.LateCall(Member(WrangeChange, "FormatConditions"), null, "Add", new object[] { Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "0" }, new string[] { "Type", "Operator", "Formula1" }, null, null, true);
                            SetProperty(Member(Member(WrangeChange, "FormatConditions", 1), "Font"), "ColorIndex", 10);
                            NewLateBinding.LateCall(Member(WrangeChange, "FormatConditions"), null, "Add", new object[] { Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlLess, "0" }, new string[] { "Type", "Operator", "Formula1" }, null, null, true);
                            SetProperty(Member(Member(WrangeChange, "FormatConditions", 2), "Font"), "ColorIndex", 3);
                            WrangeChange = null;
                        }
                    }

                    var WrangeWR1 = SheetRange(rangeStrikeColumn);
                    SetProperty(WrangeWR1, "HorizontalAlignment", xlCenter);
                    SetProperty(WrangeWR1, "VerticalAlignment", xlBottom);
                    SetProperty(WrangeWR1, "WrapText", false);
                    SetProperty(WrangeWR1, "Orientation", 0);
                    SetProperty(WrangeWR1, "ShrinkToFit", false);
                    SetProperty(WrangeWR1, "MergeCells", false);
                    SetProperty(Member(WrangeWR1, "Interior"), "ColorIndex", headerInterior);
                    SetProperty(Member(WrangeWR1, "Font"), "ColorIndex", headerFont);
                    WrangeWR1 = null;

                    var WrangeWR2 = SheetRange(rangeFirstColumn);
                    SetProperty(Member(WrangeWR2, "Interior"), "ColorIndex", form);
                    SetProperty(Member(WrangeWR2, "Font"), "ColorIndex", bar);
                    WrangeWR2 = null;

                    var WrangeWR3 = SheetRange(rangeNinthColumn);
                    SetProperty(Member(WrangeWR3, "Interior"), "ColorIndex", form);
                    SetProperty(Member(WrangeWR3, "Font"), "ColorIndex", bar);
                    WrangeWR3 = null;

                    // Indexes the entry of ListNextColumnFormatConditions that pairs with the
                    // current date row.
                    int CountColumnDate = 0;
                    if (ListColumnFormatDate != null)
                    {
                        foreach (int dateRow in ListColumnFormatDate)
                        {
                            // dateRow is a 1-based grid row, and Cells(dateRow + 1) from rangeW
                            // lands on it because Cells(1) is the header row. For example, dateRow
                            // 1 gives row 3 when rangeW is "A2". The whole row gets the date
                            // colours.
                            rangeDate = CellAddress(SheetRange(rangeW), checked(dateRow + 1), 1) + ":" + CellAddress(SheetRange(rangeW), checked(dateRow + 1), columns);
                            var WrangeDate = SheetRange(rangeDate);
                            SetProperty(Member(WrangeDate, "Interior"), "ColorIndex", dateInterior);
                            SetProperty(Member(WrangeDate, "Font"), "ColorIndex", dateFont);
                            WrangeDate = null;

                            // Columns 1 to 7 of the date row are merged into one cell with a date
                            // format. The two merges leave the eighth column separate.
                            rangeDate = CellAddress(SheetRange(rangeW), checked(dateRow + 1), 1) + ":" + CellAddress(SheetRange(rangeW), checked(dateRow + 1), 7);
                            var WrangeWR1_1 = SheetRange(rangeDate);
                            SetProperty(WrangeWR1_1, "HorizontalAlignment", xlCenter);
                            SetProperty(WrangeWR1_1, "VerticalAlignment", xlBottom);
                            SetProperty(WrangeWR1_1, "WrapText", false);
                            SetProperty(WrangeWR1_1, "Orientation", 0);
                            SetProperty(WrangeWR1_1, "ShrinkToFit", false);
                            SetProperty(WrangeWR1_1, "MergeCells", true);
                            SetProperty(WrangeWR1_1, "NumberFormat", "[$-F800]dddd, mmmm dd, yyyy");
                            WrangeWR1_1 = null;
                            // nombre d'enregistrement determine par les colonnes de ListNextColumnFormatConditions ou bien le total de liste de ListColumnFormatDate
                            if (ListNextColumnFormatConditions != null && CountColumnDate < ListNextColumnFormatConditions.Count)
                            {
                                // Covers column 4 from the row after the date header down to the
                                // group's end. For example, dateRow 1 with end marker 11 spans
                                // offsets 3 to 12, grid rows 2 to 11. Groups without a matching
                                // end entry are skipped.
                                rangeConditions = CellAddress(SheetRange(rangeW), checked(dateRow + 2), 4) + ":" + CellAddress(SheetRange(rangeW), checked(ListNextColumnFormatConditions[CountColumnDate] + 1), 4);
                                FormatConditionsColorRangeOptions(ref SheetName, ref rangeConditions);
                            }

                            // The second merge runs from column 9 to the last column, giving the
                            // put side its own date cell.
                            rangeDate = CellAddress(SheetRange(rangeW), checked(dateRow + 1), 9) + ":" + CellAddress(SheetRange(rangeW), checked(dateRow + 1), columns);
                            var WrangeWR1_2 = SheetRange(rangeDate);
                            SetProperty(WrangeWR1_2, "HorizontalAlignment", xlCenter);
                            SetProperty(WrangeWR1_2, "VerticalAlignment", xlBottom);
                            SetProperty(WrangeWR1_2, "WrapText", false);
                            SetProperty(WrangeWR1_2, "Orientation", 0);
                            SetProperty(WrangeWR1_2, "ShrinkToFit", false);
                            SetProperty(WrangeWR1_2, "MergeCells", true);
                            SetProperty(WrangeWR1_2, "NumberFormat", "[$-F800]dddd, mmmm dd, yyyy");
                            WrangeWR1_2 = null;
                            // nombre d'enregistrement determine par les colonnes de ListNextColumnFormatConditions ou bien le total de liste de ListColumnFormatDate
                            if (ListNextColumnFormatConditions != null && CountColumnDate < ListNextColumnFormatConditions.Count)
                            {
                                // The same row span as above, applied to column 12.
                                rangeConditions = CellAddress(SheetRange(rangeW), checked(dateRow + 2), 12) + ":" + CellAddress(SheetRange(rangeW), checked(ListNextColumnFormatConditions[CountColumnDate] + 1), 12);
                                FormatConditionsColorRangeOptions(ref SheetName, ref rangeConditions);
                            }

                            // Moves to the next group's end marker, keeping the two lists in step.
                            CountColumnDate = checked(CountColumnDate + 1);
                        }
                    }
                }

                // AutoFilter on the single eighth column, with the header row as the filter row.
                NewLateBinding.LateCall(SheetRange(rangeFilter), null, "AutoFilter", new object[0], null, null, null, true);
                NewLateBinding.LateCall(Member(SheetRange(rangeWrite), "EntireColumn"), null, "AutoFit", new object[0], null, null, null, true);

                // AutoFit sizes whole columns, title cell included. The title's column is then set
                // to the width that the ninth column received.
                double columnWidth = Conversions.ToDouble(Member(Member(SheetRange(SheetRangeExist), "Cells", 1, 9), "ColumnWidth"));
                SetProperty(SheetRange(SheetRangeExist), "ColumnWidth", columnWidth);
                WSheet = null;
                MyExcel = null;
                functionReturnValue = true;
            }

            catch (Exception e)
            {

                // Work already written stays on the sheet; only the false return signals the
                // failure.
                Interaction.MsgBox(e.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
            }

            return functionReturnValue;

            // Late-bound property get, or an indexed property when args are given (for example
            // Cells(row, column)).
            object Member(object target, string name, params object[] args)
            {
                return NewLateBinding.LateGet(target, null, name, args, null, null, null);
            }

            // Late-bound property set that takes a single value.
            void SetProperty(object target, string name, object value)
            {
                NewLateBinding.LateSetComplex(target, null, name, new object[] { value }, null, null, false, true);
            }

            // Resolves an address on the named worksheet, not the active sheet. It needs WSheet to
            // be set first.
            object SheetRange(string address)
            {
                return Member(WSheet, "Range", address);
            }

            string Address(object range)
            {
                return Conversions.ToString(Member(range, "Address", false, false));
            }

            // Address of the cell at the 1-based row and column offset from the top-left of range.
            // Offset 1,1 is the range's own first cell.
            string CellAddress(object range, int row, int column)
            {
                return Address(Member(range, "Cells", row, column));
            }
        }
    }
}
