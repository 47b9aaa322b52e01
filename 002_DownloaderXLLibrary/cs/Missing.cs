using System;
using Microsoft.VisualBasic;
using Microsoft.Vbe.Interop;
using Excel = Microsoft.Office.Interop.Excel;

namespace DownloaderXLLibrary
{
    /// <summary>
    /// The C# set's texts by number, from the VB library's text table.
    /// </summary>
    internal static class MLString
    {
        public static string ml_string(int id, string text) => TextBuilder.GetText(id, text);
    }

    public partial class DownloaderForm
    {
        /// <summary>
        /// Adds a chart of the given type and embeds it on the sheet; a failing step is skipped, and the chart is
        /// whatever chart is active at the end.
        /// </summary>
        private void AddNewChart(ref string sheetName, ref Excel.Chart chart, long chartType)
        {
            var app = MyExcelProperties.MyExcel;
            try { app.Charts.Add(); } catch (Exception) { }
            try { app.ActiveChart.ChartType = (Excel.XlChartType)chartType; } catch (Exception) { }
            try { app.ActiveChart.Location(Excel.XlChartLocation.xlLocationAsObject, sheetName); } catch (Exception) { }
            try { chart = app.ActiveChart; } catch (Exception) { }
        }
    }

    public partial class VBAMacrosSheet
    {
        /// <summary>
        /// The code name of the worksheet whose tab name matches case-insensitively, or null.
        /// </summary>
        private string CodeNameSheetName(ref string sheetName)
        {
            try
            {
                foreach (Excel.Worksheet sheet in MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets)
                    if (Strings.StrComp(sheetName, sheet.Name, CompareMethod.Text) == 0)
                        return SheetCodeName(sheet);
            }
            catch (Exception) { }
            return null;
        }

        /// <summary>
        /// Reverse of CodeNameSheetName: code name in, tab name out. A sheet whose code name stays empty ends the
        /// search with null.
        /// </summary>
        private string FindSheetName(ref string codeName)
        {
            try
            {
                foreach (Excel.Worksheet sheet in MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets)
                {
                    string name = SheetCodeName(sheet);
                    if (string.IsNullOrEmpty(name))
                        return null;
                    if (Strings.StrComp(codeName, name, CompareMethod.Text) == 0)
                        return sheet.Name;
                }
            }
            catch (Exception) { }
            return null;
        }

        /// <summary>
        /// An empty code name is refreshed by inserting and then deleting one line in the sheet's module, and is
        /// then read again.
        /// </summary>
        private static string SheetCodeName(Excel.Worksheet sheet)
        {
            if (string.IsNullOrEmpty(sheet.CodeName))
            {
                var module = MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(sheet.Name).CodeModule;
                module.InsertLines(1, "Refresh_A1");
                module.DeleteLines(1, 1);
            }
            return sheet.CodeName;
        }

        /// <summary>
        /// The procedure's first line in the module, or 0 where it does not exist.
        /// </summary>
        private int FindMacrosNameOnSheet(ref string moduleName, ref string macro)
        {
            try { return MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(moduleName).CodeModule.ProcStartLine[macro, vbext_ProcKind.vbext_pk_Proc]; }
            catch (Exception) { return 0; }
        }

        private int CoundRowMacrosOnSheet(ref string moduleName, ref string macro)
        {
            try { return MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(moduleName).CodeModule.ProcCountLines[macro, vbext_ProcKind.vbext_pk_Proc]; }
            catch (Exception) { return 0; }
        }
    }
}
