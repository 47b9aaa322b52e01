/*
 * Builds VBA Sub text from the request settings held in this object's properties and places that
 * Sub in the code module behind a worksheet of the active workbook. When the generated Sub runs,
 * it gets a COM add-in's automation object and calls one of its download methods with those
 * settings written in as literals. Each CreateMacros method reads the properties at call time, so
 * they must be set first. It names the Sub from the ticker and today's date, cleaned by
 * ReplaceBadSymbol, and hands the text to WriteMacrosToSheet, which replaces any Sub of the same
 * name. RerurnListMacrosNameOnBook scans the workbook's VBA project for Subs whose names start
 * with Refresh_.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DownloaderXLLibrary
{
    public partial class VBAMacrosSheet
    {
        /// <summary>
        /// Its integer value is written into every generated call as the data-source argument, and
        /// NameDataCource uses it as an index.
        /// </summary>
        private DownloaderXLManager.TypeWebRequest WebRequestValue;

        public DownloaderXLManager.TypeWebRequest WebRequest
        {
            get
            {
                return WebRequestValue;
            }
            set
            {
                WebRequestValue = value;
            }
        }
        /// <summary>
        /// Written between double quotes in the generated call, so the value lands unchanged inside
        /// a VBA string literal.
        /// </summary>
        private string addressOutputValue;

        public string addressOutput
        {
            get
            {
                return addressOutputValue;
            }
            set
            {
                addressOutputValue = value;
            }
        }
        /// <summary>
        /// Cast to int and passed only by the dividends and options macros; the general macro
        /// leaves that argument slot empty.
        /// </summary>
        private DownloaderXLManager.IndexTableStil StyleTableExcelValue;

        public DownloaderXLManager.IndexTableStil StyleTableExcel
        {
            get
            {
                return StyleTableExcelValue;
            }
            set
            {
                StyleTableExcelValue = value;
            }
        }
        /// <summary>
        /// Used only by the options macro, as the last argument of its call.
        /// </summary>
        private DownloaderXLManager.TypeViewOptions _typeViewOptions;

        public DownloaderXLManager.TypeViewOptions typeViewOptions
        {
            get
            {
                return _typeViewOptions;
            }
            set
            {
                _typeViewOptions = value;
            }
        }
        /// <summary>
        /// Feeds only the header comment of a generated macro. When the request's numeric value is
        /// greater than the element count it returns null, which C# concatenation turns into empty
        /// text.
        /// </summary>
        public string NameDataCource
        {
            get
            {
                if ((int)WebRequest <= DownloaderXLManager.ArrayDataSource.Count())
                {
                    return DownloaderXLManager.ArrayDataSource[((int)WebRequest)];
                }
                else
                {
                    return null;
                }
            }
        }
        /// <summary>
        /// Written as a quoted VBA string and assigned to the Periodicity variable, only in the
        /// general macro.
        /// </summary>
        private string periodicityValue;

        public string periodicity
        {
            get
            {
                return periodicityValue;
            }
            set
            {
                periodicityValue = value;
            }
        }
        /// <summary>
        /// In fixed mode its year, month and day go into DateSerial; in floating mode only its day
        /// difference from endDate is used.
        /// </summary>
        private System.DateTime startDateValue;

        public System.DateTime startDate
        {
            get
            {
                return startDateValue;
            }
            set
            {
                startDateValue = value;
            }
        }
        private System.DateTime endDateValue;

        public System.DateTime endDate
        {
            get
            {
                return endDateValue;
            }
            set
            {
                endDateValue = value;
            }
        }
        /// <summary>
        /// True makes the general macro use fixed dates and pass "Fixed"; false makes it use a
        /// window ending on the day it runs and pass "Floating".
        /// </summary>
        private bool _DateRange;

        public bool DateRange
        {
            get
            {
                return _DateRange;
            }
            set
            {
                _DateRange = value;
            }
        }
        /// <summary>
        /// Quoted into the FieldsOutput variable of the dividends and general macros; the options
        /// macro ignores it.
        /// </summary>
        private string FieldsOutputToSheetValue;

        public string FieldsOutputToSheet
        {
            get
            {
                return FieldsOutputToSheetValue;
            }
            set
            {
                FieldsOutputToSheetValue = value;
            }
        }
        /// <summary>
        /// Cast to int and assigned to a VBA Integer, so the add-in receives the enum's numeric
        /// value.
        /// </summary>
        private DownloaderXLManager.TypeDirectionOfData DirectionOfDataValue;

        public DownloaderXLManager.TypeDirectionOfData DirectionOfData
        {
            get
            {
                return DirectionOfDataValue;
            }
            set
            {
                DirectionOfDataValue = value;
            }
        }
        /// <summary>
        /// Both ref parameters are passed on unchanged to WriteMacrosToSheet; SheetName also
        /// becomes a quoted argument of the generated call.
        /// </summary>
        public void CreateMacrosDividendsToUserSheet(ref string SheetName, ref string TickerName)
        {
            try
            {
                string Temp = null;
                // The date parts are not zero-padded, and the same ticker on the same day gives
                // the same name, so a second run replaces the earlier Sub. For example, ticker
                // "A.B" gives "Refresh_Dividends_A_B_" followed by year, month and day.
                string MacrosName = ReplaceBadSymbol("Refresh_Dividends_" + TickerName + "_" + Conversions.ToString(DateAndTime.Now.Year) + "_" + Conversions.ToString(DateAndTime.Now.Month) + "_" + Conversions.ToString(DateAndTime.Now.Day));
                // Date and time appear only in VBA comment lines. The real date arguments are
                // built with DateSerial from integer parts, so the macro never parses a date
                // string.
                Temp = "Sub " + MacrosName + "()\r\n" +
    "'---------------------------\r\n" +
    "'Macros DownloaderXL\r\n" +
    "'    Ticker (Dividends): " + TickerName + "\r\n" +
    "'    Date:" + Conversions.ToString(DateAndTime.Now.Date) + "\r\n" +
    "'    Time:" + Conversions.ToString(DateAndTime.TimeOfDay) + "\r\n" +
    "'    Data Source: " + NameDataCource + "\r\n" +
    "'---------------------------\r\n" +
    "   Dim addIn As COMAddIn\r\n" +
    "   Dim automationObject As Object\r\n" +
    "   Dim StartDate as Date, EndDate as Date, FieldsOutput as string, DirectionOfData As Integer\r\n" +
    "       StartDate = DateSerial(" + startDate.Year + "," + startDate.Month + "," + startDate.Day + ")\r\n" +
    "       EndDate = DateSerial(" + endDate.Year + "," + endDate.Month + "," + endDate.Day + ")\r\n" +
    "       FieldsOutput = \"" + FieldsOutputToSheetValue + "\"\r\n" +
    "       DirectionOfData = " + Conversions.ToString((int)DirectionOfData) + "\r\n";
                // Arguments follow the order ticker, start, end, fields, direction, address,
                // source, style, sheet. The object references are set to Nothing before End Sub.
                Temp = Temp + "   Set addIn = Application.COMAddIns(\"DownloaderXLPackage2010\")\r\n" +
    "   Set automationObject = addIn.Object\r\n" +
    "   Call automationObject.DownloaderDividends(\"" + TickerName + "\", StartDate, EndDate, FieldsOutput, DirectionOfData, \"" + addressOutputValue + "\", " + ((int)WebRequest) + "," + ((int)StyleTableExcel) + ", \"" + SheetName + "\")\r\n" +
    "   Set automationObject = Nothing\r\n" +
    "   Set addIn = Nothing\r\n" +
    "End Sub\r\n";
                WriteMacrosToSheet(ref Temp, ref SheetName, ref MacrosName);
            }
            catch (Exception ex)
            {
                // Failures while building the text are dropped here. WriteMacrosToSheet catches
                // its own errors, so those are reported by its message box instead.
                System.Exception argex = ex;
                ProjectData.ClearProjectError();
            }
        }
        public void CreateMacrosOptionsToUserSheet(ref string SheetName, ref string TickerName)
        {
            try
            {
                string Temp = null;
                // Same naming scheme with an "Options" part, so option and dividend Subs for one
                // ticker never collide.
                string MacrosName = ReplaceBadSymbol("Refresh_Options_" + TickerName + "_" + Conversions.ToString(DateAndTime.Now.Year) + "_" + Conversions.ToString(DateAndTime.Now.Month) + "_" + Conversions.ToString(DateAndTime.Now.Day));
                Temp = "Sub " + MacrosName + "()\r\n" +
    "'---------------------------\r\n" +
    "'Macros DownloaderXL\r\n" +
    "'    Ticker (Options): " + TickerName + "\r\n" +
    "'    Date:" + Conversions.ToString(DateAndTime.Now.Date) + "\r\n" +
    "'    Time:" + Conversions.ToString(DateAndTime.TimeOfDay) + "\r\n" +
    "'    Data Source: " + NameDataCource + "\r\n" +
    "'---------------------------\r\n" +
    "   Dim addIn As COMAddIn\r\n" +
    "   Dim automationObject As Object\r\n";
                // No dates, fields or direction are passed. The order here is ticker, source,
                // address, style, sheet and view option.
                Temp = Temp + "   Set addIn = Application.COMAddIns(\"DownloaderXLPackage2010\")\r\n" +
    "   Set automationObject = addIn.Object\r\n" +
    "   Call automationObject.DownloaderOptions(\"" + TickerName + "\", " + ((int)WebRequest) + ", \"" + addressOutputValue + "\", " + ((int)StyleTableExcel) + ", \"" + SheetName + "\", " + (int)typeViewOptions + ")\r\n" +
    "   Set automationObject = Nothing\r\n" +
    "   Set addIn = Nothing\r\n" +
    "End Sub\r\n";
                WriteMacrosToSheet(ref Temp, ref SheetName, ref MacrosName);
            }
            catch (Exception ex)
            {
                System.Exception argex = ex;
                ProjectData.ClearProjectError();
            }
        }
        public void CreateMacrosToUserSheet(ref string SheetName, ref string TickerName)
        {
            try
            {
                string Temp;
                // All three macro kinds start with "Refresh_", which is the prefix
                // RerurnListMacrosNameOnBook searches for.
                string MacrosName = ReplaceBadSymbol("Refresh_" + TickerName + "_" + Conversions.ToString(DateAndTime.Now.Year) + "_" + Conversions.ToString(DateAndTime.Now.Month) + "_" + Conversions.ToString(DateAndTime.Now.Day));
                string StrStartEndDate = null;
                string strdDateRange = null;
                Temp = "Sub " + MacrosName + "()\r\n" +
"'---------------------------\r\n" +
"'Macros DownloaderXL\r\n" +
"'    Ticker : " + TickerName + "\r\n" +
"'    Date:" + Conversions.ToString(DateAndTime.Now.Date) + "\r\n" +
"'    Time:" + Conversions.ToString(DateAndTime.TimeOfDay) + "\r\n" +
"'    Data Source: " + NameDataCource + "\r\n" +
"'---------------------------\r\n" +
"   Dim addIn As COMAddIn\r\n" +
"   Dim automationObject As Object\r\n" +
"   Dim CountD as Integer, StartDate as Date, EndDate as Date, Periodicity as string, FieldsOutput as string, DirectionOfData As Integer\r\n" +
"       Periodicity = \"" + periodicity + "\"\r\n";
                // Fixed mode: both dates are frozen as DateSerial literals taken from startDate
                // and endDate.
                if (DateRange)
                {
                    StrStartEndDate = "       StartDate = DateSerial(" + startDate.Year + "," + startDate.Month + "," + startDate.Day + ")\r\n" +
"       EndDate = DateSerial(" + endDate.Year + "," + endDate.Month + "," + endDate.Day + ")\r\n";
                    strdDateRange = "\"Fixed\"";
                }
                else
                {
                    // Floating mode keeps only the span. If startDate is 10 days before endDate,
                    // CountD = 10, so each run asks for the 10 days ending on the day the macro
                    // runs.
                    StrStartEndDate = "       CountD = " + DateAndTime.DateDiff(DateInterval.Day, startDate, endDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + "\r\n" +
"       StartDate = Date - CountD\r\n" +
"       EndDate = Date\r\n";
                    strdDateRange = "\"Floating\"";
                }
                // The style argument is left empty between the address and the sheet name, so
                // StyleTableExcel has no effect on this macro.
                Temp = Temp + StrStartEndDate + 
"       FieldsOutput = \"" + FieldsOutputToSheetValue + "\"\r\n" +
"       DirectionOfData = " + Conversions.ToString((int)DirectionOfData) + "\r\n" +
"   Set addIn = Application.COMAddIns(\"DownloaderXLPackage2010\")\r\n" +
"   Set automationObject = addIn.Object\r\n" +
"   Call automationObject.Downloader(\"" + TickerName + "\", " + ((int)WebRequest) + ", StartDate, EndDate, Periodicity, FieldsOutput, " + strdDateRange + ", DirectionOfData, \"" + addressOutputValue + "\", , \"" + SheetName + "\")\r\n" +
"   Set automationObject = Nothing\r\n" +
"   Set addIn = Nothing\r\n" +
"End Sub\r\n";
                WriteMacrosToSheet(ref Temp, ref SheetName, ref MacrosName);
            }
            catch (Exception ex)
            {
                System.Exception argex3 = ex;
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Returns entries of the form "SheetName;'Book'!Component.Refresh_Name", or null if any
        /// step throws.
        /// </summary>
        public System.Collections.Generic.List<string> RerurnListMacrosNameOnBook()
        {
            System.Collections.Generic.List<string> ArrayMacrosNameOnBook = null;
            try
            {
                var ListMacrosNameOnBook = new System.Collections.Generic.List<string>();
                string CodeName = null;
                string Lines = null;
                int CountLines;
                string mySheetName = null;
                int i = 1;
                int cnt = 0;
                int cntEnd = 0;
                string NewMacrosName = null;
                int namePosition = 0;
                string Symbols = ";";
                ListMacrosNameOnBook.Clear();

                // Only the workbook that is active at call time is scanned.
                Microsoft.Office.Interop.Excel.Workbook MyWorkbook = MyExcelProperties.MyExcel.ActiveWorkbook;
                string MyWorkbookName = MyWorkbook.Name.ToString();
                Microsoft.Vbe.Interop.VBProject MyVbProject = MyWorkbook.VBProject;
                foreach (Microsoft.Vbe.Interop.VBComponent MyVcom in MyVbProject.VBComponents)
                {
                    CountLines = MyVcom.CodeModule.CountOfLines;
                    // Modules with zero or one line are skipped.
                    if (CountLines > 1)
                    {
                        CodeName = MyVcom.Name;
                        // The whole module is read as one string, so positions below are character
                        // offsets in that string.
                        Lines = MyVcom.CodeModule.Lines[(1), (CountLines)];
                        i = 1;
                        while (true)
                        {
                            // InStr is 1-based and returns 0 when there is no match; the text
                            // comparison ignores case, so "sub refresh_" matches too.
                            cnt = Strings.InStr(i, Lines, "Sub Refresh_", CompareMethod.Text);
                            if (!(cnt > 0))
                                break;
                            // The name ends at the first "(" after the match; without one,
                            // scanning of this module stops.
                            cntEnd = Strings.InStr(cnt, Lines, "(", CompareMethod.Text);
                            if (!(cntEnd > 0))
                                break;
                            // For "Sub Refresh_AB(" found at 10 with "(" at 24, Mid takes 14
                            // characters, giving "Sub Refresh_AB".
                            NewMacrosName = Strings.Mid(Lines, cnt, (cntEnd - cnt));
                            // In "Sub Refresh_AB" the space before Refresh_ is at 4, so Mid from 5
                            // below drops "Sub ".
                            namePosition = Strings.InStr(1, NewMacrosName, " Refresh_", CompareMethod.Text);
                            if (namePosition > 0)
                            {
                                // Qualifies the name with the quoted workbook name and the
                                // component name.
                                NewMacrosName = "'" + MyWorkbookName + "'!" + CodeName + "." + Strings.Mid(NewMacrosName, (namePosition + 1));
                                mySheetName = FindSheetName(ref CodeName);
                                // The ";" joins the sheet name and the macro reference so a caller
                                // can split them apart.
                                ListMacrosNameOnBook.Add(mySheetName + Symbols + NewMacrosName);
                            }
                            // Restarting at the "(" position, which is always after cnt, moves the
                            // next search past this Sub, so the loop ends.
                            i = cntEnd;
                        }
                    }
                }
                MyVbProject = null;
                // The list is assigned only after every component is scanned; an exception leaves
                // the result null.
                ArrayMacrosNameOnBook = ListMacrosNameOnBook;
            }
            catch (Exception ex)
            {
                System.Exception argex = ex;
                ProjectData.ClearProjectError();
            }

            return ArrayMacrosNameOnBook;
        }

        /// <summary>
        /// Replaces each listed character with "_" one at a time, using 1-based Mid. For example
        /// "A.B-1" becomes "A_B_1"; spaces are not in the list and stay.
        /// </summary>
        private string ReplaceBadSymbol(string MacrosName)
        {
            string Temp = MacrosName;
            string BadSymbol = "@#$%^&*()+-=[]{};:'<>,.?/!\\";
            int lenSymbol = Strings.Len(BadSymbol);
            int i;
            var loopTo = lenSymbol;
            for (i = 1; i <= loopTo; i++)
                Temp = Strings.Replace(Temp, Strings.Mid(BadSymbol, i, 1), "_", 1, -1, CompareMethod.Binary);
            return Temp;
        }


        /// <summary>
        /// Запись макросов на лист
        /// </summary>
        /// <param name="LinesMacros">Строки макроса</param>
        /// <param name="SheetName">Имя листа</param>
        /// <param name="MacrosName">Имя макроса</param>
        /// <returns>
        /// Вернет False в случае если не получилось записать макрос
        /// </returns>
        private bool WriteMacrosToSheet(ref string LinesMacros, ref string SheetName, ref string MacrosName)
        {
            bool ResultWrite = false;
            try
            {
                int countRow = 0;
                // An empty or null component name ends the method with false before anything is
                // written.
                string StrSheetName = CodeNameSheetName(ref SheetName);
                if (string.IsNullOrEmpty(StrSheetName))
                    return ResultWrite;
                var myVBCom = MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(StrSheetName);
                var CodeLines = myVBCom.CodeModule;
                countRow = CodeLines.CountOfLines;
                // An empty module first gets an "Option Base 1" line ahead of the macro text.
                if (countRow == 0)
                {
                    CodeLines.InsertLines(1, "Option Base 1");
                    countRow = 2;
                }

                // A nonzero result is used as the first line of an existing Sub with this name.
                // Its lines are deleted and the count is read again, so the new text is appended
                // at the current end.
                int FindMacros = FindMacrosNameOnSheet(ref StrSheetName, ref MacrosName);
                if (FindMacros != 0)
                {
                    int CountRowMacrosName = CoundRowMacrosOnSheet(ref StrSheetName, ref MacrosName);
                    ((Microsoft.Vbe.Interop._CodeModule)MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(StrSheetName).CodeModule).DeleteLines(FindMacros, CountRowMacrosName);
                    countRow = CodeLines.CountOfLines;
                }
                // Inserts the whole multi-line text in one call, after the last counted line.
                CodeLines.InsertLines(1 + countRow, LinesMacros);
                CodeLines = null;
                ResultWrite = true;
            }
            catch (Exception ex)
            {
                System.Exception argex = ex;
                // Failures are shown to the user in a message box and the method returns false.
                Interaction.MsgBox(argex.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package");
                ProjectData.ClearProjectError();
            }

            return ResultWrite;
        }

    }
}
