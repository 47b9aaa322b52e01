/*
 * Draws an Excel stock chart for one ticker from data already on a worksheet and, when volume is
 * shown, a matching column chart placed directly under it. StockChart gets the row and column
 * bounds of each data field from fnDataRanges and builds R1C1 range formulas from them for the
 * chart series. It then hands styling to the form's ActiveChart_* helpers, ChartTrendLine and
 * ColorAllStringToChart. The upper-cased chart-type string picks one of three branches: HLC, OHLC,
 * or a single line series. All three then share the same title, fill, axis-scale, positioning and
 * trend-line steps. Form state (_ChartStyle, _PeriodMovAvg, _OrderTrendLine, _DateRange,
 * ShowVolume, WithChart, HeightChart, TitleChartSize, addressOutput) shapes the result, and an
 * exception anywhere ends in a message box instead of reaching the caller.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Excel = Microsoft.Office.Interop.Excel;
using Office = Microsoft.Office.Core;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// MyTicker goes into every title and into the name passed to fnDataRanges. myDataBeginning
        /// and myDataFields go to fnDataRanges, and myDataFields also picks the column whose
        /// position and width set the chart's left edge. DopLeft and DopTop are extra point offsets
        /// added to that position. myWorksheet is passed by reference; when it is null it is
        /// replaced with the active sheet, and the caller sees that replacement.
        /// </summary>
        private void StockChart(string MyTicker, string myDataBeginning, int myDataFields, string myChartType, long DopLeft, long DopTop, [Optional, DefaultParameterValue(null)]
      ref Excel.Worksheet myWorksheet)
        {
            // Every COM call, late-bound lookup and conversion below runs inside this try. A
            // failure at any step stops the rest, leaves any chart already added on the sheet, and
            // is only reported by the catch at the end; nothing is rethrown.
            try
            {
                // priceChart is filled in by AddNewChart. volumeChart is created only later, in
                // the volume block, and only when that block runs.
                Excel.Chart priceChart = null;
                Excel.Chart volumeChart = null;
                // Pair of brightness values set by the style switch: index 0 is used for the
                // chart-area fill and index 1 for the plot-area fill, on the price chart and again
                // on the volume chart.
                double[] dblColorChart = null;
                // These padded axis limits are applied to the value axis twice and are also passed
                // by reference to ChartTrendLine.
                double maXvalue = 0;
                double miNvalue = 0;
                int iDisplayUnit = 0;
                int myGapWidth;
                // Series numbers within the price chart whose values supply the axis maximum and
                // minimum; each branch sets them to match its series order.
                int maxSeries, minSeries;
                double maXhistoryPoints;
                // Colour values passed by reference to ActiveChart_PlotArea; colorPlotareaChart is
                // reused for the white-style colour.
                int colorPlotareaChart = 0;
                int colorChartareaChart = 0;
                string myTitleChart = null;
                // The volume chart's title; it is also the title handed to DeleteAllChartsToSheet
                // before a new volume chart is added.
                string myTitleChart1 = Conversions.ToString(Operators.AddObject(MyTicker, " (Volume)"));
                // Trend-line kind passed by reference to ChartTrendLine: 3 for HLC, 4 for OHLC and
                // 1 for the single-line types.
                int myTrendlineType = 0;
                var myColorIndexMsoChart = Office.MsoThemeColorIndex.msoThemeColorAccent1;
                var myColorIndexMsoPlotArea = Office.MsoThemeColorIndex.msoThemeColorBackground1;
                // Running maximum of the worksheet column numbers of the charted fields (and the
                // volume field). It is the column of the cell selected after each chart is
                // finished.
                int j = 0;
                // Number of numeric values in the minimum series; it later limits when a
                // moving-average trend line is drawn.
                int pointsCount;
                decimal dblExcelVersion;
                // Only the dark and light styles assign the brightness pair and chart theme colour
                // in this switch. The plot-area theme colour keeps its initial value here and is
                // used only for the volume chart's plot-area border.
                switch (_ChartStyle)
                {
                    case DownloaderXLManager.IndexChartStill.IndexStyleChartDark:
                        {
                            dblColorChart = new[] { -0.5, 0.8 };
                            myColorIndexMsoChart = Office.MsoThemeColorIndex.msoThemeColorText2;
                            break;
                        }

                    case DownloaderXLManager.IndexChartStill.IndexStyleChartLight:
                        {
                            dblColorChart = new[] { 0.4, 0.8 };
                            myColorIndexMsoChart = Office.MsoThemeColorIndex.msoThemeColorAccent1;
                            break;
                        }
                }

                pointsCount = 0;
                // The Excel version string is turned into a number so the branches below can test
                // it against 12 before clearing series.
                dblExcelVersion = AxdlLibrary.Utils.ToNumber(MyExcelProperties.MyExcel.Application.Version);
                // Upper-casing makes the later binary-mode comparisons match "ohlc", "Ohlc" and so
                // on alike.
                myChartType = Strings.UCase(myChartType);
                // The lookups below show the shape of the result. Index 0 holds title text. Each
                // index from 1 on holds a triple [first row, last row, column]. Index 1 gives the
                // category (X) range. Indexes 2 to 5 are the fields the single-line types call
                // Open, High, Low and Close, 6 is the volume field, and 9 is the field used for
                // the dividend type.
                object vntDataRanges = RuntimeHelpers.GetObjectValue(fnDataRanges(string.Concat(MyTicker, " (", myChartType, ")"), myDataBeginning, myDataFields));
                // A null sheet argument falls back to the active sheet of the active workbook.
                // Because the parameter is by reference, later calls and the caller work on that
                // sheet.
                if (myWorksheet is null)
                {
                    myWorksheet = (Excel.Worksheet)MyExcelProperties.MyExcel.ActiveWorkbook.ActiveSheet;
                }

                // This is the title passed to DeleteAllChartsToSheet. It defaults to index 0 of
                // the ranges, the line types replace it with "TICKER (Field)", and the dividend
                // type uses the bare ticker. A type that matches none of these keeps the index-0
                // text.
                string myChartTitle = Conversions.ToString(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 0 }, null));
                if (Operators.CompareString(myChartType, "HLC", false) == 0)
                    myChartTitle = Conversions.ToString(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 0 }, null));
                else if (Operators.CompareString(myChartType, "OHLC", false) == 0)
                    myChartTitle = Conversions.ToString(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 0 }, null));
                else if (Operators.CompareString(myChartType, "LINEOPEN", false) == 0 | Operators.CompareString(myChartType, "O", false) == 0)
                    myChartTitle = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " ("), "Open)"));
                // These checks are separate ifs, not else-ifs, so each line type is tested on its
                // own; only one can match after upper-casing.
                if (Operators.CompareString(myChartType, "LINEHIGH", false) == 0 | Operators.CompareString(myChartType, "H", false) == 0)
                    myChartTitle = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " ("), "High)"));
                if (Operators.CompareString(myChartType, "LINELOW", false) == 0 | Operators.CompareString(myChartType, "L", false) == 0)
                    myChartTitle = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " ("), "Low)"));
                if (Operators.CompareString(myChartType, "LINECLOSE", false) == 0 | Operators.CompareString(myChartType, "C", false) == 0)
                    myChartTitle = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " ("), "Close)"));
                if (Operators.CompareString(myChartType, "LINEDIVIDEND", false) == 0 | Operators.CompareString(myChartType, "P", false) == 0)
                    myChartTitle = Conversions.ToString(MyTicker);
                // Deletion runs with the title chosen above, before the new chart is added, so the
                // title logic must stay ahead of this call.
                DeleteAllChartsToSheet(ref myWorksheet, ref myChartTitle);
                {
                    // AddNewChart takes the sheet name by reference; whatever value comes back is
                    // written to the worksheet's Name before the new chart is used.
                    var withBlock = myWorksheet;
                    string argselNAME = withBlock.Name;
                    AddNewChart(ref argselNAME, ref priceChart, 4L);
                    withBlock.Name = argselNAME;
                }

                // Local handle to the Excel application, used for WorksheetFunction calls and
                // released at the end of the try.
                Excel.Application appExcel = MyExcelProperties.MyExcel;
                double left = 0, top = 0;
                double width = 0, volumeTop = 0, newLeft = 0, newWidth = 0, volumeHeight = 0;
                int idColumn = 0;
                int rowBeginAddress, rowEndAddress, idMonthOut;
                string seriesName;
                // HLC branch: builds three series from data indexes 3, 4 and 5 and sets the stock
                // HLC chart type.
                if (Operators.CompareString(myChartType, "HLC", false) == 0)
                {
                    // Kind 3 is handed to ChartTrendLine for HLC charts.
                    myTrendlineType = 3;
                    myTitleChart = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " ("), "HLC)"));
                    // On version 12 or later the new chart's existing series are removed through
                    // DeleteActiveChartSeriesCollection before the loop rebuilds them one by one.
                    if (Conversion.Val(dblExcelVersion) >= 12d)
                    {
                        DeleteActiveChartSeriesCollection(ref priceChart);
                    }

                    // i2 runs 1 to 3, and series i2 reads data index i2+2. Series 1, 2 and 3
                    // therefore take indexes 3, 4 and 5, which are High, Low and Close in the
                    // single-line mapping.
                    int i2 = 1;
                    do
                    {
                        // Check if we need another series and create it if we do.
                        if (Operators.ConditionalCompareObjectLess(NewLateBinding.LateGet(priceChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "Count", new object[] { }, null, null, null), i2, false))
                        {
                            // A series is added only while Count is below i2. This works whether
                            // the collection was cleared above or already held some series.
                            NewLateBinding.LateCall(priceChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "NewSeries", new object[] { }, null, null, null, true);
                        }

                        // rowEndAddress gets the first row of data field i2+2, and rowBeginAddress
                        // the first row of the category field. They become the start rows of the
                        // Values and XValues ranges respectively.
                        rowEndAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Conversions.ToInteger(Operators.AddObject(i2, 2)) }, null), new object[] { 0 }, null));
                        rowBeginAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null));
                        // The field's column number only raises j, so j ends up as the largest
                        // column used.
                        idMonthOut = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Conversions.ToInteger(Operators.AddObject(i2, 2)) }, null), new object[] { 2 }, null));
                        if (idMonthOut > j)
                            j = idMonthOut;
                        // If the category cell at the first row is not numeric (for example a text
                        // header in row 4), the X range starts one row lower, at row 5.
                        if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowBeginAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                            rowBeginAddress = Conversions.ToInteger(Operators.AddObject(rowBeginAddress, 1)); // increments row counter by 1;
                        // The same header check for the value column: a non-numeric first cell
                        // moves the Values start down by one row.
                        if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowEndAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Conversions.ToInteger(Operators.AddObject(i2, 2)) }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                            rowEndAddress = Conversions.ToInteger(Operators.AddObject(rowEndAddress, 1));
                        // The series name is read from the field's unadjusted first row, so when
                        // that row held a header, the header text becomes the series name.
                        seriesName = Conversions.ToString(NewLateBinding.LateGet(myWorksheet.Cells[RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Operators.AddObject(i2, 2) }, null), new object[] { 0 }, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Operators.AddObject(i2, 2) }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null));
                        {
                            var argobj = priceChart.SeriesCollection(i2);
                            // The range is built as an R1C1 formula from the adjusted start row,
                            // the category last row and the category column. For example, sheet
                            // "Data" with category [4, 260, 1] and a header in row 4 gives
                            // "='Data'!R5C1:R260C1".
                            NewLateBinding.LateSetComplex(argobj, null, "XValues", new object[] { Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowBeginAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)) }, null, null, false, true);
                            // The Values range uses the field's own last row, so with a field of
                            // [4, 260, 5] it reads "='Data'!R5C5:R260C5". If a field ends on a
                            // different row than the category field, the two ranges differ in
                            // length.
                            NewLateBinding.LateSetComplex(argobj, null, "Values", new object[] { checked(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowEndAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { i2 + 2 }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { i2 + 2 }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { i2 + 2 }, null), new object[] { 2 }, null))) }, null, null, false, true);
                            // Name each series.
                            NewLateBinding.LateSetComplex(argobj, null, "Name", new object[] { seriesName }, null, null, false, true);
                            // Dropping the local reference to the series object before the next
                            // pass.
                            argobj = null;
                        }

                        // Checked arithmetic makes the counter throw on overflow instead of
                        // wrapping; with a limit of 3 it only counts to 4.
                        i2 = checked(i2 + 1);
                    }
                    while (i2 <= 3);
                    // Format the chart.
                    priceChart.ChartType = Excel.XlChartType.xlStockHLC;
                    if (Operators.ConditionalCompareObjectLess(Operators.SubtractObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null)), 10, false))
                    {
                        myGapWidth = 400;
                    }
                    else if (Operators.ConditionalCompareObjectLess(Operators.SubtractObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null)), 100, false))
                    {
                        myGapWidth = 100;
                    }
                    else
                    {
                        myGapWidth = 0;
                    }

                    ActiveChart_ChartGroups(ref priceChart, 0, false);
                    // With series 1 to 3 built from indexes 3, 4 and 5, the axis maximum comes
                    // from series 1 and the minimum from series 2.
                    maxSeries = 1;
                    minSeries = 2;
                }
                else if (Operators.CompareString(myChartType, "OHLC", false) == 0)
                {
                    // Kind 4 is handed to ChartTrendLine for OHLC charts.
                    myTrendlineType = 4;
                    myTitleChart = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " ("), "OHLC)"));
                    // Same version-12 clearing of series as in the HLC branch, so the loop below
                    // starts from the cleared collection.
                    if (Conversion.Val(dblExcelVersion) >= 12d)
                    {
                        DeleteActiveChartSeriesCollection(ref priceChart);
                    }

                    int i2;
                    i2 = 1;
                    // i2 runs 1 to 4, and series i2 reads data index i2+1, so the four series take
                    // indexes 2 to 5 in Open, High, Low, Close order.
                    do
                    {
                        // Check if we need another series and create it if we do.
                        if (Operators.ConditionalCompareObjectLess(NewLateBinding.LateGet(priceChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "Count", new object[] { }, null, null, null), i2, false))
                        {
                            NewLateBinding.LateCall(priceChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "NewSeries", new object[] { }, null, null, null, true);
                        }

                        // The same row bookkeeping as the HLC loop, offset by one data index:
                        // rowEndAddress is the value field's first row and rowBeginAddress the
                        // category field's first row.
                        rowEndAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Conversions.ToInteger(Operators.AddObject(i2, 1)) }, null), new object[] { 0 }, null));
                        rowBeginAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null));
                        idMonthOut = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Conversions.ToInteger(Operators.AddObject(i2, 1)) }, null), new object[] { 2 }, null));
                        if (idMonthOut > j)
                            j = idMonthOut;
                        // Moves the category start one row down when its first cell is not
                        // numeric, just as in the HLC loop.
                        if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowBeginAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                            rowBeginAddress = Conversions.ToInteger(Operators.AddObject(rowBeginAddress, 1));
                        if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowEndAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Conversions.ToInteger(Operators.AddObject(i2, 1)) }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                            rowEndAddress = Conversions.ToInteger(Operators.AddObject(rowEndAddress, 1));
                        // The series name is the cell at the field's unadjusted first row and
                        // column.
                        seriesName = Conversions.ToString(NewLateBinding.LateGet(myWorksheet.Cells[RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Operators.AddObject(i2, 1) }, null), new object[] { 0 }, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { Operators.AddObject(i2, 1) }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null));
                        {
                            var argobj = priceChart.SeriesCollection(i2);
                            // XValues and Values are written as R1C1 formulas from the adjusted
                            // start rows and each field's own last row, as in the HLC loop.
                            NewLateBinding.LateSetComplex(argobj, null, "XValues", new object[] { Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowBeginAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)) }, null, null, false, true);
                            NewLateBinding.LateSetComplex(argobj, null, "Values", new object[] { checked(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowEndAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { i2 + 1 }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { i2 + 1 }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { i2 + 1 }, null), new object[] { 2 }, null))) }, null, null, false, true);
                            NewLateBinding.LateSetComplex(argobj, null, "Name", new object[] { seriesName }, null, null, false, true);
                            argobj = null;
                        }

                        i2 = checked(i2 + 1);
                    }
                    while (i2 <= 4);
                    priceChart.ChartType = Excel.XlChartType.xlStockOHLC;
                    // The gap width depends on how many rows the category field spans (last row
                    // minus first row). For example, 4 to 10 gives 6, so the width is 400; 4 to 50
                    // gives 46, so 100; 4 to 260 gives 256, so 0.
                    if (Operators.ConditionalCompareObjectLess(Operators.SubtractObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null)), 10, false))
                    {
                        myGapWidth = 400;
                    }
                    else if (Operators.ConditionalCompareObjectLess(Operators.SubtractObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null)), 100, false))
                    {
                        myGapWidth = 100;
                    }
                    else
                    {
                        myGapWidth = 0;
                    }

                    // The computed gap width is passed to ActiveChart_ChartGroups here together
                    // with a true flag.
                    ActiveChart_ChartGroups(ref priceChart, myGapWidth, true);
                    // Series 2 (index 3, High) supplies the maximum and series 3 (index 4, Low)
                    // the minimum.
                    maxSeries = 2;
                    minSeries = 3;
                }
                else
                {
                    // Single-line branch. Each accepted type or its one-letter form picks the data
                    // index and the display title. A type matching none of them leaves idColumn at
                    // 0 and myTitleChart null.
                    if (Operators.CompareString(myChartType, "LINEOPEN", false) == 0 | Operators.CompareString(myChartType, "O", false) == 0)
                    {
                        idColumn = 2;
                        myTitleChart = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " (Open"), ")"));
                    }

                    if (Operators.CompareString(myChartType, "LINEHIGH", false) == 0 | Operators.CompareString(myChartType, "H", false) == 0)
                    {
                        idColumn = 3;
                        myTitleChart = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " (High"), ")"));
                    }

                    if (Operators.CompareString(myChartType, "LINELOW", false) == 0 | Operators.CompareString(myChartType, "L", false) == 0)
                    {
                        idColumn = 4;
                        myTitleChart = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " (Low"), ")"));
                    }

                    if (Operators.CompareString(myChartType, "LINECLOSE", false) == 0 | Operators.CompareString(myChartType, "C", false) == 0)
                    {
                        idColumn = 5;
                        myTitleChart = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(MyTicker, " (Close"), ")"));
                    }

                    if (Operators.CompareString(myChartType, "LINEDIVIDEND", false) == 0 | Operators.CompareString(myChartType, "P", false) == 0)
                    {
                        // The dividend type uses data index 9, and its chart title is just the
                        // ticker.
                        idColumn = 9;
                        myTitleChart = Conversions.ToString(MyTicker);
                    }

                    // Kind 1 is handed to ChartTrendLine for single-line charts.
                    myTrendlineType = 1;
                    if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null))))
                    {
                        rowBeginAddress = Conversions.ToInteger(Operators.AddObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null), 1));
                    }
                    else
                    {
                        rowBeginAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null));
                    }

                    // The value field's first row and the category field's first row are read
                    // here. They are then adjusted below by the same header checks as in the
                    // loops.
                    rowEndAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 0 }, null));
                    rowBeginAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null));
                    // The line field's column raises j if it lies further right than any column
                    // used so far.
                    idMonthOut = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null));
                    if (idMonthOut > j)
                        j = idMonthOut;
                    // A non-numeric first category cell pushes the X range start down one row.
                    if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowBeginAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                        rowBeginAddress = checked(rowBeginAddress + 1);
                    // A non-numeric first value cell pushes the Values start down one row.
                    if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowEndAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                        rowEndAddress = checked(rowEndAddress + 1);
                    // The name comes from the unadjusted first cell of the field, which is the
                    // header when one was skipped.
                    seriesName = Conversions.ToString(NewLateBinding.LateGet(myWorksheet.Cells[RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 0 }, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null));
                    // The cells are read before the series are cleared. Series 1 is then created
                    // below if the collection is empty.
                    if (Conversion.Val(dblExcelVersion) >= 12d)
                    {
                        DeleteActiveChartSeriesCollection(ref priceChart);
                    }

                    if (Operators.ConditionalCompareObjectLess(NewLateBinding.LateGet(priceChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "Count", new object[] { }, null, null, null), 1, false))
                    {
                        NewLateBinding.LateCall(priceChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "NewSeries", new object[] { }, null, null, null, true);
                    }

                    // A single series is set up, with ranges built as in the multi-series loops.
                    object argobj1 = priceChart.SeriesCollection(1);
                    NewLateBinding.LateSetComplex(argobj1, null, "XValues", new object[] { Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowBeginAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)) }, null, null, false, true);
                    NewLateBinding.LateSetComplex(argobj1, null, "Values", new object[] { Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowEndAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null)) }, null, null, false, true);
                    NewLateBinding.LateSetComplex(argobj1, null, "Name", new object[] { seriesName }, null, null, false, true);
                    argobj1 = null;

                    // Format the chart.
                    priceChart.ChartType = Excel.XlChartType.xlLine;
                    if (Operators.ConditionalCompareObjectLess(Operators.SubtractObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null)), 10, false))
                    {
                        myGapWidth = 400;
                    }
                    else if (Operators.ConditionalCompareObjectLess(Operators.SubtractObject(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null)), 100, false))
                    {
                        myGapWidth = 100;
                    }
                    else
                    {
                        myGapWidth = 0;
                    }

                    // One series only, so it supplies both the maximum and the minimum.
                    maxSeries = 1;
                    minSeries = 1;
                }

                {
                    // Shared price-chart formatting: the display title chosen by the branch, a
                    // legend, and solid fills for the chart area and plot area using the style's
                    // theme colour and brightness pair.
                    var withBlock = priceChart;
                    withBlock.HasTitle = true;
                    withBlock.ChartTitle.Text = myTitleChart;
                    withBlock.HasLegend = true;
                    {
                        // The chart area uses brightness index 0, so the dark style gives -0.5 and
                        // the light style 0.4.
                        var withBlock1 = withBlock.ChartArea.Format.Fill;
                        {
                            var withBlock2 = withBlock1.ForeColor;
                            withBlock2.ObjectThemeColor = myColorIndexMsoChart;
                            withBlock2.TintAndShade = 0f;
                            withBlock2.Brightness = (float)dblColorChart[0];
                        }

                        withBlock1.Transparency = 0f;
                        withBlock1.Solid();
                    }
                    {
                        // The plot area is made visible and filled with brightness index 1, which
                        // is 0.8 in both styles.
                        var withBlock3 = withBlock.PlotArea.Format.Fill;
                        withBlock3.Visible = Office.MsoTriState.msoTrue;
                        {
                            var withBlock4 = withBlock3.ForeColor;
                            withBlock4.ObjectThemeColor = myColorIndexMsoChart;
                            withBlock4.TintAndShade = 0f;
                            withBlock4.Brightness = (float)dblColorChart[1];
                        }

                        withBlock3.Transparency = 0f;
                        withBlock3.Solid();
                    }
                }

                // Count returns how many numeric values the minimum series holds; the double is
                // rounded and converted under checked arithmetic. The result is compared with the
                // moving-average period before a trend line is added.
                pointsCount = checked((int)Math.Round(appExcel.Application.WorksheetFunction.Count(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(priceChart.SeriesCollection(minSeries), null, "Values", new object[] { }, null, null, null)))));
                // The minimum is pushed 5% away from the data in either sign. For example, 40
                // becomes 38 and -10 becomes -10.5, and zero stays zero.
                miNvalue = appExcel.Application.WorksheetFunction.Min(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(priceChart.SeriesCollection(minSeries), null, "Values", new object[] { }, null, null, null)));
                if (miNvalue > 0d)
                    miNvalue *= 0.95;
                else
                    miNvalue *= 1.05;
                // The maximum gets the same padding upward. For example, 120 becomes 126 and -5
                // becomes -4.75, so the highest point never touches the plot edge.
                maXvalue = appExcel.Application.WorksheetFunction.Max(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(priceChart.SeriesCollection(maxSeries), null, "Values", new object[] { }, null, null, null)));
                if (maXvalue > 0d)
                    maXvalue *= 1.05;
                else
                    maXvalue *= 0.95;
                // Format the axes.
                {
                    // The primary value axis gets the padded limits, automatic units and crossing,
                    // normal order, no display unit, and hairline major gridlines only.
                    var withBlock = priceChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary);
                    NewLateBinding.LateSetComplex(withBlock, null, "MinimumScale", new object[] { miNvalue }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "MaximumScale", new object[] { maXvalue }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "MinorUnitIsAuto", new object[] { true }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "MajorUnitIsAuto", new object[] { true }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "Crosses", new object[] { Excel.Constants.xlAutomatic }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "ReversePlotOrder", new object[] { false }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "DisplayUnit", new object[] { Excel.Constants.xlNone }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "HasMajorGridlines", new object[] { true }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "HasMinorGridlines", new object[] { false }, null, null, false, true);
                    {
                        var withBlock1 = NewLateBinding.LateGet(NewLateBinding.LateGet(withBlock, null, "MajorGridlines", new object[] { }, null, null, null), null, "Border", new object[] { }, null, null, null);
                        NewLateBinding.LateSetComplex(withBlock1, null, "Weight", new object[] { Excel.XlBorderWeight.xlHairline }, null, null, false, true);
                        NewLateBinding.LateSetComplex(withBlock1, null, "LineStyle", new object[] { Excel.XlLineStyle.xlContinuous }, null, null, false, true);
                    }
                }

                // The axis helper is called with true for the price chart and false for the volume
                // chart; tick labels are set to size 8 in both.
                ActiveChart_Axes(ref priceChart, true);
                ActiveChart_Axes_TickLabels_Font(ref priceChart, 8);
                // Format the legend.
                priceChart.Legend.Position = Excel.XlLegendPosition.xlLegendPositionTop;
                // Both colours are reset to zero before they go by reference to
                // ActiveChart_PlotArea, because the helper may write them back.
                colorChartareaChart = 0;
                colorPlotareaChart = 0;
                ActiveChart_PlotArea(ref priceChart, ref colorChartareaChart, ref colorPlotareaChart);
                // Only the single-line types get the line colour and shadow below. HLC and OHLC
                // series keep the look from the stock chart type.
                if (Operators.CompareString(myChartType, "LINEOPEN", false) == 0 | Operators.CompareString(myChartType, "O", false) == 0
                    | Operators.CompareString(myChartType, "LINEHIGH", false) == 0 | Operators.CompareString(myChartType, "H", false) == 0
                    | Operators.CompareString(myChartType, "LINELOW", false) == 0 | Operators.CompareString(myChartType, "L", false) == 0
                    | Operators.CompareString(myChartType, "LINECLOSE", false) == 0 | Operators.CompareString(myChartType, "C", false) == 0
                    | Operators.CompareString(myChartType, "LINEDIVIDEND", false) == 0 | Operators.CompareString(myChartType, "P", false) == 0)
                {
                    // Format the line color, pattern, and weight.
                    object argobj = priceChart.SeriesCollection(1);
                    {
                        // The line of series 1 is made visible in theme Text2 at brightness -0.25,
                        // with no tint and no transparency.
                        var withBlock = NewLateBinding.LateGet(NewLateBinding.LateGet(argobj, null, "Format", new object[] { }, null, null, null), null, "Line", new object[] { }, null, null, null);
                        {
                            NewLateBinding.LateSetComplex(withBlock, null, "Visible", new object[] { true }, null, null, false, true);
                            {
                                var withBlock1 = NewLateBinding.LateGet(withBlock, null, "ForeColor", new object[] { }, null, null, null);
                                NewLateBinding.LateSetComplex(withBlock1, null, "ObjectThemeColor", new object[] { Office.MsoThemeColorIndex.msoThemeColorText2 }, null, null, false, true);
                                NewLateBinding.LateSetComplex(withBlock1, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
                                NewLateBinding.LateSetComplex(withBlock1, null, "Brightness", new object[] { -0.25d }, null, null, false, true);
                            }

                            NewLateBinding.LateSetComplex(withBlock, null, "Transparency", new object[] { 0 }, null, null, false, true);
                        }
                    }

                    {
                        // A preset shadow type is applied to the same series.
                        var withBlock = NewLateBinding.LateGet(NewLateBinding.LateGet(argobj, null, "Format", new object[] { }, null, null, null), null, "Shadow", new object[] { }, null, null, null);
                        NewLateBinding.LateSetComplex(withBlock, null, "Type", new object[] { Office.MsoShadowType.msoShadow21 }, null, null, false, true);
                    }

                    argobj = null;
                }

                // The title font comes from TitleChartSize, and the title is then pinned 18 points
                // from the left at the top, with auto-scaled font.
                ActiveChart_ChartTitle_Font(ref priceChart, TitleChartSize);
                {
                    var withBlock = priceChart.ChartTitle;
                    withBlock.Left = 18.0d;
                    withBlock.Top = 0.0d;
                    withBlock.AutoScaleFont = true;
                }

                // Legend formatting is left to ActiveChart_Legend after the legend was moved to
                // the top above.
                ActiveChart_Legend(ref priceChart);

                // When a volume field exists, its column can raise j even if the volume chart is
                // not drawn, which moves the final selection to that column.
                if (NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 6 }, null) != null)
                {
                    int volumeColumn = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 6 }, null), new object[] { 2 }, null));
                    if (volumeColumn > j)
                        j = volumeColumn;
                }

                // The new chart's name is passed to ShapeName.
                ShapeName(priceChart.Name);
                Conversions.ToInteger(NewLateBinding.LateGet(priceChart.Parent, null, "index", new object[] { }, null, null, null));
                // Moving up one row puts the chart's top level with the row just above the last
                // processed field's start row. For example, a start row of 5 gives row 4, while
                // row 1 stays 1.
                if (rowEndAddress > 1)
                    rowEndAddress = checked(rowEndAddress - 1);
                top = 0d;
                volumeTop = 0d;
                int myColmn = 1;
                {
                    var withBlock = myWorksheet;
                    // The chart's horizontal position depends on the column of addressOutput. Left
                    // is the left edge of column myDataFields + that column, and width is the
                    // width of column myDataFields. For example, addressOutput in column 1 with 6
                    // fields reads column 7's left and column 6's width.
                    myColmn = withBlock.Range[addressOutput].Column;
                    top = Conversions.ToDouble(NewLateBinding.LateGet(withBlock.Cells[rowEndAddress, 1], null, "Top", new object[] { }, null, null, null));
                    left = Conversions.ToDouble(NewLateBinding.LateGet(withBlock.Cells[1, checked(myDataFields + myColmn)], null, "Left", new object[] { }, null, null, null));
                    width = Conversions.ToDouble(NewLateBinding.LateGet(withBlock.Cells[1, myDataFields], null, "Width", new object[] { }, null, null, null));
                }

                // For the white style, RGB(255, 255, 255) packs to 255 + 255·256 + 255·65536 =
                // 16777215, and that colour is passed to ColorAllStringToChart.
                if (_ChartStyle == DownloaderXLManager.IndexChartStill.IndexStyleChartWhite)
                {
                    colorPlotareaChart = Information.RGB(255, 255, 255);
                    ColorAllStringToChart(ref priceChart, ref colorPlotareaChart);
                }

                {
                    // The chart's Parent is its chart object on the sheet. Top is the row top plus
                    // DopTop, Left is left + width + DopLeft, and the size comes from WithChart
                    // and HeightChart.
                    var argobj = priceChart.Parent;
                    NewLateBinding.LateSetComplex(argobj, null, "Top", new object[] { top + DopTop }, null, null, false, true);
                    NewLateBinding.LateSetComplex(argobj, null, "Left", new object[] { left + width + DopLeft }, null, null, false, true);
                    NewLateBinding.LateSetComplex(argobj, null, "Width", new object[] { WithChart }, null, null, false, true);
                    NewLateBinding.LateSetComplex(argobj, null, "Height", new object[] { HeightChart }, null, null, false, true);
                    // The volume chart will start exactly at the price chart's bottom edge, so it
                    // sits directly below.
                    volumeTop = Conversions.ToDouble(Operators.AddObject(NewLateBinding.LateGet(argobj, null, "Top", new object[] { }, null, null, null), NewLateBinding.LateGet(argobj, null, "Height", new object[] { }, null, null, null)));
                    // The volume chart gets about 57% of the price chart's height, truncated. For
                    // example, a height of 300 gives Int(600 / 3.5) = Int(171.43) = 171.
                    volumeHeight = Conversions.ToDouble(Conversion.Int(Operators.DivideObject(Operators.MultiplyObject(NewLateBinding.LateGet(argobj, null, "Height", new object[] { }, null, null, null), 2), 3.5d)));
                    newLeft = Conversions.ToDouble(NewLateBinding.LateGet(argobj, null, "Left", new object[] { }, null, null, null));
                    newWidth = Conversions.ToDouble(NewLateBinding.LateGet(argobj, null, "Width", new object[] { }, null, null, null));
                    // The chart moves with its cells but is not resized with them.
                    NewLateBinding.LateSetComplex(argobj, null, "Placement", new object[] { Excel.XlPlacement.xlMove }, null, null, false, true);
                    argobj = null;
                }

                // Refresh the chart.
                {
                    // The same padded limits are written again after the chart object has been
                    // moved and resized.
                    var withBlock = priceChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary);
                    NewLateBinding.LateSetComplex(withBlock, null, "MinimumScale", new object[] { miNvalue }, null, null, false, true);
                    NewLateBinding.LateSetComplex(withBlock, null, "MaximumScale", new object[] { maXvalue }, null, null, false, true);
                }

                // The trend line is skipped only when _OrderTrendLine is 1, _PeriodMovAvg is -1
                // and _DateRange converts to 1 all at once. The non-short-circuit & evaluates all
                // three conditions every time.
                if (!(_OrderTrendLine == 1 & _PeriodMovAvg == -1 & -Convert.ToInt32(_DateRange) == -1))
                {
                    if (_PeriodMovAvg > 0)
                    {
                        // A positive moving-average period draws the trend line only when it is
                        // below the point count. For example, a period of 50 with 30 points draws
                        // nothing, while a period of 20 with 30 points draws it.
                        if (_PeriodMovAvg < pointsCount)
                            ChartTrendLine(ref priceChart, ref myTrendlineType, ref miNvalue, ref maXvalue);
                    }
                    else
                        ChartTrendLine(ref priceChart, ref myTrendlineType, ref miNvalue, ref maXvalue);
                }
                {
                    // Refresh and deselect come after all series, scale and trend-line changes, so
                    // the chart shows its final state.
                    var withBlock = priceChart;
                    withBlock.Refresh();
                    withBlock.Deselect();
                }

                // Excel's selection moves to the cell at rowEndAddress in column j, the rightmost
                // charted column.
                NewLateBinding.LateCall(myWorksheet.Cells[rowEndAddress, j], null, "Select", new object[] { }, null, null, null, true);

                // volume
                if (ShowVolume && NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 6 }, null) != null)
                {
                    // Volume chart, drawn only when ShowVolume is on and data index 6 exists. Any
                    // earlier chart titled "TICKER (Volume)" is first passed to
                    // DeleteAllChartsToSheet.
                    idColumn = 6;
                    DeleteAllChartsToSheet(ref myWorksheet, ref myTitleChart1);
                    // The chart is built only when the volume field's first row, last row and
                    // column are all greater than zero. Otherwise the deletion above is the only
                    // effect.
                    if (Conversions.ToBoolean(Operators.AndObject(Operators.AndObject(Operators.CompareObjectGreater(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 0 }, null), 0, false), Operators.CompareObjectGreater(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 1 }, null), 0, false)), Operators.CompareObjectGreater(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null), 0, false))))
                    {
                        {
                            var withBlock = myWorksheet;
                            string argselNAME1 = withBlock.Name;
                            // A second chart is added the same way as the price chart, again
                            // writing the possibly changed sheet name back.
                            AddNewChart(ref argselNAME1, ref volumeChart, 51L);
                            withBlock.Name = argselNAME1;
                        }

                        // Clears the new volume chart's series on version 12 or later, then
                        // creates series 1 if the collection is empty.
                        if (Conversion.Val(dblExcelVersion) >= 12d)
                        {
                            DeleteActiveChartSeriesCollection(ref volumeChart);
                        }

                        if (Operators.ConditionalCompareObjectLess(NewLateBinding.LateGet(volumeChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "Count", new object[] { }, null, null, null), 1, false))
                        {
                            NewLateBinding.LateCall(volumeChart.SeriesCollection(RuntimeHelpers.GetObjectValue(Missing.Value)), null, "NewSeries", new object[] { }, null, null, null, true);
                        }

                        // Same row bookkeeping as the line branch for data index 6: start rows are
                        // read, each is moved down one when its first cell is not numeric, and the
                        // header cell supplies the name.
                        rowEndAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 0 }, null));
                        rowBeginAddress = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 0 }, null));
                        idMonthOut = Conversions.ToInteger(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null));
                        if (idMonthOut > j)
                            j = idMonthOut;
                        if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowBeginAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                            rowBeginAddress = checked(rowBeginAddress + 1);
                        if (!Versioned.IsNumeric(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(myWorksheet.Cells[rowEndAddress, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null))))
                            rowEndAddress = checked(rowEndAddress + 1);
                        seriesName = Conversions.ToString(NewLateBinding.LateGet(myWorksheet.Cells[RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 0 }, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null))], null, "Value", new object[] { }, null, null, null));

                        // The only volume series takes the category range as X values and the
                        // volume field's own rows as Values.
                        object volumeSeries = volumeChart.SeriesCollection(1);
                        NewLateBinding.LateSetComplex(volumeSeries, null, "XValues", new object[] { Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowBeginAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { 1 }, null), new object[] { 2 }, null)) }, null, null, false, true);
                        NewLateBinding.LateSetComplex(volumeSeries, null, "Values", new object[] { Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(string.Concat("='", myWorksheet.Name, "'!R", Conversions.ToString(rowEndAddress), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null)), ":R"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 1 }, null)), "C"), NewLateBinding.LateIndexGet(NewLateBinding.LateIndexGet(vntDataRanges, new object[] { idColumn }, null), new object[] { 2 }, null)) }, null, null, false, true);
                        NewLateBinding.LateSetComplex(volumeSeries, null, "Name", new object[] { seriesName }, null, null, false, true);
                        volumeSeries = null;

                        {
                            // The chart area uses the same theme colour and brightness index 0 as
                            // the price chart, so the two charts match.
                            var withBlock = volumeChart.ChartArea.Format.Fill;
                            {
                                var withBlock1 = withBlock.ForeColor;
                                withBlock1.ObjectThemeColor = myColorIndexMsoChart;
                                withBlock1.TintAndShade = 0f;
                                withBlock1.Brightness = (float)dblColorChart[0];
                            }

                            withBlock.Transparency = 0f;
                            withBlock.Solid();
                        }

                        {
                            // The plot area uses brightness index 1, plus a single solid border in
                            // the plot-area theme colour at brightness -0.5.
                            var plotArea = volumeChart.PlotArea;
                            var withBlock = plotArea.Format.Fill;
                            withBlock.Visible = Office.MsoTriState.msoTrue;
                            withBlock.ForeColor.ObjectThemeColor = myColorIndexMsoChart;
                            withBlock.ForeColor.TintAndShade = 0f;
                            withBlock.ForeColor.Brightness = (float)dblColorChart[1];
                            withBlock.Transparency = 0f;
                            withBlock.Solid();
                            var withBlock1 = plotArea.Format.Line;
                            withBlock1.Visible = Office.MsoTriState.msoTrue;
                            withBlock1.ForeColor.ObjectThemeColor = myColorIndexMsoPlotArea;
                            withBlock1.ForeColor.TintAndShade = 0f;
                            withBlock1.ForeColor.Brightness = -0.5f;
                            withBlock1.Transparency = 0f;
                            plotArea.Format.Line.Style = Office.MsoLineStyle.msoLineSingle;
                        }

                        {
                            // The volume columns get a solid orange fill, RGB(255, 153, 0), with
                            // no transparency.
                            var withBlock = NewLateBinding.LateGet(volumeChart.SeriesCollection(1), null, "Format", new object[] { }, null, null, null);
                            {
                                var withBlock1 = NewLateBinding.LateGet(withBlock, null, "Fill", new object[] { }, null, null, null);
                                NewLateBinding.LateSetComplex(withBlock1, null, "Visible", new object[] { true }, null, null, false, true);
                                {
                                    var withBlock2 = NewLateBinding.LateGet(withBlock1, null, "ForeColor", new object[] { }, null, null, null);
                                    NewLateBinding.LateSetComplex(withBlock2, null, "RGB", new object[] { Information.RGB(255, 153, 0) }, null, null, false, true);
                                }

                                NewLateBinding.LateSetComplex(withBlock1, null, "Transparency", new object[] { 0 }, null, null, false, true);
                                NewLateBinding.LateCall(withBlock1, null, "Solid", new object[] { }, null, null, null, true);
                            }

                            // An outer black shadow at 60% transparency, blur 3 and size 100.
                            // Offsets of about 1.414 points on both axes put it 2 points away
                            // diagonally.
                            var withBlock3 = NewLateBinding.LateGet(withBlock, null, "Shadow", new object[] { }, null, null, null);
                            NewLateBinding.LateSetComplex(withBlock3, null, "Type", new object[] { Office.MsoShadowType.msoShadow21 }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "Visible", new object[] { true }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "Style", new object[] { Office.MsoShadowStyle.msoShadowStyleOuterShadow }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "Blur", new object[] { 3 }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "OffsetX", new object[] { 1.4142135624d }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "OffsetY", new object[] { 1.4142135624d }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "RotateWithShape", new object[] { false }, null, null, false, true);
                            NewLateBinding.LateSetComplex(NewLateBinding.LateGet(withBlock3, null, "ForeColor", new object[] { }, null, null, null), null, "RGB", new object[] { Information.RGB(0, 0, 0) }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "Transparency", new object[] { 0.6d }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock3, null, "Size", new object[] { 100 }, null, null, false, true);
                        }

                        // The chart becomes clustered columns with gap width 40 passed to
                        // ActiveChart_ChartGroups. It has a title and no legend.
                        volumeChart.ChartType = Excel.XlChartType.xlColumnClustered;
                        ActiveChart_ChartGroups(ref volumeChart, 40, false);
                        maxSeries = 1;
                        minSeries = 2;
                        // Format the chart.
                        {
                            var withBlock = volumeChart;
                            withBlock.HasTitle = true;
                            withBlock.ChartTitle.Text = myTitleChart1;
                            withBlock.HasLegend = false;
                        }

                        // The largest volume value picks the axis display unit and so keeps tick
                        // labels short.
                        maXhistoryPoints = appExcel.Application.WorksheetFunction.Max(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(volumeChart.SeriesCollection(1), null, "Values", new object[] { }, null, null, null)));
                        // The first threshold exceeded picks the unit code. For example, a maximum
                        // of 2,500,000 fails the 10^12 test but passes 10^6, so the code is -6. A
                        // maximum of 80 passes none, so the unit is xlNone.
                        if (maXhistoryPoints / Math.Pow(10, 12) > 1d)
                            iDisplayUnit = -10;
                        else if (maXhistoryPoints / Math.Pow(10, 6) > 1d)
                            iDisplayUnit = -6;
                        else if (maXhistoryPoints / Math.Pow(10, 3) > 1d)
                            iDisplayUnit = -3;
                        else if (maXhistoryPoints / Math.Pow(10, 2) > 1d)
                            iDisplayUnit = -2;
                        else
                            iDisplayUnit = (int)Excel.Constants.xlNone;
                        // Format the axes.
                        {
                            var withBlock = volumeChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary);
                            // Tick-label font auto-scaling is turned off, and the axis gets
                            // automatic units and crossing, normal order, linear scale and the
                            // chosen display unit.
                            NewLateBinding.LateSetComplex(NewLateBinding.LateGet(withBlock, null, "TickLabels", new object[] { }, null, null, null), null, "AutoScaleFont", new object[] { false }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "MinorUnitIsAuto", new object[] { true }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "MajorUnitIsAuto", new object[] { true }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "Crosses", new object[] { Excel.Constants.xlAutomatic }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "ReversePlotOrder", new object[] { false }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "ScaleType", new object[] { Excel.XlTrendlineType.xlLinear }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "DisplayUnit", new object[] { iDisplayUnit }, null, null, false, true);
                            // A display-unit label exists only when a unit other than none is set.
                            // It is moved to half the axis height, so a height of 150 puts it at
                            // 75.
                            if (iDisplayUnit != (int)Excel.Constants.xlNone)
                            {
                                int displayUnitLabelTop = Conversions.ToInteger(Operators.DivideObject(NewLateBinding.LateGet(withBlock, null, "Height", new object[] { }, null, null, null), 2));
                                object displayUnitLabelObjLate = NewLateBinding.LateGet(withBlock, null, "DisplayUnitLabel", new object[] { }, null, null, null); NewLateBinding.LateSetComplex(displayUnitLabelObjLate, null, "Top", new object[] { displayUnitLabelTop }, null, null, false, true);
                            }

                            // Same hairline major gridlines and no minor gridlines as the price
                            // chart's value axis.
                            NewLateBinding.LateSetComplex(withBlock, null, "HasMajorGridlines", new object[] { true }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "HasMinorGridlines", new object[] { false }, null, null, false, true);
                            {
                                var withBlock1 = NewLateBinding.LateGet(NewLateBinding.LateGet(withBlock, null, "MajorGridlines", new object[] { }, null, null, null), null, "Border", new object[] { }, null, null, null);
                                NewLateBinding.LateSetComplex(withBlock1, null, "Weight", new object[] { Excel.XlBorderWeight.xlHairline }, null, null, false, true);
                                NewLateBinding.LateSetComplex(withBlock1, null, "LineStyle", new object[] { Excel.XlLineStyle.xlContinuous }, null, null, false, true);
                            }
                        }

                        // Axis helper with false and size-8 tick labels. The plot-area helper then
                        // gets 10 for both colour arguments.
                        ActiveChart_Axes(ref volumeChart, false);
                        ActiveChart_Axes_TickLabels_Font(ref volumeChart, 8);
                        colorPlotareaChart = 10;
                        colorChartareaChart = 10;
                        ActiveChart_PlotArea(ref volumeChart, ref colorPlotareaChart, ref colorChartareaChart);
                        // Format the title.
                        {
                            var withBlock = volumeChart.ChartTitle;
                            // The title sits 28 points from the left at the top, with auto-scaling
                            // off, before the title font size is applied.
                            withBlock.Left = 28.0d;
                            withBlock.Top = 0.0d;
                            withBlock.AutoScaleFont = false;
                        }

                        ActiveChart_ChartTitle_Font(ref volumeChart, TitleChartSize);
                        // The white style again passes RGB white, 16777215, to
                        // ColorAllStringToChart, now for the volume chart.
                        if (_ChartStyle == DownloaderXLManager.IndexChartStill.IndexStyleChartWhite)
                        {
                            colorChartareaChart = Information.RGB(255, 255, 255);
                            ColorAllStringToChart(ref volumeChart, ref colorChartareaChart);
                        }

                        {
                            // The volume chart takes the left and width read from the price chart
                            // and the top and height computed after it was placed, so the two line
                            // up vertically. It also moves with cells.
                            var withBlock = volumeChart.Parent;
                            NewLateBinding.LateSetComplex(withBlock, null, "Top", new object[] { volumeTop }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "Left", new object[] { newLeft }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "Width", new object[] { newWidth }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "Height", new object[] { volumeHeight }, null, null, false, true);
                            NewLateBinding.LateSetComplex(withBlock, null, "Placement", new object[] { Excel.XlPlacement.xlMove }, null, null, false, true);
                        }

                        // Refresh the chart.
                        {
                            // The volume chart is refreshed and deselected once all its formatting
                            // is done.
                            var withBlock = volumeChart;
                            withBlock.Refresh();
                            withBlock.Deselect();
                        }

                        // The selection goes to the volume field's adjusted start row in column j.
                        // This row is not lowered by one as it was before the price chart was
                        // placed.
                        NewLateBinding.LateCall(myWorksheet.Cells[rowEndAddress, j], null, "Select", new object[] { }, null, null, null, true);
                    }
                }

                // Releases the local application reference once both charts are finished.
                appExcel = null;
            }

            catch (Exception exc)
            {
                // Any exception from the steps above is shown only as its message, in an OK-only
                // box titled "DownloaderXL Package", and the method then returns normally.
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
            }
        }
    }
}
