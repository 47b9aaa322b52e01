Imports System.Windows.Forms
Imports RefEditControl
Imports System.Drawing
Imports office = Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop
Imports System.Runtime.InteropServices
Namespace DownloaderXLLibrary
Partial Public Class DownloaderXLForm
    Inherits System.Windows.Forms.Form

    '
    Private Sub DownloadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartButton.Click
        '
        Dim titleText As String = Nothing
        Dim downloadDialog As DownloaderForm = Nothing
        '
        If Not ValidateRefEditNotEmpty(RangeRefEdit) Then Exit Sub
        ' The checks run in a fixed order and the handler returns at the first one that fails, so
        ' a later check runs only after every earlier one has passed. The range reference is
        ' tested for emptiness before its address is tested.
        If Not ValidateRangeAddress(RangeRefEdit) Then Exit Sub

        If Not ValidateFieldSelection() Then Exit Sub
        If Not ValidateSingleTickerSheet() Then Exit Sub
        ' The text checked here is also written to My.Settings.SeparatorForOption just before the
        ' dialog opens, so no value is stored until this check has passed.
        If Not ValidateNameCharacters(TickerTextBox.Text) Then Exit Sub
        ' Only indices 0 to 3 check the date range; the two options types skip it.
        Select Case SchedulePresetCombo.SelectedIndex
            ' A SelectedIndex of -1, when no download type is chosen, matches no case and also
            ' skips the date check.
            Case 0, 1, 2, 3
                If Not ValidateDateRange() Then Exit Sub
        End Select
        
        ' The grid is checked here before ReadTickerList turns its first column into the dialog's
        ' ticker list below.
        If Not ValidateTickerList(QueueGrid) Then Exit Sub
        If Not ValidateMovingAveragePeriod() Then Exit Sub

        '---------------------------------------
        ' we take date for Window header
        titleText = Nothing
        '
        downloadDialog = New DownloaderForm
        ' The dialog opens at this form's left edge and 150 pixels lower. For example, a form at
        ' (200, 100) places the dialog at (200, 250).
        downloadDialog.FormLocationValue = New System.Drawing.Point(Me.Location.X, Me.Location.Y + 150)
        ' ReadTickerList returns Nothing if reading the grid throws, so TickerArrayList can be
        ' Nothing even after the list check has passed.
        downloadDialog.TickerArrayList = ReadTickerList(QueueGrid)
        ' startDate takes the EndDatePicker value and endDate the StartDatePicker value. The title
        ' line below uses the same order.
        downloadDialog.startDate = EndDatePicker.Value
        downloadDialog.endDate = StartDatePicker.Value


        downloadDialog.SheetNameRunVBAMacros = Nothing


        ' Periodicity is set only for indices 0 and 1; the other types keep the dialog's default.
        ' The label loses its " : " separator, so a label "Weekly : " gives "Weekly".
        If ThreadAutoRadio.Checked Then
            ' titleText starts as Nothing. VB string concatenation with + treats it as empty, so
            ' the first label appended becomes the start of the title.
            Select Case SchedulePresetCombo.SelectedIndex
                Case 0
                    downloadDialog.periodicity = "d"
                    titleText = titleText + Replace(ThreadAutoRadio.Text.ToString, " : ", String.Empty) + vbLf
                Case 1
                    downloadDialog.periodicity = "b"
                    titleText = titleText + Replace(ThreadAutoRadio.Text.ToString, " : ", String.Empty) + vbLf
                Case 2
                    titleText = titleText + Replace(ThreadAutoRadio.Text.ToString, " : ", String.Empty) + vbLf
            End Select
        End If

        ' The three radio blocks are separate Ifs. Each checked radio appends its own line, and
        ' the last one that sets periodicity wins.
        If ThreadMultiRadio.Checked Then
            ' For index 2, ApplyDownloadTypeLayout disables this radio and moves a check on it to
            ' ThreadAutoRadio. Index 1 keeps it enabled.
            Select Case SchedulePresetCombo.SelectedIndex
                Case 0
                    downloadDialog.periodicity = "w"
                    titleText = titleText + Replace(ThreadMultiRadio.Text.ToString, " : ", String.Empty) + vbLf
                Case 1
                    downloadDialog.periodicity = "w"
                    titleText = titleText + Replace(ThreadMultiRadio.Text.ToString, " : ", String.Empty) + vbLf
                Case 2
                    titleText = titleText + Replace(ThreadAutoRadio.Text.ToString, " : ", String.Empty) + vbLf
            End Select
        End If

        If ThreadSingleRadio.Checked Then
            ' ApplyDownloadTypeLayout disables this radio for indices 1 and 2. When the radio was
            ' checked, the layout moves the check to ThreadAutoRadio.
            Select Case SchedulePresetCombo.SelectedIndex
                Case 0
                    downloadDialog.periodicity = "m"
                    titleText = titleText + Replace(ThreadSingleRadio.Text.ToString, " : ", String.Empty) + vbLf
                Case 1
                    downloadDialog.periodicity = "b"
                    titleText = titleText + Replace(ThreadAutoRadio.Text.ToString, " : ", String.Empty) + vbLf
                Case 2
                    titleText = titleText + Replace(ThreadAutoRadio.Text.ToString, " : ", String.Empty) + vbLf
            End Select
        End If

        ' A source radio adds its text only while it is enabled. The layout disables both radios
        ' for dividends (index 3), so dividend titles carry no date-mode line.
        If SourceRadioTwo.Enabled Then
            If SourceRadioTwo.Checked = True Then titleText = titleText + SourceRadioTwo.Text + vbLf
        End If
        If SourceRadioOne.Enabled Then
            If SourceRadioOne.Checked = True Then titleText = titleText + SourceRadioOne.Text + vbLf
        End If
        '
        titleText = titleText + Format(EndDatePicker.Value, "MM/dd/yyyy") + " to " + Format(StartDatePicker.Value, "MM/dd/yyyy") + vbLf
        '
        Select Case SchedulePresetCombo.SelectedIndex
            ' The combo index maps one to one onto the request type. An index of -1 matches no
            ' case and leaves WebRequest at the dialog's default, and the chart-type choice below
            ' is then made from that default.
            Case 0
                downloadDialog.WebRequest = DownloaderXLManager.TypeWebRequest.WebYahooServer
            Case 1
                downloadDialog.WebRequest = DownloaderXLManager.TypeWebRequest.WebGoogleServer
            Case 2
                downloadDialog.WebRequest = DownloaderXLManager.TypeWebRequest.WebPiFinServer
            Case 3
                downloadDialog.WebRequest = DownloaderXLManager.TypeWebRequest.WebYahooServerDividends
            Case 4
                downloadDialog.WebRequest = DownloaderXLManager.TypeWebRequest.WebCboeServerOptions
            Case 5
                downloadDialog.WebRequest = DownloaderXLManager.TypeWebRequest.WebYahooServerOptions
        End Select
        '
        titleText = titleText + SchedulePresetCombo.Text + vbLf

        '
        downloadDialog.FieldsOutputToSheet = BuildSelectedColumns()
        '
        downloadDialog.addressOutput = RangeRefEdit.RefEditValue
        '
        If SelectedRangeRadio.Checked Then
            ' If none of the three radios is checked, CreateNewSheet keeps the value the dialog
            ' starts with.
            downloadDialog.CreateNewSheet = DownloaderXLManager.CreateSheet.ActiveSheet
        ElseIf AllSheetsRadio.Checked Then
            ' UpdateFormatControls enables UrlTextBox only for this radio and ActiveSheetRadio.
            ' Its text is still passed as PrefixSheetName for every choice.
            downloadDialog.CreateNewSheet = DownloaderXLManager.CreateSheet.NewSheet
        ElseIf ActiveSheetRadio.Checked Then
            downloadDialog.CreateNewSheet = DownloaderXLManager.CreateSheet.TickerSheet
        End If
        '
        downloadDialog.PrefixSheetName = UrlTextBox.Text.ToString
        '
        downloadDialog.DecimalPlaceFormat = Convert.ToInt32(ConnectionLimitBox.Value)
        '
        If ProxyHttpRadio.Checked Then downloadDialog.DirectionOfData = DownloaderXLManager.TypeDirectionOfData.FTB
        ' With neither proxy radio checked, DirectionOfData keeps the dialog's default.
        If ProxyNoneRadio.Checked Then downloadDialog.DirectionOfData = DownloaderXLManager.TypeDirectionOfData.FBT
        '
        Select Case FormatComboBox.SelectedIndex
            Case 0
                downloadDialog.StyleTableExcel = DownloaderXLManager.IndexTableStil.IndexTableStillBlue
            Case 1
                downloadDialog.StyleTableExcel = DownloaderXLManager.IndexTableStil.IndexTableStillGreen
            Case 2
                downloadDialog.StyleTableExcel = DownloaderXLManager.IndexTableStil.IndexTableStillYellow
            Case 3
                downloadDialog.StyleTableExcel = DownloaderXLManager.IndexTableStil.IndexTableStillNone
            ' SelectedIndex is -1 when nothing is chosen, which falls here and gives no table
            ' style.
            Case Else
                downloadDialog.StyleTableExcel = DownloaderXLManager.IndexTableStil.IndexTableStillNone
        End Select

        ' Chart type is set only for price and dividend downloads; options requests keep the
        ' default.
        Select Case downloadDialog.WebRequest
            ' The Select works on the WebRequest just assigned, not on the combo index, so the
            ' chart type always follows the request type that will be used.
            Case DownloaderXLManager.TypeWebRequest.WebYahooServerDividends
                downloadDialog.DrawChartType = DownloaderXLManager.TypeChartLine.LineChartOfDividendPrices
            Case DownloaderXLManager.TypeWebRequest.WebYahooServer, _
                 DownloaderXLManager.TypeWebRequest.WebGoogleServer, _
                 DownloaderXLManager.TypeWebRequest.WebPiFinServer
                ' For indices 0 to 2, ThemeComboBox is refilled from ArrayChartStillEOD. Its
                ' positions 0, 1 and 2 map to candlestick, bar and close-price line. Any other
                ' index, including -1, gives a candlestick chart.
                Select Case ThemeComboBox.SelectedIndex
                    Case 0
                        downloadDialog.DrawChartType = DownloaderXLManager.TypeChartLine.CandlestickChart
                    Case 1
                        downloadDialog.DrawChartType = DownloaderXLManager.TypeChartLine.BarChart
                    Case 2
                        downloadDialog.DrawChartType = DownloaderXLManager.TypeChartLine.LineChartOfClosePrices
                    Case Else
                        downloadDialog.DrawChartType = DownloaderXLManager.TypeChartLine.CandlestickChart
                End Select
        End Select
        '
        If DateOptionCheckBox.Enabled Then
            ' SetDownloadOptionsState disables this checkbox whenever the input groups are hidden
            ' (indices 4 and 5), so those types never draw a chart.
            downloadDialog.DrawChart = DateOptionCheckBox.Checked
        Else
            downloadDialog.DrawChart = False
        End If
        '
        downloadDialog.typeViewOptions = LanguageComboBox.SelectedIndex

        ' This reads Checked alone. After the dividend layout disables the radio, its last checked
        ' state is still passed.
        downloadDialog.DateRange = SourceRadioTwo.Checked
        '
        downloadDialog.RunFormDownloaderXL = True
        '
        downloadDialog.WithChart = DownloaderXLManager.LoadWithChart(HistoryComboBox.SelectedIndex)
        ' All four chart-size settings take the same HistoryComboBox index, so one choice there
        ' sets WithChart, HeightChart, TitleChartSize and LegendChartSize together.
        downloadDialog.HeightChart = DownloaderXLManager.LoadHeightChart(HistoryComboBox.SelectedIndex)
        downloadDialog.TitleChartSize = DownloaderXLManager.LoadTitleChartSize(HistoryComboBox.SelectedIndex)
        downloadDialog.LegendChartSize = DownloaderXLManager.LoadLegendChartSize(HistoryComboBox.SelectedIndex)
        '
        downloadDialog.ChartStyle = SheetComboBox.SelectedIndex

        '
        downloadDialog.ShowVolume = HistoryCheck.Checked

        '
        ReadTrendLineOptions(downloadDialog.typeTrendLyne, downloadDialog.OrderTrendLine, downloadDialog.PeriodMovAvg, downloadDialog.Forward)
        '
        downloadDialog.TitleTicker = titleText
        ' The dialog splits option tickers at the separator it reads from the settings.
        My.Settings.SeparatorForOption = TickerTextBox.Text
        ' ShowDialog blocks until the download dialog closes, so every property has to be set
        ' before this call. The modal form is disposed here because closing a dialog shown with
        ' ShowDialog does not dispose it, and this form then closes after a single run.
        downloadDialog.ShowDialog()
        downloadDialog.Dispose()
        downloadDialog = Nothing
        '
        Me.Close()
        '
    End Sub
    '
    Private Sub ReadTrendLineOptions(ByRef trendlineType As Integer, ByRef lineOrder As Integer, ByRef PeriodMovAvg As Integer, ByRef Forward As Integer)
        '
        lineOrder = -1
        ' The arguments are dialog properties passed ByRef. VB copies them in and writes them back
        ' when the sub returns, so the -1 defaults reach the dialog. trendlineType is never reset,
        ' so with HeadersCheckBox unchecked or no radio checked it keeps the value it came in
        ' with.
        PeriodMovAvg = -1
        Forward = -1
        '
        If HeadersCheckBox.Checked = False Then Exit Sub
        '
        If ClosePriceRadio.Checked Then
            ' Every trendline type except moving average takes its forecast count from
            ' MaxRowsUpDown. This matches UpdateTrendlineControls, which disables RowsPanel only
            ' for AdvancedOneRadio.
            trendlineType = Excel.XlTrendlineType.xlExponential
            Forward = Convert.ToInt32(MaxRowsUpDown.Value)
        ElseIf LowPriceRadio.Checked Then
            trendlineType = Excel.XlTrendlineType.xlLinear
            Forward = Convert.ToInt32(MaxRowsUpDown.Value)
        ElseIf OpenPriceRadio.Checked Then
            trendlineType = Excel.XlTrendlineType.xlLogarithmic
            Forward = Convert.ToInt32(MaxRowsUpDown.Value)
        ElseIf AdvancedThreeRadio.Checked Then
            trendlineType = Excel.XlTrendlineType.xlPolynomial
            ' Only the polynomial type sets an order. UpdateTrendlineControls enables
            ' TickerLimitUpDown only while this radio is checked.
            lineOrder = Convert.ToInt32(TickerLimitUpDown.Value)
            Forward = Convert.ToInt32(MaxRowsUpDown.Value)
        ElseIf AdvancedTwoRadio.Checked Then
            trendlineType = Excel.XlTrendlineType.xlPower
            Forward = Convert.ToInt32(MaxRowsUpDown.Value)
        ElseIf AdvancedOneRadio.Checked Then
            trendlineType = Excel.XlTrendlineType.xlMovingAvg
            ' A moving average takes its period from PeriodUpDown and leaves both Forward and
            ' lineOrder at -1.
            PeriodMovAvg = Convert.ToInt32(PeriodUpDown.Value)
        End If
        '
    End Sub
    '
    Private Function ReadTickerList(ByRef dataGridView As DataGridView) As ArrayList
        '
        Dim i As Integer
        Dim ticker As String
        Dim listTickers As ArrayList
        '
        Try
            listTickers = New ArrayList()
            With dataGridView
                ' Only column 0 is read. Null or empty cells, such as the grid's new-row
                ' placeholder, are skipped.
                For i = 1 To .Rows.Count
                    ' The grid indexer takes column first and then row, so (0, i - 1) is the first
                    ' cell of the zero-based row i - 1.
                    ticker = CType(dataGridView(0, i - 1).Value, String)
                    If Not String.IsNullOrEmpty(ticker) Then
                        listTickers.Add(ticker)
                    End If
                Next
            End With
            Return listTickers
        Catch ex As Exception
            ' Any exception drops the partly built list, and the caller receives Nothing instead
            ' of the tickers read so far.
            Return Nothing
        End Try
        '
    End Function

    ''' <summary>
    ''' Both date-mode radios only refresh which date controls are enabled.
    ''' </summary>
    Private Sub OnSourceRadioTwoCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourceRadioTwo.CheckedChanged
        '
        UpdateDateRangeEnabled()
        '
    End Sub

    Private Sub OnSourceRadioOneCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourceRadioOne.CheckedChanged
        '
        UpdateDateRangeEnabled()
        '
    End Sub

    Private Function FindWorksheetName(ByRef sheetName As String) As String
        '
        Dim workbookSheets As Excel.Sheets
        ' The result stays Nothing unless a sheet matches. Worksheets is one-based, hence the loop
        ' from 1. The first sheet whose name matches ignoring case gives the code name, so "data"
        ' matches a sheet named "Data".
        Dim sheetCodeName As String = Nothing
        Dim xlNamePropertyWorksheet As String
        '
        Try
            '
            workbookSheets = MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets
            '
            For i As Integer = 1 To workbookSheets.Count
                '
                xlNamePropertyWorksheet = workbookSheets.Item(i).Name
                '
                If StrComp(sheetName, xlNamePropertyWorksheet, CompareMethod.Text) = 0 Then
                    '---------------------------
                    sheetCodeName = workbookSheets.Item(i).CodeName
                    '--------------------------------
                    If String.IsNullOrEmpty(sheetCodeName) Then
                        ' If the sheet's code name comes back empty, one blank line is inserted
                        ' at the top of the workbook's VBA code module and then deleted, which
                        ' leaves the module text as it was, and the value is read again. This needs
                        ' programmatic access to the workbook's VBA project.
                        With MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(MyExcelProperties.MyExcel.ActiveWorkbook.CodeName).CodeModule()
                            '
                            .InsertLines(1, " ")
                            .DeleteLines(1, 1)
                            '
                        End With
                        '--------------------------------
                        sheetCodeName = workbookSheets.Item(i).CodeName
                        '--------------------------
                    End If
                    '--------------------
                    Return sheetCodeName
                    '================================
                End If
            Next
            '
        Catch ex As Exception
            ' Errors are only shown to the user. Nothing is returned after an error, and also when
            ' no sheet name matches; the match ignores case.
            MsgBox(ex.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, "Application Error")
        End Try
        '
    End Function

    ''' <summary>
    ''' Every change of download type reapplies the whole layout, and that resets all option
    ''' checkboxes through SetInputControlsVisible.
    ''' </summary>
    Private Sub DownloadTypeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SchedulePresetCombo.SelectedIndexChanged
        '
        ApplyDownloadTypeLayout()
        '
    End Sub
    '
    Private Sub ApplyDownloadTypeLayout()
        '
        Select Case SchedulePresetCombo.SelectedIndex
            ' Each case first calls SetInputControlsVisible, which resets every option checkbox to
            ' checked, and then adjusts the controls that differ for that type. The order matters
            ' because later steps overwrite the reset.
            Case 0
                '
                SetInputControlsVisible(True)
                With ExtraCheck3
                    .Text = "Prices"
                    .Enabled = True
                End With
                SetOptionControlsVisible(True)
                '
                EnableSslCheck.Enabled = True
                EnableSslCheck.Text = "daily data"
                ' Index 0 enables all three thread radios again, undoing what indices 1, 2 and 3
                ' disable.
                ThreadAutoRadio.Enabled = True
                ThreadSingleRadio.Enabled = True
                ThreadMultiRadio.Enabled = True

                SourceRadioTwo.Enabled = True
                SourceRadioOne.Enabled = True
                ' The chart list is reloaded on every type change, because dividends use
                ' ArrayChartStillDividend and the price sources use ArrayChartStillEOD.
                Call DownloaderXLManager.LoadComboBox(ThemeComboBox, DownloaderXLManager.ArrayChartStillEOD, My.Settings.TypeChart)
                '
                HistoryCheck.Enabled = True

                '
            Case 1
                '
                SetInputControlsVisible(True)
                With ExtraCheck3
                    .Text = "Prices"
                    .Enabled = True
                End With
                SetOptionControlsVisible(True)
                '
                SourceRadioTwo.Enabled = True
                SourceRadioOne.Enabled = True
                ThreadAutoRadio.Enabled = True
                ThreadMultiRadio.Enabled = True
                ' This comes after SetOptionControlsVisible(True) so the checkbox ends up hidden
                ' for this source.
                EnableSslCheck.Visible = False
                '
                If ThreadSingleRadio.Checked Then
                    ' Both branches disable ThreadSingleRadio. When it was checked, the check
                    ' moves to ThreadAutoRadio so that no disabled radio is left selected.
                    ThreadSingleRadio.Enabled = False
                    ThreadAutoRadio.Checked = True
                Else
                    ThreadSingleRadio.Enabled = False
                End If
                '
                Call DownloaderXLManager.LoadComboBox(ThemeComboBox, DownloaderXLManager.ArrayChartStillEOD, My.Settings.TypeChart)
                '
                HistoryCheck.Enabled = True

                '
            Case 2
                '
                SetInputControlsVisible(True)
                With ExtraCheck3
                    .Text = "Prices"
                    .Enabled = True
                End With
                SetOptionControlsVisible(True)
                '
                EnableSslCheck.Enabled = True
                EnableSslCheck.Text = "daily data"
                SourceRadioTwo.Enabled = True
                SourceRadioOne.Enabled = True
                ThreadAutoRadio.Enabled = True
                '
                If ThreadSingleRadio.Checked Or ThreadMultiRadio.Checked Then
                    ThreadSingleRadio.Enabled = False
                    ThreadMultiRadio.Enabled = False
                    ThreadAutoRadio.Checked = True
                Else
                    ThreadSingleRadio.Enabled = False
                    ThreadMultiRadio.Enabled = False
                End If
                ''
                Call DownloaderXLManager.LoadComboBox(ThemeComboBox, DownloaderXLManager.ArrayChartStillEOD, My.Settings.TypeChart)
                '
                HistoryCheck.Enabled = True


            Case 3
                '
                SetInputControlsVisible(True)
                With ExtraCheck3
                    .Text = "Dividend"
                    .Checked = True
                    .Enabled = True
                End With
                EndDatePicker.Enabled = True
                StartDatePicker.Enabled = True
                '
                SetOptionControlsVisible(False)
                '
                SourceRadioTwo.Enabled = False
                SourceRadioOne.Enabled = False
                ThreadAutoRadio.Enabled = False
                ThreadSingleRadio.Enabled = False
                ThreadMultiRadio.Enabled = False
                '
                Call DownloaderXLManager.LoadComboBox(ThemeComboBox, DownloaderXLManager.ArrayChartStillDividend, My.Settings.TypeChart)
                '
                HistoryCheck.Enabled = False
                '
            Case 4
                '
                SetInputControlsVisible(False)
                '
                HistoryCheck.Enabled = False
        
            Case 5
                '
                SetInputControlsVisible(False)
                '
                HistoryCheck.Enabled = False

        End Select
        ' Dividends enable both pickers; the price sources follow the date mode again.
        If SchedulePresetCombo.SelectedIndex < 3 Then UpdateDateRangeEnabled()
        ' The label shows the text stored for the chosen download type, indexed by the same
        ' SelectedIndex.
        VersionLabel.Text = DownloaderXLManager.ArrayCommentForTypeWebRequest(SchedulePresetCombo.SelectedIndex)

    End Sub
    '
    Private Sub SetOptionControlsVisible(ByVal valueVisible As Boolean)
        ' These option checkboxes are hidden together here, so order matters in the layout cases.
        ' For dividends, calling this after SetInputControlsVisible(True) hides controls that the
        ' reset there had just made visible.
        CompressCheck.Visible = valueVisible
        ' LogCheck and ExtraCheck3 are not touched here, so they stay visible when the other
        ' options are hidden.
        ExtraCheck2.Visible = valueVisible
        ExtraCheck1.Visible = valueVisible
        KeepAliveCheck.Visible = valueVisible
        '
        EnableSslCheck.Visible = valueVisible
    End Sub
    '
    Private Sub SetInputControlsVisible(ByVal valueVisible As Boolean)
        ' Showing the input groups unlocks the option checkboxes, and hiding them locks the
        ' checkboxes and the chart checkbox. Either way every option is reset to checked, so any
        ' change of download type discards the user's ticks.
        DateGroup.Visible = valueVisible
        ' Indices 0 to 3 show all three groups and indices 4 and 5 hide them. The option lock is
        ' given the inverse flag, so hidden groups always come with locked options.
        ThreadGroup.Visible = valueVisible
        ProxyGroup.Visible = valueVisible
        '
        SetDownloadOptionsState(Not valueVisible)
    End Sub
    '

    ' we establish compulsory conditions for checkBoxDividend.checked = true
    Private Sub SetDownloadOptionsState(ByRef lockOptions As Boolean)

        ' Both branches set the same checked state, texts and visibility, and differ only in
        ' Enabled. The flag therefore decides whether the user can change the ticks, not what they
        ' start as.
        If lockOptions Then

            ' While this checkbox is disabled, DownloadButtonClick sets DrawChart to False
            ' whatever it shows.
            DateOptionCheckBox.Enabled = False
            '
            With LogCheck
                .Checked = True
                .Text = "Adjusted close"
                .Visible = True
                .Enabled = False
            End With
            With ExtraCheck3
                .Checked = True
                .Text = "Prices"
                .Visible = True
                .Enabled = False
            End With
            With CompressCheck
                .Checked = True
                .Text = "Numbering"
                .Visible = True
                .Enabled = False
            End With
            With ExtraCheck2
                .Checked = True
                .Text = "Show data vertical"
                .Visible = True
                .Enabled = False
            End With
            With ExtraCheck1
                .Checked = True
                .Text = "Put"
                .Visible = True
                .Enabled = False
            End With
            With KeepAliveCheck
                .Checked = True
                .Text = "Call"
                .Visible = True
                .Enabled = False
            End With
            With EnableSslCheck
                .Checked = True
                .Text = "daily data"
                .Visible = True
                .Enabled = False
            End With

        Else

            DateOptionCheckBox.Enabled = True
            '
            With LogCheck
                .Checked = True
                .Text = "Adjusted close"
                .Visible = True
                .Enabled = True
            End With
            With ExtraCheck3
                .Checked = True
                .Text = "Prices"
                .Visible = True
                .Enabled = True
            End With
            With CompressCheck
                .Checked = True
                .Text = "Numbering"
                .Visible = True
                .Enabled = True
            End With
            With ExtraCheck2
                .Checked = True
                .Text = "Show data vertical"
                .Visible = True
                .Enabled = True
            End With
            With ExtraCheck1
                .Checked = True
                .Text = "Put"
                .Visible = True
                .Enabled = True
            End With
            With KeepAliveCheck
                .Checked = True
                .Text = "Call"
                .Visible = True
                .Enabled = True
            End With
            With EnableSslCheck
                .Checked = True
                .Text = "daily data"
                .Visible = True
                .Enabled = True
            End With

        End If
        '
    End Sub
    '
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        LoadSettings()
        '
    End Sub
    '
    Private Sub OnEditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles QueueGrid.EditingControlShowing
        '
        If TypeOf e.Control Is TextBox Then
            ' Upper-cases text as it is typed into a cell; values imported from a file don't pass
            ' through this editor.
            CType(e.Control, TextBox).CharacterCasing = CharacterCasing.Upper
        End If
        '
    End Sub
    '
    Private Sub ImportTickersClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles QueueActionButton.Click
        '
        Dim result As DialogResult
        Dim count As Integer
        '
        Try
            ' The free version shows its message and stops before the file dialog opens.
            If DownloaderXLManager.FreeProgram Then
                DownloaderXLManager.ViewFreeForm(DownloaderXLManager.textImportFreeMessage)
                Exit Sub
            End If
            '
            result = OpenListDialog.ShowDialog()
            If result = DialogResult.OK Then
                ' Imported lines are appended after the rows already in the grid. Any failure
                ' inside ImportLinesFromFile is swallowed and yields 0.
                count = ImportLinesFromFile(OpenListDialog.FileName)
                ' With zero lines imported, no message is shown and the grid buttons are not
                ' refreshed. The count replaces the "{0}" placeholder in the message text.
                If count > 0 Then
                    MsgBox(Replace(DownloaderXLManager.textImportListTickers, "{0}", count.ToString), MsgBoxStyle.Information, "Application Error")
                    RefreshGridButtons()
                End If
            End If
        Catch ex As Exception
            ' Exceptions from the dialogs or the import are shown in a message box and the handler
            ' returns, so the grid keeps any rows already added.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Application Error")
        End Try
        '
    End Sub
    '
End Class
End Namespace
