/*
 * Formats Excel charts, starts the macro writer, cancels downloads and adds conditional formatting
 * for DownloaderForm. Each chart helper takes the chart by ref and changes one part of it (legend
 * entries, legend style, axes or plot area) through Excel interop, much of it late-bound via
 * NewLateBinding. The three macro methods copy the same ten form settings into a new
 * VBAMacrosSheet and pass the sheet and ticker names on to it. Cancel aborts the loader call
 * chosen by WebRequest, then sets stopProcess and closes the form. The chart, name and formatting
 * helpers catch exceptions, show the message and return normally.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using AboutLibrary;
using AxdlLibrary;
using static DownloaderXLLibrary.DownloaderXLManager;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using Office = Microsoft.Office.Core;
using Excel = Microsoft.Office.Interop.Excel;
using Application = Microsoft.Office.Interop.Excel.Application;
using System.Windows.Forms;

namespace DownloaderXLLibrary
{
	public partial class DownloaderForm : System.Windows.Forms.Form
	{

		// this function for Transposed Excel Chart
		private object ActiveChart_LegendDelete(ref Excel.Chart AChart, int CountDeleteLineLegend)
		{
			// Never assigned, so this method always returns null; the same holds for the other
			// chart helpers below.
			object result = default;
			try
			{

				Excel.Legend myLegend = AChart.Legend;

				// Zero or a negative count leaves the legend untouched.
				if (CountDeleteLineLegend > 0)
				{
					// Entries are removed only when the legend has more than CountDeleteLineLegend
					// of them; the entry count is read late-bound.
					if (Operators.ConditionalCompareObjectGreater(NewLateBinding.LateGet(myLegend.LegendEntries(), null, "Count", new object[] { }, null, null, null), CountDeleteLineLegend, false))
					{
						// The threshold only decides whether deletion happens; the loop removes
						// entries Count - 1 down to 1, so only the last entry remains. With 5
						// entries and a count of 2, entries 4, 3, 2 and 1 are deleted and entry 5
						// stays. Walking downward keeps the indexes of entries not yet deleted
						// valid.
						for (int i = Conversions.ToInteger(Operators.SubtractObject(NewLateBinding.LateGet(myLegend.LegendEntries(), null, "Count", new object[] { }, null, null, null), 1)); i >= 1; i += -1)
							NewLateBinding.LateCall(myLegend.LegendEntries(i), null, "Delete", new object[] { }, null, null, null, true);
					}
				}
				myLegend = null;
			}
			catch (Exception e)
			{
				// A failure is reported in a message box and swallowed; entries already deleted
				// stay deleted.
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

			return result;
		}


		// this function for Transposed Excel Chart
		private object ActiveChart_Legend(ref Excel.Chart AChart)
		{
			object result = default;
			try
			{

				Excel.Legend MyLegend  = AChart.Legend;

				// Pins the legend to the top edge of the chart area.
				MyLegend.Top = 0.0;

				Excel.Border MyBorder = MyLegend.Border;
				MyBorder.Weight = Excel.XlBorderWeight.xlHairline;
				MyBorder.LineStyle = Excel.Constants.xlAutomatic;

				MyLegend.Shadow = false;

				Excel.Font MyFont = MyLegend.Font;
				MyFont.Name = "Arial";
				// The size comes from the form's LegendChartSize. Left is computed only after all
				// font settings, so it uses the legend width as it stands after them.
				MyFont.Size = LegendChartSize;
				MyFont.Strikethrough = false;
				MyFont.Superscript = false;
				MyFont.Subscript = false;
				MyFont.OutlineFont = false;
				MyFont.Shadow = false;
				MyFont.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone;
				MyFont.Background = Excel.Constants.xlAutomatic;

				// Right-aligns the legend with a 1-point gap. A 400-point chart area and a
				// 60-point legend give Left = 339.
				MyLegend.Left = AChart.ChartArea.Width - AChart.Legend.Width - 1.0;


			}
			catch (Exception e)
			{
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

			return result;
		}

		// this function for Transposed Excel Chart
		private object ActiveChart_Axes(ref Excel.Chart AChart, bool MyFlag)
		{
			object result = default;
			try
			{

				object MyAxes = AChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary);
				// Copies the category axis label spacing to the tick mark spacing, so a tick mark
				// falls at each labelled category. A spacing of 5 puts marks on every fifth
				// category.
				int ipCategoryTickLabelSpacing = Conversions.ToInteger(NewLateBinding.LateGet(AChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), null, "TickLabelSpacing", new object[] { }, null, null, null));
				NewLateBinding.LateSetComplex(MyAxes, null, "TickMarkSpacing", new object[] { ipCategoryTickLabelSpacing }, null, null, false, true);
				// When MyFlag is false, label fonts stop rescaling with the chart. When it is
				// true, AutoScaleFont is left as it was.
				if (!MyFlag)
					NewLateBinding.LateSetComplex(NewLateBinding.LateGet(MyAxes, null, "TickLabels", new object[] { }, null, null, null), null, "AutoScaleFont", new object[] { false }, null, null, false, true);

				MyAxes = null;

				// On the value axis, bounds and units go back to automatic so Excel rescales to
				// the plotted data, and the labels are set to 8 points.
				MyAxes = AChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary);
				NewLateBinding.LateSetComplex(MyAxes, null, "MinimumScaleIsAuto", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "MaximumScaleIsAuto", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "MajorUnitIsAuto", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "MinorUnitIsAuto", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(NewLateBinding.LateGet(MyAxes, null, "TickLabels", new object[] { }, null, null, null), null, "Font", new object[] { }, null, null, null), null, "Size", new object[] { 8 }, null, null, false, true);
				MyAxes = null;

				// Category axis settings: automatic base unit and crossing, points between
				// categories, normal order, dotted hairline major gridlines and no minor
				// gridlines.
				MyAxes = AChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary);
				NewLateBinding.LateSetComplex(MyAxes, null, "BaseUnitIsAuto", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "Crosses", new object[] { Excel.Constants.xlAutomatic }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "AxisBetweenCategories", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "ReversePlotOrder", new object[] { false }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "HasMajorGridlines", new object[] { true }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyAxes, null, "HasMinorGridlines", new object[] { false }, null, null, false, true);
				object MyBorder = NewLateBinding.LateGet(NewLateBinding.LateGet(MyAxes, null, "MajorGridlines", new object[] { }, null, null, null), null, "Border", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(MyBorder, null, "Weight", new object[] { Excel.XlBorderWeight.xlHairline }, null, null, false, true);
				NewLateBinding.LateSetComplex(MyBorder, null, "LineStyle", new object[] { Excel.XlLineStyle.xlDot }, null, null, false, true);
				MyBorder = null;
				object MyTickLabels = NewLateBinding.LateGet(MyAxes, null, "TickLabels", new object[] { }, null, null, null);
				// Category labels show as dates in month/day/two-digit-year form.
				NewLateBinding.LateSetComplex(MyTickLabels, null, "NumberFormat", new object[] { "mm/dd/yy;@" }, null, null, false, true);
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(MyTickLabels, null, "Font", new object[] { }, null, null, null), null, "Size", new object[] { 8 }, null, null, false, true);
				MyTickLabels = null;
				MyAxes = null;

				// Turns the category labels 90 degrees, after the 8-point size set above.
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(AChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), null, "TickLabels", new object[] { }, null, null, null), null, "Orientation", new object[] { 90 }, null, null, false, true);

			}
			catch (Exception e)
			{
				// Any failure ends the method after the message box, so settings after the failing
				// one are not applied.
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

			return result;
		}

		// this function for Transposed Excel Chart
		private object ActiveChart_PlotArea(ref Excel.Chart AChart, [Optional, DefaultParameterValue(0)] ref int DopTop, [Optional, DefaultParameterValue(0)] ref int DopHeight)
		{
			object result = default;
			// Fixed offsets in points. ipWidth is added to the top edge, ipHeight to the left
			// edge, and ipRightMargin is kept free on the right.
			int ipHeight = 15;
			int ipWidth = 18;
			int ipRightMargin = 8;
			try
			{
				Excel.PlotArea mPlotArea = AChart.PlotArea;

				// DopHeight moves the plot area down and DopTop moves it right; both default to 0.
				// Checked arithmetic turns an overflow into an exception that the catch below
				// handles.
				mPlotArea.Top = checked(ipWidth + DopHeight);
				mPlotArea.Left = checked(ipHeight + DopTop);

				Excel.Border MyBorder = mPlotArea.Border;
				MyBorder.ColorIndex = 1;
				MyBorder.Weight = Excel.XlBorderWeight.xlThin;
				MyBorder.LineStyle = Excel.XlLineStyle.xlContinuous;

				// Height and Width subtract the same offsets, so the plot area reaches the bottom
				// of the chart area and stops ipRightMargin short of the right edge. With a 400 by
				// 300 chart area and both extras at 0, the result is Top 18, Left 15, Height 282
				// and Width 377.
				mPlotArea.Height = AChart.ChartArea.Height - ipWidth - DopHeight;
				mPlotArea.Width = AChart.ChartArea.Width - ipHeight - DopTop - ipRightMargin;


			}
			catch (Exception e)
			{
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

			return result;
		}

		// returns the part of the chart name after the first space
		private string ShapeName(string myActiveChartName)
		{
			string result = default;
			try
			{

				// InStr is 1-based and returns 0 when there is no space; vbBinaryCompare makes the
				// match exact.
				int posi = Strings.InStr(1, myActiveChartName, " ", Constants.vbBinaryCompare);

				if (posi != 0)
				{
					// Takes everything after the first space, so "Sheet1 Chart 3" gives "Chart 3"
					// and "Chart 3" gives "3".
					result = Strings.Mid(myActiveChartName, checked(posi + 1));
				}
				else
				{
					// A name without a space is returned whole.
					result = myActiveChartName;
				}


			}
			catch (Exception e)
			{
				// On failure the message is shown and result stays null.
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

			return result;
		}

		// write macros
		private void CreateMacrosOptionsToUserSheet(ref string SheetName, ref string TickerName)
		{

			// The ten settings are copied at this moment, so later changes on the form do not
			// reach this writer. The two methods below make the same copy.
			VBAMacrosSheet vBAMacrosSheet = new VBAMacrosSheet()
			{
				addressOutput = this.addressOutput, 
				DateRange = this.DateRange,
				DirectionOfData = this.DirectionOfData,
				endDate = this.endDate,
				FieldsOutputToSheet = this.FieldsOutputToSheet,
				periodicity = this.periodicity,
				startDate = this.startDate,
				StyleTableExcel = this.StyleTableExcel,
				typeViewOptions = this.typeViewOptions,
				WebRequest = this.WebRequest
			};
			// SheetName and TickerName pass through by ref, so any change the writer makes to them
			// reaches the caller.
			vBAMacrosSheet.CreateMacrosOptionsToUserSheet(ref SheetName, ref TickerName);
		}

		/// <summary>
		/// write macros to user sheet
		/// </summary>
		private void CreateMacrosToUserSheet(ref string SheetName, ref string TickerName)
		{

			VBAMacrosSheet vBAMacrosSheet = new VBAMacrosSheet()
			{
				addressOutput = this.addressOutput,
				DateRange = this.DateRange,
				DirectionOfData = this.DirectionOfData,
				endDate = this.endDate,
				FieldsOutputToSheet = this.FieldsOutputToSheet,
				periodicity = this.periodicity,
				startDate = this.startDate,
				StyleTableExcel = this.StyleTableExcel,
				typeViewOptions = this.typeViewOptions,
				WebRequest = this.WebRequest
			};
			vBAMacrosSheet.CreateMacrosToUserSheet(ref SheetName, ref TickerName);

		}

		/// <summary>
		/// write macros to user sheet
		/// </summary>
		private void CreateMacrosDividendsToUserSheet(ref string SheetName, ref string TickerName)
		{
			// Same settings copy as above; only the writer method called at the end differs.
			VBAMacrosSheet vBAMacrosSheet = new VBAMacrosSheet()
			{
				addressOutput = this.addressOutput,
				DateRange = this.DateRange,
				DirectionOfData = this.DirectionOfData,
				endDate = this.endDate,
				FieldsOutputToSheet = this.FieldsOutputToSheet,
				periodicity = this.periodicity,
				startDate = this.startDate,
				StyleTableExcel = this.StyleTableExcel,
				typeViewOptions = this.typeViewOptions,
				WebRequest = this.WebRequest
			};
			vBAMacrosSheet.CreateMacrosDividendsToUserSheet(ref SheetName, ref TickerName);

		}

		// this is click on cancel
		private void ButtonCancel_Click(object sender, EventArgs e)
		{
			// abort loading data
			AbortDownloaingData();
			// The request is aborted first, and stopProcess is set before Close runs.
			stopProcess = true;
			Close();
		}

		// this function for abortion process
		private void AbortDownloaingData()
		{

			// Only these six request types have an abort call. Any other WebRequest value matches
			// no case, and nothing is aborted.
			switch (WebRequest)
			{
				case TypeWebRequest.WebYahooServer:
					{
						_mainLoader.AbortLoadYahooHistricalData();
						break;
					}
				case TypeWebRequest.WebGoogleServer:
					{
						_mainLoader.AbortLoadGoogleHistoricalData();
						break;
					}
				case TypeWebRequest.WebPiFinServer:
					{
						_mainLoader.AbortPifinHistoricalData();
						break;
					}
				case TypeWebRequest.WebYahooServerDividends:
					{
						_mainLoader.AbortLoadYahooDividendsData();
						break;
					}
				case TypeWebRequest.WebCboeServerOptions:
					{
						_mainLoader.AbortLoadCBOEOptionsData();
						break;
					}
				case TypeWebRequest.WebYahooServerOptions:
					{
						_mainLoader.AbortYahooOptionsData();
						break;
					}
			}
		}

		// this function created color bars in range
		private void FormatConditionsColorRange(ref string SheetName, ref string AddressFormatConditionsColor, ref int FormatConditionsColor)
		{
			int ColorIndexEx;
			try
			{
				// Looks up the sheet by name through the Excel application; a missing sheet throws
				// into the catch.
				var wsheet = MyExcelProperties.MyExcel.Worksheets[SheetName];
				string strRange = "Range";
				object[] range1 = { AddressFormatConditionsColor };
				object[] arr = range1;
				bool[] fp1 = { true };
				bool[] fp = fp1;
				// Range is fetched late-bound with a copy-back flag, the way a VB ByRef argument
				// is passed. If the flag is still set after the call, the argument value is
				// written back into AddressFormatConditionsColor.
				object range = NewLateBinding.LateGet(wsheet, null, strRange, range1, null, null, fp1);
				if (fp[0])
				{
					AddressFormatConditionsColor = (string)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(arr[0]), typeof(string));
				}

				var cRange = (Excel.Range)range;

				ColorIndexEx = 0;
				var fcRange = cRange;
				// AddDatabar appends the new rule after any existing rules, so it sits at index
				// Count until SetFirstPriority moves it to index 1.
				fcRange.FormatConditions.AddDatabar();
				ColorIndexEx = fcRange.FormatConditions.Count;
				NewLateBinding.LateSetComplex(fcRange.FormatConditions[ColorIndexEx], null, "ShowValue", new object[] { true }, null, null, false, true);
				NewLateBinding.LateCall(fcRange.FormatConditions[ColorIndexEx], null, "SetFirstPriority", new object[] { }, null, null, null, true);
				// The new rule now comes first, ahead of any rule the range already had.
				ColorIndexEx = 1;
				var FormatConditionsRule = fcRange.FormatConditions[1];
				// Bar length runs from the range's lowest value to its highest, so the smallest
				// cell gets the shortest bar and the largest the full bar.
				NewLateBinding.LateCall(NewLateBinding.LateGet(FormatConditionsRule, null, "MinPoint", new object[] { }, null, null, null), null, "Modify", new object[] { Excel.XlConditionValueTypes.xlConditionValueLowestValue }, new[] { "newtype" }, null, null, true);
				NewLateBinding.LateCall(NewLateBinding.LateGet(FormatConditionsRule, null, "MaxPoint", new object[] { }, null, null, null), null, "Modify", new object[] { Excel.XlConditionValueTypes.xlConditionValueHighestValue }, new[] { "newtype" }, null, null, true);
				FormatConditionsRule = null;
				object myType = NewLateBinding.LateGet(fcRange.FormatConditions[1], null, "BarColor", new object[] { }, null, null, null);
				// The bars, and further down their border, take the caller's colour; TintAndShade
				// 0 leaves that colour unshaded.
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { FormatConditionsColor }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				// Uses a gradient fill and a direction taken from context, and colours negative
				// bars from their own settings rather than the positive colour.
				NewLateBinding.LateSetComplex(fcRange.FormatConditions[ColorIndexEx], null, "BarFillType", new object[] { Excel.XlDataBarFillType.xlDataBarFillGradient }, null, null, false, true);
				NewLateBinding.LateSetComplex(fcRange.FormatConditions[ColorIndexEx], null, "Direction", new object[] { Excel.Constants.xlContext }, null, null, false, true);
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "NegativeBarFormat", new object[] { }, null, null, null), null, "ColorType", new object[] { Excel.XlDataBarNegativeColorType.xlDataBarColor }, null, null, false, true);
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "BarBorder", new object[] { }, null, null, null), null, "Type", new object[] { Excel.XlDataBarBorderType.xlDataBarBorderSolid }, null, null, false, true);
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "NegativeBarFormat", new object[] { }, null, null, null), null, "BorderColorType", new object[] { Excel.XlDataBarNegativeColorType.xlDataBarColor }, null, null, false, true);
				myType = NewLateBinding.LateGet(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "BarBorder", new object[] { }, null, null, null), null, "Color", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { FormatConditionsColor }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				// Axis placement is automatic. The axis and negative-bar colours below are fixed
				// numbers rather than FormatConditionsColor.
				NewLateBinding.LateSetComplex(fcRange.FormatConditions[ColorIndexEx], null, "AxisPosition", new object[] { Excel.XlDataBarAxisPosition.xlDataBarAxisAutomatic }, null, null, false, true);
				myType = NewLateBinding.LateGet(fcRange.FormatConditions[1], null, "AxisColor", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { 0 }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				myType = NewLateBinding.LateGet(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "NegativeBarFormat", new object[] { }, null, null, null), null, "Color", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { 255 }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				myType = NewLateBinding.LateGet(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "NegativeBarFormat", new object[] { }, null, null, null), null, "BorderColor", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { 255 }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				fcRange = null;
			}
			catch (Exception e)
			{
				// A failure part way through leaves the rule already added on the range, with only
				// the settings applied so far.
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

		}

		// this function created color bars in range for Options worksheet
		private void FormatConditionsColorRangeOptions(ref string SheetName, ref string AddressFormatConditionsColor)
		{
			int ColorIndexEx;
			try
			{
				var wsheet = MyExcelProperties.MyExcel.Worksheets[SheetName];
				string strRange = "Range";
				object[] range1 = { AddressFormatConditionsColor };
				object[] arr = range1;
				bool[] fp1 = { true };
				bool[] fp = fp1;
				object range = NewLateBinding.LateGet(wsheet, null, strRange, range1, null, null, fp1);
				if (fp[0])
				{
					AddressFormatConditionsColor = (string)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(arr[0]), typeof(string));
				}

				var cRange = (Excel.Range)range;

				ColorIndexEx = 0;
				var fcRange = cRange;
				// add coloring scale; it is appended after any rule the range already has, then moved first
				fcRange.FormatConditions.AddColorScale(3);
				// Index of the new scale before it is moved; after SetFirstPriority it is rule 1.
				ColorIndexEx = fcRange.FormatConditions.Count;
				NewLateBinding.LateCall(fcRange.FormatConditions[ColorIndexEx], null, "SetFirstPriority", new object[] { }, null, null, null, true);
				ColorIndexEx = 1;

				// Point 1 is the lowest value in the range.
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 1 }, null, null, null), null, "Type", new object[] { Excel.XlConditionValueTypes.xlConditionValueLowestValue }, null, null, false, true);
				object myType = NewLateBinding.LateGet(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 1 }, null, null, null), null, "FormatColor", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { 8109667 }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				// Point 2 is the 50th percentile, so the middle colour marks the median and other
				// values shade toward the end colours.
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 2 }, null, null, null), null, "Type", new object[] { Excel.XlConditionValueTypes.xlConditionValuePercentile }, null, null, false, true);
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 2 }, null, null, null), null, "Value", new object[] { 50 }, null, null, false, true);
				myType = NewLateBinding.LateGet(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 2 }, null, null, null), null, "FormatColor", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { 8711167 }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				// Point 3 is the highest value in the range.
				NewLateBinding.LateSetComplex(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 3 }, null, null, null), null, "Type", new object[] { Excel.XlConditionValueTypes.xlConditionValueHighestValue }, null, null, false, true);
				myType = NewLateBinding.LateGet(NewLateBinding.LateGet(fcRange.FormatConditions[ColorIndexEx], null, "ColorScaleCriteria", new object[] { 3 }, null, null, null), null, "FormatColor", new object[] { }, null, null, null);
				NewLateBinding.LateSetComplex(myType, null, "Color", new object[] { 7039480 }, null, null, false, true);
				NewLateBinding.LateSetComplex(myType, null, "TintAndShade", new object[] { 0 }, null, null, false, true);
				myType = null;
				fcRange = null;
			}
			catch (Exception e)
			{
				// Any failure shows a message, and the rules added so far stay on the range.
				ProjectData.SetProjectError(e);
				Exception myExeption = e;
				Interaction.MsgBox(myExeption.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
				ProjectData.ClearProjectError();
			}

		}
	}
}
