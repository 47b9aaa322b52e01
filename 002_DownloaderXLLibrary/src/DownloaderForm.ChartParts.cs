/*
 * Formats and inspects Excel charts and worksheet data through Excel interop, much of it through
 * Visual Basic late binding on objects typed only as object. ChartTrendLine adds and styles a
 * trendline on one series. For one trendline type with a forward projection, it also widens the
 * value-axis limits the caller passes by reference and writes them back to the axis. fnDataRanges
 * maps the header labels of a block of columns on the active sheet to the row and column bounds of
 * each price field. The remaining methods set fonts, colours and chart-group options, or delete
 * series and titled charts. Every method except ChartTrendLine catches its own errors, shows the
 * message in a box and returns normally, so a failure leaves any earlier changes in place.
 */
using System;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Chooses the series by count: series 4 when there are at least four, series 3 when there
        /// are exactly three, otherwise series 1, with the null checks also falling back to series
        /// 1. The trendline type, Forward, Order and Period come from form fields. myMinScale and
        /// myMaxScale are read and overwritten, so the caller gets back the widened limits that
        /// were written to the axis.
        /// </summary>
        private void ChartTrendLine(ref Microsoft.Office.Interop.Excel.Chart AChart, ref int CountDeleteLineLegend, ref double myMinScale, ref double myMaxScale)
        {
            var ActiveChart = AChart;
            Microsoft.Office.Interop.Excel.Trendline newTrendline;
            // Passing Missing.Value to SeriesCollection returns the whole collection instead of
            // one series, and its Count is read late-bound and compared as an object.
            if (Operators.ConditionalCompareObjectGreaterEqual(NewLateBinding.LateGet(ActiveChart.SeriesCollection(RuntimeHelpers.GetObjectValue(System.Reflection.Missing.Value)), null, "Count", new object[] { }, null, null, null), 4, false))
            {
                if (ActiveChart.SeriesCollection(4) != null)
                {
                    newTrendline = (Microsoft.Office.Interop.Excel.Trendline)NewLateBinding.LateGet(NewLateBinding.LateGet(ActiveChart.SeriesCollection(4), null, "Trendlines", new object[] { }, null, null, null), null, "Add", new object[] { }, null, null, null);
                }
                else
                {
                    newTrendline = (Microsoft.Office.Interop.Excel.Trendline)NewLateBinding.LateGet(NewLateBinding.LateGet(ActiveChart.SeriesCollection(1), null, "Trendlines", new object[] { }, null, null, null), null, "Add", new object[] { }, null, null, null);
                }
            }
            else if (Operators.ConditionalCompareObjectGreaterEqual(NewLateBinding.LateGet(ActiveChart.SeriesCollection(RuntimeHelpers.GetObjectValue(System.Reflection.Missing.Value)), null, "Count", new object[] { }, null, null, null), 3, false))
            {
                if (ActiveChart.SeriesCollection(3) != null)
                {
                    newTrendline = (Microsoft.Office.Interop.Excel.Trendline)NewLateBinding.LateGet(NewLateBinding.LateGet(ActiveChart.SeriesCollection(3), null, "Trendlines", new object[] { }, null, null, null), null, "Add", new object[] { }, null, null, null);
                }
                else
                {
                    newTrendline = (Microsoft.Office.Interop.Excel.Trendline)NewLateBinding.LateGet(NewLateBinding.LateGet(ActiveChart.SeriesCollection(1), null, "Trendlines", new object[] { }, null, null, null), null, "Add", new object[] { }, null, null, null);
                }
            }
            else
            {
                // One or two series, or none, all land here and use the first series.
                newTrendline = (Microsoft.Office.Interop.Excel.Trendline)NewLateBinding.LateGet(NewLateBinding.LateGet(ActiveChart.SeriesCollection(1), null, "Trendlines", new object[] { }, null, null, null), null, "Add", new object[] { }, null, null, null);
            }
            var trendLine = newTrendline;
            // The field is cast straight to XlTrendlineType, so it must hold a member of that
            // enumeration; the value 3 also turns on the axis widening further down.
            trendLine.Type = (Microsoft.Office.Interop.Excel.XlTrendlineType)_typeTrendLyne;
            // Zero or negative values leave Excel's own defaults for Forward, Order and Period
            // untouched.
            if (_Forward > 0)
            {
                trendLine.Forward = _Forward;
            }
            if (_OrderTrendLine > 0)
            {
                trendLine.Order = _OrderTrendLine;
            }
            if (_PeriodMovAvg > 0)
            {
                trendLine.Period = _PeriodMovAvg;
            }
            var line = trendLine.Format.Line;
            line.ForeColor.RGB = Information.RGB(255, 0, 0);
            line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid;
            line.Weight = 1.25f;
            var argShadow = trendLine.Format.Shadow;
            argShadow.Type = Microsoft.Office.Core.MsoShadowType.msoShadow28;
            argShadow.Visible = Microsoft.Office.Core.MsoTriState.msoTrue;
            argShadow.Style = Microsoft.Office.Core.MsoShadowStyle.msoShadowStyleOuterShadow;
            argShadow.Blur = 4f;
            // The two offsets are almost equal, so the shadow falls diagonally down and to the
            // right, about 3 points from the line.
            argShadow.OffsetX = 2.1213148f;
            argShadow.OffsetY = 2.121326f;
            argShadow.RotateWithShape = Microsoft.Office.Core.MsoTriState.msoFalse;
            argShadow.ForeColor.RGB = Information.RGB(0, 0, 0);
            argShadow.Transparency = 0.59999996f;
            argShadow.Size = 100f;
            trendLine = null;
            // Runs only once the trendline and its formatting are in place; the caller's count is
            // passed through unchanged.
            ActiveChart_LegendDelete(ref AChart, CountDeleteLineLegend);
            ActiveChart = null;
            // Widening happens only for a positive Forward with type code 3. For example, Forward
            // 4 with limits 50 and 120 gives 40 and 144.
            if (_Forward > 0 & _typeTrendLyne == 3)
            {
                // Forward 6 widens by 40%, 5 by 30%, 4 by 20%, 3 by 15% and 2 by 5%. Forward 1 or
                // above 6 changes neither limit, but both are still written to the axis below.
                if (_Forward == 6)
                {
                    // A positive minimum shrinks toward zero and a negative one grows in size, so
                    // the lower limit always moves down. For example, 50 becomes 30 and -10
                    // becomes -14, while a minimum of exactly zero stays zero.
                    if (myMinScale > 0d)
                    {
                        myMinScale = myMinScale * 0.6;
                    }
                    else
                    {
                        myMinScale = myMinScale * 1.4;
                    }
                    // A positive maximum grows, and a negative one is scaled by 0.6, so -10
                    // becomes -6; both move the upper limit up, and zero stays zero.
                    if (myMaxScale > 0d)
                    {
                        myMaxScale = myMaxScale * 1.4;
                    }
                    else
                    {
                        myMaxScale = myMaxScale * 0.6;
                    }
                }
                else if (_Forward == 5)
                {
                    if (myMinScale > 0d)
                    {
                        myMinScale = myMinScale * 0.7;
                    }
                    else
                    {
                        myMinScale = myMinScale * 1.3;
                    }
                    if (myMaxScale > 0d)
                    {
                        myMaxScale = myMaxScale * 1.3;
                    }
                    else
                    {
                        myMaxScale = myMaxScale * 0.7;
                    }
                }
                else if (_Forward == 4)
                {
                    if (myMinScale > 0d)
                    {
                        myMinScale = myMinScale * 0.8;
                    }
                    else
                    {
                        myMinScale = myMinScale * 1.2;
                    }
                    if (myMaxScale > 0d)
                    {
                        myMaxScale = myMaxScale * 1.2;
                    }
                    else
                    {
                        myMaxScale = myMaxScale * 0.8;
                    }
                }
                else if (_Forward == 3)
                {
                    if (myMinScale > 0d)
                    {
                        myMinScale = myMinScale * 0.85;
                    }
                    else
                    {
                        myMinScale = myMinScale * 1.15;
                    }
                    if (myMaxScale > 0d)
                    {
                        myMaxScale = myMaxScale * 1.15;
                    }
                    else
                    {
                        myMaxScale = myMaxScale * 0.85;
                    }
                }
                else if (_Forward == 2)
                {
                    if (myMinScale > 0d)
                    {
                        myMinScale = myMinScale * 0.95;
                    }
                    else
                    {
                        myMinScale = myMinScale * 1.05;
                    }
                    if (myMaxScale > 0d)
                    {
                        myMaxScale = myMaxScale * 1.05;
                    }
                    else
                    {
                        myMaxScale = myMaxScale * 0.95;
                    }
                }

                // AChart is used here because the local alias was cleared above. The primary value
                // axis receives the adjusted limits late-bound, minimum first.
                object valueAxis = ((Microsoft.Office.Interop.Excel._Chart)AChart).Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary);
                NewLateBinding.LateSetComplex(valueAxis, null, "MinimumScale", new object[] { myMinScale }, null, null, false, true);
                NewLateBinding.LateSetComplex(valueAxis, null, "MaximumScale", new object[] { myMaxScale }, null, null, false, true);
                valueAxis = null;
            }
        }

        /// <summary>
        /// Applies one font colour to the text of the primary value and category axes, the chart
        /// title and the legend. Color is a Font.Color value such as Information.RGB(255, 0, 0); it
        /// is read but never changed, even though it is passed by reference.
        /// </summary>
        private void ColorAllStringToChart(ref Microsoft.Office.Interop.Excel.Chart AChart, ref int Color)
        {
            try
            {
                var ActiveChart = AChart;
                object Axe = ((Microsoft.Office.Interop.Excel._Chart)ActiveChart).Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary); // Axe Valeur (Y) Diagramme Principal
                object Fonte;
                // The display-unit label, such as a thousands caption, is coloured and also made
                // bold italic, but only when the axis shows one.
                if (Conversions.ToBoolean(NewLateBinding.LateGet(Axe, null, "HasDisplayUnitlabel", new object[] { }, null, null, null)))
                {
                    Fonte = NewLateBinding.LateGet(NewLateBinding.LateGet(Axe, null, "DisplayUnitLabel", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null);
                    NewLateBinding.LateSetComplex(Fonte, null, "Color", new object[] { Color }, null, null, false, true);
                    NewLateBinding.LateSetComplex(Fonte, null, "Italic", new object[] { true }, null, null, false, true);
                    NewLateBinding.LateSetComplex(Fonte, null, "Bold", new object[] { true }, null, null, false, true);
                    Fonte = null;
                }
                // AxisTitle is read only after HasTitle confirms that the axis has a title.
                if (Conversions.ToBoolean(NewLateBinding.LateGet(Axe, null, "HasTitle", new object[] { }, null, null, null)))
                {
                    NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(Axe, null, "AxisTitle", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null), null, "Color", new object[] { Color }, null, null, false, true);
                }
                // Tick labels are always coloured, whether or not a title exists.
                NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(Axe, null, "TickLabels", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null), null, "Color", new object[] { Color }, null, null, false, true);
                Axe = null;
                // The same title and tick-label colouring is repeated for the primary category
                // axis.
                object objAxe = ((Microsoft.Office.Interop.Excel._Chart)ActiveChart).Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary);
                if (Conversions.ToBoolean(NewLateBinding.LateGet(objAxe, null, "HasTitle", new object[] { }, null, null, null)))
                {
                    NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(objAxe, null, "AxisTitle", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null), null, "Color", new object[] { Color }, null, null, false, true);
                }
                NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(objAxe, null, "TickLabels", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null), null, "Color", new object[] { Color }, null, null, false, true);
                objAxe = null;
                if (ActiveChart.HasTitle)
                {
                    ActiveChart.ChartTitle.Font.Color = Color;
                }
                if (ActiveChart.HasLegend)
                {
                    Microsoft.Office.Interop.Excel.Legend legends = ActiveChart.Legend;
                    // The legend font is changed only when the legend has at least one entry. The
                    // lowercase "count" still resolves, because late-bound names are matched
                    // without regard to case.
                    if (Operators.ConditionalCompareObjectGreater(NewLateBinding.LateGet(legends.LegendEntries(RuntimeHelpers.GetObjectValue(System.Reflection.Missing.Value)), null, "count", new object[] { }, null, null, null), 0, false))
                    {
                        legends.Font.Color = Color;
                    }
                    legends = null;
                }
                ActiveChart = null;
            }
            catch (Exception ex)
            {
                // Unlike the other methods, this one uses the Critical icon. Any step that throws
                // skips all later colouring, while the earlier changes stay on the chart.
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.Critical, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Scans myDataFields adjacent columns, starting at the header cell addressed by
        /// myDataBeginning on the active sheet. It records {header row, last row, column} for each
        /// recognised header label. The result is an object array holding the ticker and nine such
        /// triples, or null if anything throws.
        /// </summary>
        private object fnDataRanges(string MyTicker, string myDataBeginning, int myDataFields)
        {
            object retVal = null;
            try
            {
                Microsoft.Office.Interop.Excel.Worksheet MyActiveSheet;
                int i;
                int myFirstRow = 0;
                int myLastRow = 0;
                int myCurrentColumn = 0;
                string myLabel = null;
                // Each triple starts as {0, 0, 0}, which is what the caller receives for a label
                // that never appears.
                int[] DateRange = new int[3];
                int[] TimeRange = new int[3];
                int[] OpenRange = new int[3];
                int[] HighRange = new int[3];
                int[] LowRange = new int[3];
                int[] CloseRange = new int[3];
                int[] VolumeRange = new int[3];
                int[] AdjCloseRange = new int[3];
                int[] DividendRange = new int[3];
                MyActiveSheet = (Microsoft.Office.Interop.Excel.Worksheet)MyExcelProperties.MyExcel.ActiveWorkbook.ActiveSheet;
                ((Microsoft.Office.Interop.Excel._Worksheet)MyActiveSheet).Activate();
                int loopTo = myDataFields;
                // Column i is the start column plus i - 1, so with a start of "B5" and 3 fields
                // the columns are 2, 3 and 4; zero or fewer fields skip the loop.
                for (i = 1; i <= loopTo; i++)
                {
                    myFirstRow = MyActiveSheet.Range[myDataBeginning, System.Reflection.Missing.Value].Row;
                    myLastRow = 0;
                    myCurrentColumn = MyActiveSheet.Range[myDataBeginning, System.Reflection.Missing.Value].Column + i - 1;
                    var argRange = MyActiveSheet.Range[myDataBeginning, System.Reflection.Missing.Value];
                    // End(xlDown) from the header finds the last filled row of the block. A result
                    // of 32000 or more, such as when only the header is filled and the jump
                    // reaches the sheet's last row, leaves myLastRow at 0 so the column is
                    // ignored.
                    if (Operators.ConditionalCompareObjectLess(NewLateBinding.LateGet(NewLateBinding.LateGet(MyActiveSheet.Cells[argRange.Row, argRange.Column + i - 1], null, "End", new object[] { Microsoft.Office.Interop.Excel.XlDirection.xlDown }, null, null, null), null, "Row", new object[] { }, null, null, null), 32000, false))
                    {
                        myLastRow = Conversions.ToInteger(NewLateBinding.LateGet(NewLateBinding.LateGet(MyActiveSheet.Cells[argRange.Row, argRange.Column + i - 1], null, "End", new object[] { Microsoft.Office.Interop.Excel.XlDirection.xlDown }, null, null, null), null, "Row", new object[] { }, null, null, null));
                    }
                    argRange = null;
                    // The header row itself is stored as the first row, so with data from B6 to
                    // B300 under a header in B5 the triple is {5, 300, 2}.
                    if (myLastRow > 0)
                    {
                        myLabel = Conversions.ToString(NewLateBinding.LateGet(MyActiveSheet.Cells[myFirstRow, myCurrentColumn], null, "Value", new object[] { }, null, null, null));
                        // Labels are compared exactly and case-sensitively, and both "Date" and
                        // "Updated" fill the date triple.
                        if (Operators.CompareString(myLabel, "Date", false) == 0 | Operators.CompareString(myLabel, "Updated", false) == 0)
                        {
                            DateRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "Time", false) == 0)
                        {
                            TimeRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "Open", false) == 0)
                        {
                            OpenRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "High", false) == 0)
                        {
                            HighRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "Low", false) == 0)
                        {
                            LowRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "Close", false) == 0)
                        {
                            CloseRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        // Volume, VolumeFrom and VolumeTo all write the same triple, so when
                        // several are present the right-most one wins; the same applies to any
                        // repeated label.
                        if (Operators.CompareString(myLabel, "Volume", false) == 0)
                        {
                            VolumeRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "VolumeFrom", false) == 0)
                        {
                            VolumeRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "VolumeTo", false) == 0)
                        {
                            VolumeRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "Adj.Close", false) == 0)
                        {
                            AdjCloseRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }

                        if (Operators.CompareString(myLabel, "Dividends", false) == 0)
                        {
                            DividendRange = new[] { myFirstRow, myLastRow, myCurrentColumn };
                        }
                    }
                }
                MyActiveSheet = null;
                // The order is ticker, Date, Open, High, Low, Close, Volume, Time, Adj.Close,
                // Dividends, so Time sits after Volume at index 7 and callers must index it that
                // way.
                retVal = new object[] { MyTicker, DateRange, OpenRange, HighRange, LowRange, CloseRange, VolumeRange, TimeRange, AdjCloseRange, DividendRange };
            }
            catch (Exception ex)
            {
                // On failure retVal is still null, which is what the caller receives.
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }

            return retVal;
        }

        /// <summary>
        /// Sets options on the first chart group only: drop lines off, high-low lines on, up/down
        /// bars per the flag, and the given gap width. The result is null in every path, so the
        /// effect is the change to the chart.
        /// </summary>
        private object ActiveChart_ChartGroups(ref Microsoft.Office.Interop.Excel.Chart AChart, int myGapWidth, bool MyHasUpDownBars)
        {
            object retVal = null;
            try
            {
                object ActiveChartGroups; // Groupes Du Diagramme Actif
                ActiveChartGroups = ((Microsoft.Office.Interop.Excel._Chart)AChart).ChartGroups(1);
                NewLateBinding.LateSetComplex(ActiveChartGroups, null, "HasDropLines", new object[] { false }, null, null, false, true);
                NewLateBinding.LateSetComplex(ActiveChartGroups, null, "HasHiLoLines", new object[] { true }, null, null, false, true);
                // Up/down bars are the only setting the caller can turn on or off; high-low lines
                // are always forced on.
                NewLateBinding.LateSetComplex(ActiveChartGroups, null, "HasUpDownBars", new object[] { MyHasUpDownBars }, null, null, false, true);
                NewLateBinding.LateSetComplex(ActiveChartGroups, null, "GapWidth", new object[] { myGapWidth }, null, null, false, true);
                ActiveChartGroups = null;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }

            return retVal;
        }

        /// <summary>
        /// Deletes every chart shape on the sheet whose title text equals myChartTitle exactly and
        /// case-sensitively. Charts without a title and shapes that are not charts stay, and the
        /// title argument is read but never changed.
        /// </summary>
        private void DeleteAllChartsToSheet(ref Microsoft.Office.Interop.Excel.Worksheet myWorksheet, ref string myChartTitle)
        {
            try
            {
                object objShape;
                var enumerator = myWorksheet.Shapes.GetEnumerator();
                try
                {
                    while (enumerator.MoveNext())
                    {
                        objShape = RuntimeHelpers.GetObjectValue(enumerator.Current);
                        // Only chart shapes are read as charts; pictures and buttons are passed over.
                        if (Conversions.ToBoolean(NewLateBinding.LateGet(objShape, null, "HasChart", new object[] { }, null, null, null)) && Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(objShape, null, "OLEFormat", new object[] { }, null, null, null), null, "Object", new object[] { }, null, null, null), null, "Chart", new object[] { }, null, null, null), null, "HasTitle", new object[] { }, null, null, null), true, false))
                        {
                            // The title text is read only after HasTitle is true, and every chart
                            // sharing the title is deleted, not just the first.
                            if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(objShape, null, "OLEFormat", new object[] { }, null, null, null), null, "Object", new object[] { }, null, null, null), null, "Chart", new object[] { }, null, null, null), null, "ChartTitle", new object[] { }, null, null, null), null, "Text", new object[] { }, null, null, null), myChartTitle, false))
                            {
                                NewLateBinding.LateCall(objShape, null, "Delete", new object[] { }, null, null, null, true);
                            }
                        }
                    }
                }
                finally
                {
                    // The shapes enumerator is disposed even when a late-bound call throws inside
                    // the loop.
                    if (enumerator is IDisposable)
                    {
                        ((IDisposable)enumerator).Dispose();
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Removes every series from the chart. A null chart is a no-op, and a chart with no series
        /// makes the loop run zero times.
        /// </summary>
        private void DeleteActiveChartSeriesCollection(ref Microsoft.Office.Interop.Excel.Chart AChart)
        {
            try
            {
                if (AChart != null)
                {
                    int i;
                    // The count is read once before any deletion, so the loop bound does not move
                    // while series are removed.
                    var loopTo = Conversions.ToInteger(NewLateBinding.LateGet(((Microsoft.Office.Interop.Excel._Chart)AChart).SeriesCollection(RuntimeHelpers.GetObjectValue(System.Reflection.Missing.Value)), null, "Count", new object[] { }, null, null, null));
                    // Deleting from the highest index down keeps the remaining indices valid. With
                    // three series it removes 3, then 2, then 1, whereas counting up would hit
                    // indices that no longer exist after the first deletions.
                    for (i = loopTo; i >= 1; i += -1)
                    {
                        NewLateBinding.LateCall(((Microsoft.Office.Interop.Excel._Chart)AChart).SeriesCollection(i), null, "Delete", new object[] { }, null, null, null, true);
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Resets the primary value axis tick-label font to plain Arial at MySize with automatic
        /// colour and background; the category axis is left alone. The result is always null.
        /// </summary>
        private object ActiveChart_Axes_TickLabels_Font(ref Microsoft.Office.Interop.Excel.Chart AChart, int MySize)
        {
            object retVal = null;
            try
            {
                object objFont = NewLateBinding.LateGet(NewLateBinding.LateGet(((Microsoft.Office.Interop.Excel._Chart)AChart).Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), null, "TickLabels", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null);
                NewLateBinding.LateSetComplex(objFont, null, "Name", new object[] { "Arial" }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Size", new object[] { MySize }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Strikethrough", new object[] { false }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Superscript", new object[] { false }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Subscript", new object[] { false }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "OutlineFont", new object[] { false }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Shadow", new object[] { false }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Underline", new object[] { Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleNone }, null, null, false, true);
                // Automatic colour hands the tick-label colour back to Excel, overriding any
                // colour set earlier by ColorAllStringToChart.
                NewLateBinding.LateSetComplex(objFont, null, "ColorIndex", new object[] { Microsoft.Office.Interop.Excel.Constants.xlAutomatic }, null, null, false, true);
                NewLateBinding.LateSetComplex(objFont, null, "Background", new object[] { Microsoft.Office.Interop.Excel.Constants.xlAutomatic }, null, null, false, true);
                objFont = null;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }

            return retVal;
        }

        /// <summary>
        /// Sets the chart title font to bold Arial at MySize with no effects and an automatic
        /// background, and always returns null. The font colour is not touched, so a colour set by
        /// ColorAllStringToChart stays in place.
        /// </summary>
        private object ActiveChart_ChartTitle_Font(ref Microsoft.Office.Interop.Excel.Chart AChart, int MySize)
        {
            object retVal = null;
            try
            {
                // ChartTitle is read without a HasTitle check, so a chart lacking a title ends in
                // the catch block with a message box.
                Microsoft.Office.Interop.Excel.Font myFont = AChart.ChartTitle.Font;
                myFont.Name = "Arial";
                myFont.FontStyle = "Bold";
                myFont.Size = MySize;
                myFont.Strikethrough = false;
                myFont.Superscript = false;
                myFont.Subscript = false;
                myFont.OutlineFont = false;
                myFont.Shadow = false;
                myFont.Underline = Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleNone;
                myFont.Background = Microsoft.Office.Interop.Excel.Constants.xlAutomatic;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                Interaction.MsgBox(e.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }

            return retVal;
        }
    }
}
