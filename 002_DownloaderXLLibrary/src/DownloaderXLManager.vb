' Shared hub for an Excel add-in: it loads the user-facing texts into shared fields, checks the
' licence state before opening the main or custom-update window, and launches modal download
' dialogs for quotes, dividends and options. Each public entry point calls LoadAllConstantLanguage
' first, so the text fields and arrays are filled before any form or message box reads them.
' RunManager and RunCustomUpdate share one path: free-mode counting or trial and licence checks
' through cReg, which can divert to RunRegistration, then a reused modeless window, then
' RunAutoupdate. The remaining shared helpers fill, reorder and read DataGridView and ComboBox
' controls, split Excel range references, map a chart-size index to dimensions, and find the
' download folder. State is held in shared fields and My.Settings, so every manager instance sees
' the same language, counters and texts.
Option Explicit On

Imports System.Drawing.Point
Imports Microsoft.VisualBasic.ControlChars
Imports AxdlLibrary

Namespace DownloaderXLLibrary
Public Class DownloaderXLManager

    ''' <summary>
    ''' Leaves the shared GlobalLanguage unchanged; nothing is initialized here.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Writes to a shared property, so the culture applies to every manager and every shared
    ''' helper, not only to this instance.
    ''' </summary>
    Public Sub New(ByRef globalLanguage As Globalization.CultureInfo)
        DownloaderXLManager.GlobalLanguage = globalLanguage
    End Sub

    ''' <summary>
    ''' Of these limits only maxCountNotViewFreeForm is read in this class, by the free-mode
    ''' counters in RunManager and RunCustomUpdate.
    ''' </summary>
    Public Const maxCountTickers As Integer = 3
    Public Const maxScorerRunMacros As Integer = 3
    Public Const maxCountNotViewFreeForm As Integer = 5
    Public Const TitleProject As String = "DownloaderXL Package"

    Public Shared Property GlobalLanguage As Globalization.CultureInfo
    Public Shared Property GroupNameProduct As String
    ''' <summary>
    ''' GroupProduct is the only instance property. RunRegistration passes it to cReg and to both
    ''' registration forms, while GroupNameProduct is shared.
    ''' </summary>
    Public Property GroupProduct As Long
    Public Shared Property FreeProgram As Boolean

    ''' <summary>
    ''' Counts entry-point calls made while FreeProgram is True. RunManager and RunCustomUpdate both
    ''' add to it and both reset it to 0 when they show the free notice.
    ''' </summary>
    Public Shared Property CountNotViewFreeForm As Integer

    Public Shared Property scorerRunMacros As Integer

    ''' <summary>
    ''' Every text field starts as Nothing and keeps that value until LoadAllConstantLanguage runs,
    ''' so code that reads one earlier gets Nothing.
    ''' </summary>
    Public Shared TextErrorField As String = Nothing
    Public Shared textNoDataTicker As String = Nothing

    Public Shared TextRegistrationsuccessfull As String = Nothing
    Public Shared TextRegistrationError As String = Nothing
    Public Shared TextRegisteredTo As String = Nothing
    Public Shared TextRegisteredEMail As String = Nothing
    Public Shared TextFileNotFound As String = Nothing
    Public Shared TextErrorAddres As String = Nothing
    Public Shared TextEmptyAddres As String = Nothing
    Public Shared TextIntersectRange As String = Nothing
    Public Shared TextTrialExpired As String = Nothing
    Public Shared TextTrialPeriod As String = Nothing
    Public Shared TextCount As String = Nothing
    Public Shared TextNotFieldView As String = Nothing
    Public Shared TextErrorSymbolInName As String = Nothing
    Public Shared TextErrorEndStartDate As String = Nothing
    Public Shared TextErrorTickerIsEmpty As String = Nothing
    Public Shared TextErrorTickerCountAndActiveSheet As String = Nothing
    Public Shared TextErrorPeriodMovAvg As String = Nothing
    Public Shared textGetHistoricalData As String = Nothing
    Public Shared textGetDividendData As String = Nothing
    Public Shared textGetOptionData As String = Nothing
    Public Shared textEndProcess As String = Nothing
    Public Shared textDividendDataUnavailable As String = Nothing
    Public Shared textHistoricalQuoteDataUnavailable As String = Nothing

    Public Shared textRestrictionsFreeMessage As String = Nothing
    Public Shared textBuyFreeMessage As String = Nothing
    Public Shared textImportFreeMessage As String = Nothing
    Public Shared textExportFreeMessage As String = Nothing
    Public Shared textMaxTickerCountFreeMessage As String = Nothing
    Public Shared textMaxDateFreeMessage As String = Nothing

    Public Shared textMaxScorerRunMacrosFreeMessage As String = Nothing

    Public Shared textImportListTickers As String = Nothing
    Public Shared textExportListTickers As String = Nothing
    Public Shared TextValueError As String = Nothing

    ''' <summary>
    ''' LoadAllConstantLanguage fills this with six empty strings, which keeps it the same length as
    ''' ArrayCommentForTypeWebRequest and ArrayDataSource.
    ''' </summary>
    Public Shared ArrayLinkForWebRequest() As String = Nothing
    Public Shared ArrayChartSize() As String = Nothing
    Public Shared ArrayChartStyle() As String = Nothing

    Public Shared ArrayDataSource As String() = Nothing

    ''' <summary>
    ''' These fields are typed Object but receive strings, and they are converted to String when
    ''' LoadAllConstantLanguage copies them into ArrayTableStill.
    ''' </summary>
    Public Shared TableStillBlue As Object = Nothing
    Public Shared TableStillGreen As Object = Nothing
    Public Shared TableStillYellow As Object = Nothing
    Public Shared TableStillNone As Object = Nothing

    Public Shared textStyleChartDark As String = Nothing
    Public Shared textStyleChartLight As String = Nothing

    ''' <summary>
    ''' These arrays have no initializer and stay Nothing until LoadAllConstantLanguage builds them;
    ''' LoadComboBox accepts a Nothing array and just leaves the box empty.
    ''' </summary>
    Public Shared ArrayTableStill As String()
    Public Shared ArrayChartStillEOD As String()
    Public Shared ArrayChartStillDividend As String()
    Public Shared ArrayCommentForTypeWebRequest As String()
    ''' <summary>
    ''' Reassigns every text field from TextBuilder.GetText with a numeric id and a second string
    ''' argument, then builds the display arrays as new instances. Because it creates new arrays on
    ''' each call, a reference taken before a later call still points to the old array.
    ''' </summary>
    Public Shared Sub LoadAllConstantLanguage()

        TextFileNotFound = TextBuilder.GetText(72, ".csv •. ")
        textNoDataTicker = TextBuilder.GetText(73, "    ")
        TextErrorField = TextBuilder.GetText(166, "    ")
        TextRegistrationsuccessfull = TextBuilder.GetText(39, "     !")
        TextRegistrationError = TextBuilder.GetText(40, "  !     .")
        TextRegisteredTo = TextBuilder.GetText(41, ":")
        ' This line and TextErrorSymbolInName use a literal instead of TextBuilder, so neither
        ' follows the text table loaded for the current language.
        TextRegisteredEMail = "   -:"
        TextErrorAddres = TextBuilder.GetText(43, ",      .")
        TextEmptyAddres = TextBuilder.GetText(44, ",     ")
        TextIntersectRange = TextBuilder.GetText(45, ",   ")
        TextTrialExpired = TextBuilder.GetText(46, "  .")
        TextTrialPeriod = TextBuilder.GetText(47, "  : ")
        TextCount = TextBuilder.GetText(4, ":")
        TextNotFieldView = TextBuilder.GetText(125, ",    .")
        TextErrorSymbolInName = ",      ^.    ."
        TextErrorEndStartDate = TextBuilder.GetText(74, ",   -  .")
        TextErrorTickerIsEmpty = TextBuilder.GetText(75, ",    ")
        TableStillBlue = TextBuilder.GetText(76, " ")
        TableStillGreen = TextBuilder.GetText(77, " ")
        TableStillYellow = TextBuilder.GetText(78, " ")
        TableStillNone = TextBuilder.GetText(79, "   ")
        textGetHistoricalData = TextBuilder.GetText(37, "   . ")
        textGetDividendData = TextBuilder.GetText(80, "   ....")
        textGetOptionData = TextBuilder.GetText(81, "   ... ")
        textRestrictionsFreeMessage = TextBuilder.GetText(167, "Free Program: You need to Buy the Software")
        textBuyFreeMessage = TextBuilder.GetText(168, "For a detailed overview of our Software please visit Sample Vendor")
        textImportFreeMessage = TextBuilder.GetText(169, "Free Program: You can not Import data from file")
        textExportFreeMessage = TextBuilder.GetText(170, "Free Program: You can not Export data from file")
        textMaxTickerCountFreeMessage = TextBuilder.GetText(171, "Free Program: You can add only three Ticker in list. You need to Buy the Software")
        textMaxDateFreeMessage = TextBuilder.GetText(172, "Free Program: You can download data only in last year. You need to Buy the Software")

        textMaxScorerRunMacrosFreeMessage = TextBuilder.GetText(173, "Free Program: You can run the VBA Macros only n times.")

        ' The order matches IndexTableStil (Blue 0, Green 1, Yellow 2, None 3), so an
        ' IndexTableStil value can be used directly as an index into this array.
        ArrayTableStill = New String() {TableStillBlue, TableStillGreen, TableStillYellow, TableStillNone}
        ' ArrayChartStillEOD has three style names, while ArrayChartStillDividend has a single
        ' entry.
        ArrayChartStillEOD = New String() {TextBuilder.GetText(122, " "), TextBuilder.GetText(123, " "), TextBuilder.GetText(124, "")}
        ArrayChartStillDividend = New String() {TextBuilder.GetText(82, "")}
        textImportListTickers = TextBuilder.GetText(174, "   «»")
        ' Only the export label gets a trailing ";" appended to its text.
        textExportListTickers = TextBuilder.GetText(126, " «»") & ";"

        ' Two entries, at indexes 0 and 1, which line up with typeChartSize and with the 0 and 1
        ' cases of LoadWithChart and its sibling functions.
        ArrayChartSize = New String() {TextBuilder.GetText(127, ""), TextBuilder.GetText(128, "")}
        ' Six entries, one per TypeWebRequest source the main window offers.
        ArrayCommentForTypeWebRequest = New String() {TextBuilder.GetText(129, "Web-"), TextBuilder.GetText(130, "Google-"), TextBuilder.GetText(131, "PiFin-"), TextBuilder.GetText(132, " (Dividends)"), TextBuilder.GetText(133, "  (, CSV)"), TextBuilder.GetText(134, "    ")}
        ' Six empty strings keep this array aligned with the six comment entries above.
        ArrayLinkForWebRequest = New String() {"", "", "", "", "", ""}
        TextErrorPeriodMovAvg = TextBuilder.GetText(135, ",   No. of Periods  .")
        ' Joins three texts with vbLf, and the third text has a vbLf inside it, so the message box
        ' shows four lines.
        TextErrorTickerCountAndActiveSheet = TextBuilder.GetText(136, ",   ,  ") & vbLf & TextBuilder.GetText(137, "    .") & vbLf &
                                             TextBuilder.GetText(138, "   ,     " & vbLf & "  .")
        textStyleChartDark = TextBuilder.GetText(139, "  ")
        textStyleChartLight = TextBuilder.GetText(140, "  ")
        ' The order matches IndexChartStill, with Dark at 0 and Light at 1.
        ArrayChartStyle = New String() {textStyleChartDark, textStyleChartLight}
        ' These six names follow the order of the first six TypeWebRequest members. WebBtcEServer,
        ' value 6, has no entry here.
        ArrayDataSource = New String() {"Yahoo! Finance", "Google Finance",
                                        "PiFinance", "Yahoo! Finance Dividends",
                                        "CBOE Options", "Yahoo! Finance Options"}

        textEndProcess = TextBuilder.GetText(141, "   ")
        textDividendDataUnavailable = TextBuilder.GetText(143, "   ")
        textHistoricalQuoteDataUnavailable = TextBuilder.GetText(142, "   ")

    End Sub

    ''' <summary>
    ''' Downloader and DownloaderDividends pass this value unchanged to
    ''' DownloaderForm.DirectionOfData.
    ''' </summary>
    Public Enum TypeDirectionOfData
        FTB
        FBT
    End Enum

    ''' <summary>
    ''' VerticalClassic is set equal to Classic, so both have the value 0 and a comparison cannot
    ''' tell them apart. Standart is 1.
    ''' </summary>
    Public Enum TypeViewOptions
        Classic
        Standart
        VerticalClassic = Classic
    End Enum

    ''' <summary>
    ''' Every DownloaderForm built below receives this value as FormLocationValue. Until it is set,
    ''' it holds the default Point (0, 0).
    ''' </summary>
    Public Shared Property LocationDownloaderForm As Point

    ''' <summary>
    ''' Passed, together with GroupNameProduct, to each cReg constructor and to both registration
    ''' forms. It is an instance field, so each manager carries its own copy.
    ''' </summary>
    Dim secredIDstring As String = "YOUR_SECRET_ID"

    Enum CreateSheet
        NewSheet
        TickerSheet
        ActiveSheet
    End Enum

    ''' <summary>
    ''' IndexStyleChartWhite is an alias for IndexStyleChartDark; both have the value 0.
    ''' </summary>
    Public Enum IndexChartStill
        IndexStyleChartDark
        IndexStyleChartLight
        IndexStyleChartWhite = IndexStyleChartDark
    End Enum

    Public Enum IndexTableStil
        IndexTableStillBlue
        IndexTableStillGreen
        IndexTableStillYellow
        IndexTableStillNone
    End Enum

    ''' <summary>
    ''' The values jump from 1 to 5, so 2 to 4 have no name. Every downloader method here sets
    ''' CandlestickChart together with DrawChart = False.
    ''' </summary>
    Public Enum TypeChartLine
        CandlestickChart
        BarChart
        LineChartOfClosePrices = 5
        LineChartOfDividendPrices = 6
    End Enum

    ''' <summary>
    ''' The declaration order fixes the values 0 to 6. ArrayDataSource and
    ''' ArrayCommentForTypeWebRequest depend on the positions of the first six members.
    ''' </summary>
    Public Enum TypeWebRequest
        WebYahooServer
        WebGoogleServer
        WebPiFinServer
        WebYahooServerDividends
        WebCboeServerOptions
        WebYahooServerOptions
        WebBtcEServer
    End Enum

    Enum typeChartSize
        typeSmall = 0
        typeNormal = 1
    End Enum

    ''' <summary>
    ''' The main and custom-update form fields belong to each manager instance, but the free-program
    ''' form field is shared. Each field is recreated when it is Nothing or its form has been
    ''' disposed.
    ''' </summary>
    Dim downloaderXLFormInstance As DownloaderXLForm

    Shared freeProgramFormInstance As FreeProgramForm

    Dim customUpdateFormInstance As CustomUpdateForm

    ''' <summary>
    ''' In free mode it only shows the purchase notice. Otherwise it asks cReg whether the product
    ''' is registered, then shows the activation dialog if not, or the registration details if so.
    ''' Both dialogs are modal, so the method returns only after the user closes them.
    ''' </summary>
    Public Sub RunRegistration()
        Try
            LoadAllConstantLanguage()

            If FreeProgram = True Then
                ViewFreeForm(textRestrictionsFreeMessage & Environment.NewLine & textBuyFreeMessage)
                Exit Sub
            End If

            'Check Registration
            Dim cRegistr As EncryptData.cReg
            Dim CheckReg As Boolean
            ' The With initializer sets GroupProduct after construction but before IsRegistered
            ' runs, so the check uses this manager's GroupProduct.
            cRegistr = New EncryptData.cReg(GroupNameProduct, secredIDstring) With {.GroupProduct = Me.GroupProduct}
            CheckReg = cRegistr.IsRegistered()

            If CheckReg = False Then
                ' The activation form receives the same identifiers used for the check above, so
                ' what it registers matches what IsRegistered reads.
                Dim RunActivate As New RegistrationForm.RegistrationForm With {.GroupNameProduct = GroupNameProduct,
                                                                               .GroupProduct = GroupProduct,
                                                                               .secredIDstring = secredIDstring,
                                                                               .TextErrorField = TextErrorField,
                                                                               .TextRegistrationError = TextRegistrationError,
                                                                               .TextRegistrationSuccessfull = TextRegistrationsuccessfull,
                                                                               .TextTitleProject = "DownloaderXL Package"
                                                                               }

                RunActivate.ShowDialog()
                RunActivate = Nothing
            Else
                ' The name and e-mail read from cReg are each joined to their label text with
                ' three spaces, and the included-modules text comes from cReg as well.
                Dim RunActivate As New RegistrationForm.RegistrationInfoForm With {.GroupNameProduct = Me.GroupNameProduct,
                                                                                   .GroupProduct = Me.GroupProduct,
                                                                                   .secredIDstring = secredIDstring,
                                                                                   .TextErrorField = TextErrorField,
                                                                                   .TextRegistrationError = TextRegistrationError,
                                                                                   .TextRegistrationSuccessfull = TextRegistrationsuccessfull,
                                                                                   .TextTitleProject = "DownloaderXL Package",
                                                                                   .TextRegisteredTo = TextRegisteredTo & "   " & cRegistr.RegisteredName,
                                                                                   .TextEmail = TextRegisteredEMail & "   " & cRegistr.RegisteredEmail,
                                                                                   .TextIncludedModules = cRegistr.ShowRegistrationInformationGroupProduct()
                                                      }
                RunActivate.ShowDialog()
                RunActivate = Nothing
            End If
            cRegistr = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shown is ByRef with a default of Nothing, which for Boolean means False. Whatever the
    ''' updater assigns to it reaches a caller that passed a variable.
    ''' </summary>
    Public Sub RunAutoupdate(Optional ByRef Shown As Boolean = Nothing)
        Try
            ' The flag is written back and saved after the update call. If that call changes
            ' Enabled through a by-reference parameter, the change persists; otherwise the save
            ' stores the same value again.
            Dim Enabled As Boolean = My.Settings.CheckBoxAutomatically

            ' The version, download and news addresses and the registry path are all built from
            ' GroupNameProduct. The registry path is the same Update key that PathToFolderAllFiles
            ' reads.
            Dim autoUp As New AboutLibrary.AutoUpdate With {.URLHomeVersion = "http://www.vendor.example/XL/upgrade/" & GroupNameProduct & "/ver.txt",
                                                            .URLHomeDownload = "http://www.vendor.example/XL/download.htm",
                                                            .URLHomeNews = "http://www.vendor.example/XL/news.htm",
                                                            .NameProduct = GroupNameProduct,
                                                            .RegistryKeyPath = "Software\" & GroupNameProduct & "\Update",
                                                            .KeyReestr = "CheckDate"
             }
            autoUp.RunAutoupdate(Enabled, Shown)
            autoUp = Nothing

            Dim s = My.MySettings.Default
            s.CheckBoxAutomatically = Enabled
            s.Save()
            s = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gates the main window on the licence state, seeds the grid list on first run, shows or
    ''' reuses the window, then runs the update check.
    ''' </summary>
    Sub RunManager()
        Dim cRegistr As EncryptData.cReg
        LoadAllConstantLanguage()

        If FreeProgram = True Then
            ' Worked example with the limit of 5: starting from 0, the first five calls only raise
            ' the counter to 5. On the sixth call the test 5 < 5 fails, so the counter resets to 0
            ' and the notice is shown. The notice therefore appears on every sixth call.
            If Not CountNotViewFreeForm < maxCountNotViewFreeForm Then
                CountNotViewFreeForm = 0
                ViewFreeForm(textRestrictionsFreeMessage & Environment.NewLine & textBuyFreeMessage)
            Else
                CountNotViewFreeForm += 1
            End If
        Else
            cRegistr = New EncryptData.cReg(GroupNameProduct, secredIDstring)
            ' For a trial whose RestDays is 0 or negative, it shows the expiry text, opens
            ' registration and exits without opening the window. Otherwise it shows the remaining
            ' days and continues.
            If cRegistr.IsTrial Then
                If cRegistr.RestDays <= 0 Then
                    MsgBox(TextTrialExpired, MsgBoxStyle.Information, String.Empty)
                    RunRegistration()
                    Exit Sub
                Else
                    MsgBox(TextTrialPeriod & cRegistr.RestDays, MsgBoxStyle.Information, String.Empty)
                End If
            Else
                ' A non-trial licence whose AllowedOptions is neither 32 nor 96 also goes through
                ' the remaining-days check. The values 32 and 96 skip both messages.
                If Not ((cRegistr.AllowedOptions = 32) Or (cRegistr.AllowedOptions = 96)) Then

                    If cRegistr.RestDays <= 0 Then
                        MsgBox(TextTrialExpired, MsgBoxStyle.Information, String.Empty)
                        RunRegistration()
                        Exit Sub
                    Else
                        MsgBox(TextTrialPeriod & cRegistr.RestDays, MsgBoxStyle.Information, String.Empty)
                    End If

                End If
            End If
        End If

        ' The OneStartSearchXL flag is cleared and saved straight after seeding, so the seed runs
        ' only once for each settings store.
        With My.MySettings.Default
            If .OneStartSearchXL = True Then
                LoadFieldsOneStartSearchXL()
                .OneStartSearchXL = False
                .Save()
            End If
        End With

        ' A single window is kept for each manager, so repeated calls show the same instance. A
        ' new one is built only when the field is empty or the user closed and disposed the old
        ' window.
        If downloaderXLFormInstance Is Nothing Then downloaderXLFormInstance = New DownloaderXLForm
        If downloaderXLFormInstance.IsDisposed Then downloaderXLFormInstance = New DownloaderXLForm
        downloaderXLFormInstance.Show()
        ' Runs after Show because Show is modeless, so the update check happens while the window
        ' is open, with Shown left at its default.
        RunAutoupdate()
    End Sub

    ''' <summary>
    ''' Replaces the saved grid list with a one-element list holding a single formula string. This
    ''' is the list that LoadValueDataGridView later puts into the grid.
    ''' </summary>
    Public Shared Sub LoadFieldsOneStartSearchXL()
        With My.MySettings.Default
            .ArrayDataGridView = ArrayListWithoutNull(New String() {"=RTD(""adxpgd"",,""Nation"")"})
        End With
    End Sub

    ''' <summary>
    ''' Copies only the non-empty strings into a new ArrayList; for example {"A", "", Nothing, "B"}
    ''' becomes ["A", "B"]. A Nothing array makes For Each throw, and the catch then returns
    ''' Nothing.
    ''' </summary>
    Private Shared Function ArrayListWithoutNull(ByRef values As String()) As ArrayList
        Try
            Dim arrayExport As New ArrayList
            Dim ValueString As String

            For Each ValueString In values
                If Not String.IsNullOrEmpty(ValueString) Then
                    arrayExport.Add(ValueString)
                End If
            Next
            Return arrayExport
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same gating as RunManager and shares the CountNotViewFreeForm counter with it, so
    ''' calls to both count toward the same notice. It does not seed the first-run list.
    ''' </summary>
    Sub RunCustomUpdate()
        Dim cRegistr As EncryptData.cReg

        LoadAllConstantLanguage()

        If FreeProgram = True Then
            If Not CountNotViewFreeForm < maxCountNotViewFreeForm Then
                CountNotViewFreeForm = 0
                ViewFreeForm(textRestrictionsFreeMessage & Environment.NewLine & textBuyFreeMessage)
            Else
                CountNotViewFreeForm += 1
            End If
        Else
            cRegistr = New EncryptData.cReg(GroupNameProduct, secredIDstring)
            If cRegistr.IsTrial Then
                If cRegistr.RestDays <= 0 Then
                    MsgBox(TextTrialExpired, MsgBoxStyle.Information, String.Empty)
                    RunRegistration()
                    Exit Sub
                Else
                    MsgBox(TextTrialPeriod & cRegistr.RestDays, MsgBoxStyle.Information, String.Empty)
                End If
            Else
                If Not ((cRegistr.AllowedOptions = 32) Or (cRegistr.AllowedOptions = 96)) Then

                    If cRegistr.RestDays <= 0 Then
                        MsgBox(TextTrialExpired, MsgBoxStyle.Information, String.Empty)
                        RunRegistration()
                        Exit Sub
                    Else
                        MsgBox(TextTrialPeriod & cRegistr.RestDays, MsgBoxStyle.Information, String.Empty)
                    End If
                End If
            End If
        End If
        If customUpdateFormInstance Is Nothing Then customUpdateFormInstance = New CustomUpdateForm
        If customUpdateFormInstance.IsDisposed Then customUpdateFormInstance = New CustomUpdateForm
        customUpdateFormInstance.Show()
        RunAutoupdate()
    End Sub

    Public Shared Property ErrorDescriptorRange2ArraySingle As String

    ''' <summary>
    ''' Returns True when Excel resolves the text as a Range. For example "A1:B2" gives True, while
    ''' text that Range rejects raises an exception and gives False.
    ''' </summary>
    Public Shared Function CheckRangeAddress(ByRef FieldRange As String) As Boolean
        Dim isValid = False
        If Not GetResultExceptionFromAddressRange(FieldRange) Then
            isValid = True
        End If

        Return isValid

    End Function

    ''' <summary>
    ''' The result is inverted: False means the Range call succeeded, and True means any exception.
    ''' That includes MyExcel being Nothing, so a missing Excel reference makes CheckRangeAddress
    ''' return False.
    ''' </summary>
    Private Shared Function GetResultExceptionFromAddressRange(ByRef rangeAddress As String) As Boolean
        Try
            Dim Enabled As Boolean = True
            Dim rgTmp As Microsoft.Office.Interop.Excel.Range
            rgTmp = MyExcelProperties.MyExcel.Range(rangeAddress)

            Enabled = False
            Return Enabled
        Catch ex As Exception
            Dim Enabled = True
            Return Enabled
        End Try
    End Function

    ''' <summary>
    ''' Converts the reference to A1 style, strips any workbook prefix, takes the sheet name before
    ''' "!" or else the active sheet, and returns the range's first and last cells as relative
    ''' addresses. Exceptions are not caught and reach the caller; on success it returns True.
    ''' </summary>
    Public Shared Function SplitRangeReference(app As Microsoft.Office.Interop.Excel.Application,
                                               Reference As String,
                                               Optional ByRef SheetName As String = Nothing,
                                               Optional ByRef FirstCell As String = Nothing,
                                               Optional ByRef LastCell As String = Nothing) As Boolean

        Reference = ConvertR1C1toA1(app, Reference)

        Dim WBName As String
        Dim pos As Long = 0

        ' Example: "'[Book1.xlsx]Sheet 1'!$A$1:$C$5" splits at "]", leaving "Sheet 1'!$A$1:$C$5".
        ' When there is no "]", pos is 0 and Right keeps the whole string.
        pos = InStr(Reference, "]", CompareMethod.Text)
        If pos > 0 Then WBName = Left(Reference, pos)
        Reference = Strings.Right(Reference, Reference.Length - pos)

        pos = InStr(Reference, "!", CompareMethod.Text)
        If pos > 0 Then
            ' The single quotes left from the prefix are removed, so the example gives "Sheet 1".
            ' Without a "!", the name of the active workbook's active sheet is used instead.
            SheetName = Left(Reference, pos - 1)
            SheetName = Replace(SheetName, "'", String.Empty)
        Else
            SheetName = CStr(app.ActiveWorkbook.ActiveSheet.Name)
        End If

        Dim rngReference As Microsoft.Office.Interop.Excel.Range
        ' The remainder, with its sheet part still attached, is what Excel resolves here.
        rngReference = app.Range(Reference)

        With rngReference
            ' With both flags False, the addresses come back relative. For "$A$1:$C$5", Rows.Count
            ' is 5 and Columns.Count is 3, so FirstCell is "A1" and LastCell is Cells(5, 3), which
            ' is "C5".
            FirstCell = .Cells(1, 1).Address(RowAbsolute:=False, ColumnAbsolute:=False)
            Dim rowCount As Long = .Rows.Count
            Dim columnCount As Long = .Columns.Count
            LastCell = .Cells(rowCount, columnCount).Address(RowAbsolute:=False, ColumnAbsolute:=False)
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns the input unchanged unless Excel is in R1C1 style. In that case it converts with
    ''' ConvertFormula, for example "R1C1:R5C3" to "$A$1:$C$5", and cuts off everything up to the
    ''' first "]". The input is assigned first, so a failed conversion returns the original text.
    ''' </summary>
    Public Shared Function ConvertR1C1toA1(app As Microsoft.Office.Interop.Excel.Application, iAddress As String) As String
        On Error GoTo L0
        ConvertR1C1toA1 = iAddress
        If app.ReferenceStyle = Microsoft.Office.Interop.Excel.XlReferenceStyle.xlR1C1 Then
            ConvertR1C1toA1 = CStr(app.ConvertFormula(iAddress, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlR1C1, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1))
            Dim i As Integer = InStr(1, ConvertR1C1toA1, "]", CompareMethod.Text)
            If i > 0 Then ConvertR1C1toA1 = Mid(ConvertR1C1toA1, i + 1)
        End If

' This label is reached both on normal completion and on error. Err.Clear resets the error state
' so it does not leak to the caller.
L0:
        Err.Clear()
    End Function

    ''' <summary>
    ''' Rebuilds the grid from the list, one first-column row per non-empty entry. The label counts
    ''' every list entry, so {"A", "", "B"} gives two rows with a count of 3. A Nothing list throws
    ''' in For Each, which sets the label to 0 and returns False.
    ''' </summary>
    Public Shared Function LoadValueDataGridView(ByRef myDataGridView As DataGridView,
                                                 ByRef myArrayDataGridView As ArrayList,
                                                 ByRef myLabelCount As Label) As Boolean
        Try
            With myDataGridView
                .Rows.Clear()
                For Each ticker As String In myArrayDataGridView
                    If Not String.IsNullOrEmpty(ticker) Then
                        .Rows.Add(ticker)
                    End If
                Next

                myLabelCount.Text = TextCount & myArrayDataGridView.Count

            End With
            Return True
        Catch ex As Exception
            myLabelCount.Text = TextCount & "0"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the value in column indexColumn of the current row. When AllowUserToAddRows is set,
    ''' the last row is the empty new-row placeholder and is excluded. Example: with RowCount 4,
    ''' data is in rows 0 to 2, so a current row of 3 sets the label to Nothing.
    ''' </summary>
    Public Shared Sub PozitionDataGridView(ByRef myDataGridView As DataGridView,
    ByRef myLabel As Label, Optional indexColumn As Integer = 0)
        Dim s As Integer
        Dim result1 As String = Nothing
        Dim allRowsPlusLastNullRow As Integer = 0
        With myDataGridView
            allRowsPlusLastNullRow = CInt(IIf(.AllowUserToAddRows = True, 1, 0))
            If Not .RowCount <= allRowsPlusLastNullRow Then
                s = .CurrentCell.RowIndex
                If s >= 0 And s + allRowsPlusLastNullRow < .RowCount Then
                    s = .CurrentCell.RowIndex
                    result1 = CStr(.Item(indexColumn, s).Value)
                Else
                    result1 = Nothing
                End If
                myLabel.Text = result1
            Else
                myLabel.Text = result1
            End If
        End With
    End Sub

    ''' <summary>
    ''' The count leaves out the new-row placeholder. With AllowUserToAddRows and 4 rows it shows 3;
    ''' without it, 4 rows show 4.
    ''' </summary>
    Public Shared Sub DataGridCount(ByRef myDataGridView As DataGridView, ByRef myLabel As Label)
        Try
            With myDataGridView
                Dim allRowsPlusLastNullRow as Integer = 0
                allRowsPlusLastNullRow = CInt(IIf(.AllowUserToAddRows = True, 0, 1))
                myLabel.Text = TextCount & (.Rows.Count - 1 + allRowsPlusLastNullRow)
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DownloaderXL Package")
        End Try
    End Sub

    ''' <summary>
    ''' All four buttons share one flag, which is True only when the first cell of the first row has
    ''' a value. An empty grid or a blank first cell disables them all, and an exception leaves them
    ''' unchanged.
    ''' </summary>
    Public Shared Sub EnableGrourButtomDataGridView(ByRef myDataGridView As DataGridView,
                                        ByRef ButtonUp As Button,
                                        ByRef ButtonDown As Button,
                                        ByRef ButtonDel As Button,
                                        ByRef ButtonDellAll As Button)

        Try
            Dim Enabled As Boolean = False
            Dim value As String = Nothing
            With myDataGridView

                If .Rows.Count >= 1 Then
                    value = CStr(.Item(0, 0).Value)
                    If Not String.IsNullOrEmpty(value) Then
                        Enabled = True
                    Else
                        Enabled = False
                    End If

                End If
            End With

            ButtonUp.Enabled = Enabled
            ButtonDown.Enabled = Enabled
            ButtonDel.Enabled = Enabled
            ButtonDellAll.Enabled = Enabled
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reverses LoadValueDataGridView by collecting the first-column value of each row in order.
    ''' Blank cells, including the new-row placeholder, are skipped, and a failure returns Nothing.
    ''' </summary>
    Public Shared Function SaveValueDataGridView(ByRef myDataGridView As DataGridView) As ArrayList
        Try
            Dim tickers As New ArrayList
            Dim value As String = Nothing
            With myDataGridView
                For s As Integer = 1 To .Rows.Count
                    value = CStr(.Item(0, s - 1).Value)
                    If Not String.IsNullOrEmpty(value) Then
                        tickers.Add(value)
                    End If
                Next
            End With
            Return tickers
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only a row that is not the top row (s &gt; 0) and not the last row (s + 1 &lt; RowCount)
    ''' moves. Example: with RowCount 4 and the current row at 2, the value moves to row 1 and that
    ''' row becomes current. Only the first-column value is carried over.
    ''' </summary>
    Public Shared Sub DataGridViewUp(ByRef myDataGridView As DataGridView)
        With myDataGridView
            If Not .RowCount <= 0 Then
                Dim s As Integer
                Dim Result As String
                s = .CurrentCell.RowIndex
                If s > 0 And s + 1 < .RowCount Then
                    Result = .Item(0, s).Value.ToString
                    .Rows.RemoveAt(s)
                    .Rows.Insert(CInt(IIf(s > 0, s - 1, 0)), Result)
                    .CurrentCell = .Rows(s - 1).Cells(0)
                    .Rows(s - 1).Selected = True
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The row below the current one must not be the last row. Example: with RowCount 4, current
    ''' row 1 moves to 2 because 4 &gt; 3, but current row 2 stays because 4 &gt; 4 is False.
    ''' </summary>
    Public Shared Sub DataGridViewDown(ByRef myDataGridView As DataGridView)
        With myDataGridView
            If Not .RowCount <= 0 Then
                Dim s As Integer
                Dim Result As String
                s = .CurrentCell.RowIndex
                If s >= 0 And .RowCount > s + 2 Then
                    Result = .Item(0, s).Value.ToString
                    .Rows.RemoveAt(s)
                    .Rows.Insert(s + 1, Result)
                    .CurrentCell = .Rows(s + 1).Cells(0)
                    .Rows(s + 1).Selected = True
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The last row is never removed. Example: with RowCount 4, removing current row 1 leaves
    ''' RowCount 3, and because 3 &gt; 2 the row now at index 1 is selected.
    ''' </summary>
    Public Shared Sub DataGridViewDel(ByRef myDataGridView As DataGridView)
        With myDataGridView
            If .RowCount > 1 Then
                Dim s As Integer
                s = .CurrentCell.RowIndex
                If s + 1 < .RowCount Then
                    .Rows.RemoveAt(s)
                    If s >= 0 And .RowCount > s + 1 Then
                        .CurrentCell = .Rows(s).Cells(0)
                        .Rows(s).Selected = True
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' After Clear the only row left is the new-row placeholder, so selecting Rows(0) relies on
    ''' AllowUserToAddRows being True.
    ''' </summary>
    Public Shared Sub DataGridViewDelAll(ByRef myDataGridView As DataGridView)
        With myDataGridView
            If .RowCount > 1 Then
                .Rows.Clear()
                .CurrentCell = .Rows(0).Cells(0)
                .Rows(0).Selected = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Blank entries are dropped before indexing, so positions shift. For example, {"a", "", "b"}
    ''' gives items a and b, index 1 selects "b", and index 2 is out of range and falls back to "a".
    ''' An empty result leaves Text as it was.
    ''' </summary>
    Public Shared Sub LoadComboBox(ByRef myComboBox As ComboBox,
                                   ByRef myArray As String(),
                                   ByRef myIndexPozition As Integer)
        With myComboBox
            Dim s As String
            .Items.Clear()
            If Not myArray Is Nothing Then
                For Each s In myArray
                    If Not String.IsNullOrEmpty(s) Then
                        .Items.Add(s)
                    End If
                Next
            End If
            If myIndexPozition > -1 And myIndexPozition <= (.Items.Count - 1) Then
                .Text = .Items(myIndexPozition).ToString
            Else
                If .Items.Count > 0 Then
                    .Text = .Items(0).ToString
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens a one-off modal DownloaderForm for a single ticker. The title joins the periodicity
    ''' and output type (spaces removed), the dates in MM/dd/yyyy form and the source name, then
    ''' adds text 83; for example "Daily" and "All Fields" give "Daily, AllFields, &lt;start&gt; -
    ''' &lt;end&gt;, &lt;source&gt;".
    ''' </summary>
    Public Shared Sub Downloader(Ticker As String, TypeServer As TypeWebRequest,
                                 StartDate As Date, EndDate As Date,
                                 Periodicity As String,
                                 FieldsOutputs As String,
                                 TypeOutput As String,
                                 TypeDirection As TypeDirectionOfData,
                                 StartAddress As String,
                                 Optional ByVal StyleTableExcel As IndexTableStil = IndexTableStil.IndexTableStillBlue,
                                 Optional ByVal SheetNameRunVBAMacros As String = Nothing)
        Try
            LoadAllConstantLanguage()
            Dim titleTicker As String = Nothing
            Dim newForm As New DownloaderForm
            With newForm
                Dim myArrayTicker As New ArrayList
                ' An empty ticker still opens the form, but with an empty ticker list.
                If Not String.IsNullOrEmpty(Ticker) Then myArrayTicker.Add(Ticker)
                .TickerArrayList = myArrayTicker
                .startDate = StartDate
                .endDate = EndDate
                .periodicity = Periodicity
                titleTicker = Replace(Periodicity, " ", String.Empty) & ", "
                titleTicker &= Replace(TypeOutput, " ", String.Empty) & ", "
                titleTicker &= Format(StartDate, "MM/dd/yyyy") & " - " & Format(EndDate, "MM/dd/yyyy") & ", "

                ' Only the three quote servers are matched. Any other value leaves WebRequest
                ' unassigned here and adds no source name to the title.
                Select Case TypeServer
                    Case TypeWebRequest.WebYahooServer
                        .WebRequest = TypeWebRequest.WebYahooServer
                        titleTicker &= "Yahoo! Finance"
                    Case TypeWebRequest.WebGoogleServer
                        .WebRequest = TypeWebRequest.WebGoogleServer
                        titleTicker &= "Google Finance"
                    Case TypeWebRequest.WebPiFinServer
                        .WebRequest = TypeWebRequest.WebPiFinServer
                        titleTicker &= "PiFinance"
                End Select

                titleTicker &= TextBuilder.GetText(83, "")
                .FieldsOutputToSheet = FieldsOutputs

                .addressOutput = StartAddress
                .PrefixSheetName = Nothing
                .DecimalPlaceFormat = My.Settings.DownloadDecimalPlaces
                .DirectionOfData = TypeDirection
                .StyleTableExcel = StyleTableExcel
                .DrawChartType = TypeChartLine.CandlestickChart
                .DrawChart = False
                .TitleTicker = titleTicker
                .SheetNameRunVBAMacros = SheetNameRunVBAMacros
                ' Only this launcher sets RunFormDownloaderXL, to False; the dividend and option
                ' launchers leave it alone.
                .RunFormDownloaderXL = False
                .FormLocationValue = LocationDownloaderForm
                .ShowDialog()
            End With
            ' ShowDialog blocks until the user closes the form, so disposing it here is safe. Any
            ' exception along the way is swallowed.
            newForm.Dispose()
            newForm = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' WebRequest is always set to the dividend source, whatever TypeServer is passed. The title
    ''' has dates and the source but no periodicity.
    ''' </summary>
    Public Shared Sub DownloaderDividends(Ticker As String, StartDate As Date, EndDate As Date,
                                      FieldsOutputs As String,
                                      TypeDirection As TypeDirectionOfData,
                                      StartAddress As String,
                                      Optional ByVal TypeServer As TypeWebRequest = TypeWebRequest.WebYahooServerDividends,
                                      Optional ByVal StyleTableExcel As IndexTableStil = IndexTableStil.IndexTableStillBlue,
                                      Optional ByVal SheetNameRunVBAMacros As String = Nothing)
        Try
            LoadAllConstantLanguage()
            Dim titleTicker As String = Nothing
            Dim newForm As New DownloaderForm
            With newForm
                Dim myArrayTicker As New ArrayList
                If Not String.IsNullOrEmpty(Ticker) Then myArrayTicker.Add(Ticker)
                .TickerArrayList = myArrayTicker
                .startDate = StartDate
                .endDate = EndDate
                .periodicity = Nothing
                ' titleTicker starts as Nothing, and VB concatenation treats Nothing as an empty
                ' string, so the title begins with the start date.
                titleTicker = titleTicker & Format(StartDate, "MM/dd/yyyy") & " - " & Format(EndDate, "MM/dd/yyyy") & ", "
                .WebRequest = DownloaderXLManager.TypeWebRequest.WebYahooServerDividends
                titleTicker &= "Yahoo! Finance"
                titleTicker &= TextBuilder.GetText(83, "")
                .FieldsOutputToSheet = FieldsOutputs

                .addressOutput = StartAddress
                .PrefixSheetName = Nothing
                .DecimalPlaceFormat = My.Settings.DownloadDecimalPlaces
                .DirectionOfData = TypeDirection
                .StyleTableExcel = StyleTableExcel
                .DrawChartType = TypeChartLine.CandlestickChart
                .DrawChart = False
                .TitleTicker = titleTicker
                .SheetNameRunVBAMacros = SheetNameRunVBAMacros
                .FormLocationValue = LocationDownloaderForm
                .ShowDialog()
            End With
            newForm.Dispose()
            newForm = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The title is just the ticker, and no dates or periodicity are set. The result goes to A1 by
    ''' default, and ViewOptions sets the form's layout.
    ''' </summary>
    Public Shared Sub DownloaderOptions(Ticker As String,
                                        Optional ByVal TypeServer As TypeWebRequest = TypeWebRequest.WebYahooServerOptions,
                                        Optional ByVal StartAddress As String = "A1",
                                        Optional ByVal StyleTableExcel As IndexTableStil = IndexTableStil.IndexTableStillBlue,
                                        Optional ByVal SheetNameRunVBAMacros As String = Nothing,
                                        Optional ByVal ViewOptions As TypeViewOptions = TypeViewOptions.Classic)
        Dim titleTicker As String = Nothing
        Try
            LoadAllConstantLanguage()
            Dim newForm As New DownloaderForm
            With newForm

                Dim myArrayTicker As New ArrayList
                If Not String.IsNullOrEmpty(Ticker) Then myArrayTicker.Add(Ticker)
                .TickerArrayList = myArrayTicker
                ' Nothing &= Ticker yields the ticker text, or an empty string when Ticker is
                ' Nothing.
                titleTicker &= Ticker
                .WebRequest = TypeServer
                .addressOutput = StartAddress
                .PrefixSheetName = Nothing
                .DecimalPlaceFormat = My.Settings.DownloadDecimalPlaces
                .StyleTableExcel = StyleTableExcel
                .DrawChartType = TypeChartLine.CandlestickChart
                .DrawChart = False
                .TitleTicker = titleTicker
                .SheetNameRunVBAMacros = SheetNameRunVBAMacros
                .typeViewOptions = ViewOptions
                .FormLocationValue = LocationDownloaderForm
                .ShowDialog()

            End With
            newForm.Dispose()
            newForm = Nothing
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Index 0 (small) gives 370 wide by 210 high, title font 12 and legend 10. Index 1 (normal)
    ''' gives 600 by 280, title 16 and legend 12. Any other index falls back to the small values.
    ''' </summary>
    Public Shared Function LoadWithChart(ByRef ChartSize As Integer) As Double
        Select Case ChartSize
            Case 0
                Return 370.0
            Case 1
                Return 600.0
            Case Else
                Return 370.0
        End Select
    End Function

    Public Shared Function LoadHeightChart(ByRef ChartSize As Integer) As Double
        Select Case ChartSize
            Case 0
                Return 210.0
            Case 1
                Return 280.0
            Case Else
                Return 210.0
        End Select
    End Function

    Public Shared Function LoadTitleChartSize(ByRef ChartSize As Integer) As Integer
        Select Case ChartSize
            Case 0
                Return 12
            Case 1
                Return 16
            Case Else
                Return 12
        End Select
    End Function

    Public Shared Function LoadLegendChartSize(ByRef ChartSize As Integer) As Integer
        Select Case ChartSize
            Case 0
                Return 10
            Case 1
                Return 12
            Case Else
                Return 10
        End Select
    End Function

    ''' <summary>
    ''' Reads PathDowloandFiles under the current user's Software\&lt;GroupNameProduct&gt;\Update
    ''' key. A missing key or an empty value falls back to the user's Documents folder.
    ''' </summary>
    Public Shared Function PathToFolderAllFiles() As String
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & GroupNameProduct & "\Update")
        If Not regKey Is Nothing Then
            Dim result As String = CStr(regKey.GetValue("PathDowloandFiles"))
            regKey.Close()
            If Not String.IsNullOrEmpty(result) Then
                Return result
            Else
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If
        Else
            Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
    End Function

    ''' <summary>
    ''' Shows the notice modally with the given text, then sets the shared field to Nothing, so each
    ''' call builds a fresh form. Failures are swallowed, so a caller cannot tell whether the notice
    ''' appeared.
    ''' </summary>
    Public Shared Sub ViewFreeForm(Optional ByVal textWarningMessage As String = Nothing)
        Try
            If freeProgramFormInstance Is Nothing Then freeProgramFormInstance = New FreeProgramForm
            If freeProgramFormInstance.IsDisposed Then freeProgramFormInstance = New FreeProgramForm
            With freeProgramFormInstance
                .GetLabelWarningMessage().Text = textWarningMessage
                .ShowDialog()
            End With
            freeProgramFormInstance = Nothing
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
