/*
 * Resets Excel ranges and writes messages into worksheet cells for the downloader form, working
 * against the shared Excel application held in MyExcelProperties.MyExcel. ClearRangeValue strips
 * contents and formatting from an address through early-bound interop calls, while
 * ViewErrorToSheetExcel writes text into a named sheet's range through VB late binding and reports
 * success as a bool. Both need that Excel instance to be set before they are called.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DownloaderXLLibrary;
using RegistrationForm;
using EncryptData;
using AboutLibrary;


namespace DownloaderXLLibrary
{
    public partial class DownloaderForm
    {

        /// <summary>
        /// Clears the values and formats at the given address, then sets borders, fill, font
        /// colour, alignment and merge state back to Excel's plain defaults. The range is looked up
        /// on the application object, so the address resolves on the active sheet.
        /// </summary>
        private void ClearRangeValue(ref string SheetName, ref string AddresClearValue)
        {
            // Held as an int so the same value serves every LineStyle and Pattern assignment
            // below.
            int xlNone = (int)Microsoft.Office.Interop.Excel.Constants.xlNone;
            {
                var withBlock = ((Microsoft.Office.Interop.Excel._Application)MyExcelProperties.MyExcel).Range[AddresClearValue, Missing.Value];
                withBlock.Clear();
                // Every border, including both diagonals and the inside lines, is set to no line
                // after Clear.
                withBlock.Borders[XlBordersIndex.xlDiagonalDown].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlDiagonalUp].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlEdgeLeft].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlEdgeTop].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlEdgeBottom].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlEdgeRight].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlInsideVertical].LineStyle = xlNone;
                withBlock.Borders[XlBordersIndex.xlInsideHorizontal].LineStyle = xlNone;
                {
                    var withBlock1 = withBlock.Interior;
                    withBlock1.Pattern = xlNone;
                    withBlock1.TintAndShade = 0;
                    withBlock1.PatternTintAndShade = 0;
                }
                {
                    var withBlock2 = withBlock.Font;
                    withBlock2.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic;
                    withBlock2.TintAndShade = 0;
                }
                // Conditional formats are deleted so that no rule can recolour the cleared cells.
                withBlock.FormatConditions.Delete();
                withBlock.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlBoth;
                withBlock.VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlBottom;
                withBlock.WrapText = false;
                withBlock.Orientation = 0;
                withBlock.AddIndent = false;
                withBlock.IndentLevel = 0;
                withBlock.ShrinkToFit = false;
                withBlock.ReadingOrder = (int)Microsoft.Office.Interop.Excel.Constants.xlContext;
                withBlock.MergeCells = false;
                withBlock.Font.Bold = false;
            }
        }

        /// <summary>
        /// Returns true only when the range lookup and both assignments succeed. Any exception is
        /// shown in a message box and yields false, so no exception reaches the caller.
        /// </summary>
        private bool ViewErrorToSheetExcel(ref string SheetName, ref string addressOutput, ref string strTitle)
        {
            bool r = false;
            try
            {
                string tempLateBindingTargetR0;
                object tempLateBindingTargetR1;
                tempLateBindingTargetR0 = addressOutput;
                object tempLateBindingGetR1 = MyExcelProperties.MyExcel.Worksheets[SheetName];
                object[] tempLateBindingArgumentsR0 = { tempLateBindingTargetR0 };
                // The copy-back flag lets LateGet write a changed address argument back. That
                // value is converted into the local string, not into the ref parameter.
                bool[] tempLateBindingCopyBackR0 = { true };
                object tempLateBindingGetR0 = NewLateBinding.LateGet(tempLateBindingGetR1, null, "Range", tempLateBindingArgumentsR0, null, null, tempLateBindingCopyBackR0);
                if (tempLateBindingCopyBackR0[0])
                    tempLateBindingTargetR0 = (string)Conversions.ChangeType(tempLateBindingArgumentsR0[0], typeof(string));
                tempLateBindingTargetR1 = tempLateBindingGetR0;
                // The title and the font colour are set on the same fetched range object, so the
                // colour applies exactly to the written cells.
                NewLateBinding.LateSetComplex(tempLateBindingTargetR1, null, "Value", new object[] { strTitle }, null, null, false, true);
                NewLateBinding.LateSetComplex(NewLateBinding.LateGet(tempLateBindingTargetR1, null, "Font", new object[] { }, null, null, null), null, "ColorIndex", new object[] { 3 }, null, null, false, true);
                tempLateBindingTargetR1 = null;
                r = true;
            }
            catch (Exception ex)
            {
                // The VB error state is set for the message box and cleared right after, so Err
                // does not keep this failure.
                ProjectData.SetProjectError(ex);
                Exception exp = ex;
                Interaction.MsgBox(exp.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }
            return r;
        }
    }
}
