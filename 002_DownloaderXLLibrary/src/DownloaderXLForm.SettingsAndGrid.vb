' Moves the form's control state to and from My.Settings and keeps the ticker queue grid's buttons
' in step with its rows. LoadSettings fills the controls from the stored values, lists the
' language folders and restores the field check boxes after the download layout. SaveSettings and
' SaveDateRange write those controls back when the form closes, using the same control-to-setting
' pairing, so each value round-trips. ResetSettings clears the store and runs LoadSettings again.
' Queue buttons and user grid edits all pass through RefreshGridButtons, and BuildSelectedColumns
' turns the ticked field boxes into a dot-joined column list for the chosen data source.
Imports System.Globalization
Imports MlRuntime

Namespace DownloaderXLLibrary
Partial Public Class DownloaderXLForm
    Inherits System.Windows.Forms.Form

#Region "Private Fields"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Copies each stored setting onto its control. ResetSettings calls it again after
    ''' My.Settings.Reset, so every control it touches is overwritten on each call rather than
    ''' merged. Grid loading comes before UpdateGridButtonsEnabled so Start and Pause reflect the
    ''' restored rows.
    ''' </summary>
    Private Sub LoadSettings()

        ' The log panel starts hidden on every load, whatever its state was before.
        Me.LogPanel.Visible = False

        ApplyTooltips()

        ' Only a local alias to the shared My.Settings instance; setting it to Nothing at the end
        ' drops this reference and nothing else.
        Dim mMySettingsXL As My.MySettings = My.Settings

        ' ShowProgressCheck holds the SaveSettings flag, which SaveSettings later reads as the
        ' gate for writing every other value.
        Me.ShowProgressCheck.Checked = mMySettingsXL.SaveSettings
        ' NumericUpDown.Value throws ArgumentOutOfRangeException when the stored number lies
        ' outside the control's Minimum..Maximum, so stored values must stay within the designer
        ' ranges.
        Me.ConnectionLimitBox.Value = mMySettingsXL.DownloadDecimalPlaces
        Me.DateOptionCheckBox.Checked = mMySettingsXL.DrawChart

        Me.Location = mMySettingsXL.MainFormPostion
        Me.Size = mMySettingsXL.MainFormSize

        ' DayEndStartDate is the whole-day span SaveDateRange measured between the two pickers. It
        ' lets the range slide forward to today instead of staying fixed.
        Dim mDayEndStartDate As Integer = mMySettingsXL.DayEndStartDate

        ' Example: a stored span of 30 puts EndDatePicker at now minus 30 days and StartDatePicker
        ' at now. A negative span, saved when EndDatePicker was the later date, puts EndDatePicker
        ' that many days after now.
        If mDayEndStartDate <> 0 Then
            Me.EndDatePicker.Value = DateAndTime.Now.AddDays(-mDayEndStartDate)
            Me.StartDatePicker.Value = DateAndTime.Now
        Else
            ' A zero span, meaning both pickers were on the same day, falls back to the absolute
            ' dates. The pairing is crossed as named: EndDatePicker takes StartDate and
            ' StartDatePicker takes EndDate, and SaveDateRange writes them back the same way.
            Me.EndDatePicker.Value = mMySettingsXL.StartDate
            Me.StartDatePicker.Value = mMySettingsXL.EndDate
        End If

        ' The codes 0, 1 and 2 match those SaveDateRange writes. Any other stored value checks no
        ' radio here and leaves the designer defaults in place.
        Select Case mMySettingsXL.Periodicity
            Case 0
                Me.ThreadAutoRadio.Checked = True
            Case 1
                Me.ThreadMultiRadio.Checked = True
            Case 2
                Me.ThreadSingleRadio.Checked = True
        End Select

        ' Code 0 selects ProxyHttpRadio and code 1 selects ProxyNoneRadio, the same mapping
        ' SaveDateRange uses.
        Select Case mMySettingsXL.DataDirection
            Case 0
                Me.ProxyHttpRadio.Checked = True
            Case 1
                Me.ProxyNoneRadio.Checked = True
        End Select

        ' RangeView also decides whether StartDatePicker can be edited, following the same rule as
        ' UpdateDateRangeEnabled: code 0 (SourceRadioTwo) enables it and code 1 disables it.
        Select Case mMySettingsXL.RangeView
            Case 0
                Me.SourceRadioTwo.Checked = True
                Me.StartDatePicker.Enabled = True
            Case 1
                Me.SourceRadioOne.Checked = True
                Me.StartDatePicker.Enabled = False
        End Select

        ' Each LoadComboBox call receives the target combo, the manager's item array and the
        ' stored index saved from that combo's SelectedIndex.
        DownloaderXLManager.LoadComboBox(Me.FormatComboBox, _
                     DownloaderXLManager.ArrayTableStill, _
                     mMySettingsXL.TableStyleIndex)

        DownloaderXLManager.LoadComboBox(Me.HistoryComboBox, DownloaderXLManager.ArrayChartSize, mMySettingsXL.ChartSize)

        DownloaderXLManager.LoadComboBox(Me.SheetComboBox, DownloaderXLManager.ArrayChartStyle, _
                    mMySettingsXL.ArrayChartStyle)

        Me.HistoryCheck.Checked = mMySettingsXL.ShowVolume

        ' The six radio flags are restored one by one. If more than one stored flag is True and
        ' the radios share a container, the last one set to True here stays checked.
        Me.ClosePriceRadio.Checked = mMySettingsXL.RadioButtonExponential
        Me.LowPriceRadio.Checked = mMySettingsXL.RadioButtonLinear
        Me.OpenPriceRadio.Checked = mMySettingsXL.RadioButtonLogarithmic
        Me.AdvancedThreeRadio.Checked = mMySettingsXL.RadioButtonPolynomial
        Me.AdvancedTwoRadio.Checked = mMySettingsXL.RadioButtonPower
        Me.AdvancedOneRadio.Checked = mMySettingsXL.RadioButtonMovingAverage

        ' These three values face the same Minimum..Maximum limit as ConnectionLimitBox.
        ' SaveSettings stores them back as integers through CInt.
        Me.TickerLimitUpDown.Value = mMySettingsXL.NumericUpDownOrder
        Me.PeriodUpDown.Value = mMySettingsXL.NumericUpDownPeriod
        Me.MaxRowsUpDown.Value = mMySettingsXL.NumericUpDownForward

        Me.AllSheetsRadio.Checked = mMySettingsXL.RadioButtonNewSheet
        Me.SelectedRangeRadio.Checked = mMySettingsXL.RadioButtonActiveSheet
        Me.ActiveSheetRadio.Checked = mMySettingsXL.RadioButtonTickersSheet

        ' Clears and refills QualityComboBox and records _bestCultureIndex, but does not change
        ' the combo's selection.
        LoadCultures()

        ' An empty or missing stored range falls back to the StringTable default. SaveSettings
        ' only stores addresses that CheckRangeAddress accepts.
        If Not String.IsNullOrEmpty(mMySettingsXL.OutputRange) Then
            Me.RangeRefEdit.RefEditValue = mMySettingsXL.OutputRange
        Else
            Me.RangeRefEdit.RefEditValue = StringTable.GetString(-635233156)
        End If

        Me.UrlTextBox.Text = mMySettingsXL.PrefixSheetName

        ' SelectedIndex throws ArgumentOutOfRangeException if the stored index is at or beyond the
        ' item count. A stored -1 clears the selection.
        Me.LanguageComboBox.SelectedIndex = mMySettingsXL.ComboBoxViewOptions

        Me.TickerTextBox.Text = mMySettingsXL.SeparatorForOption

        DownloaderXLManager.LoadComboBox(Me.SchedulePresetCombo, DownloaderXLManager.ArrayDataSource, mMySettingsXL.SourceOfData)

        ' The grid is filled from the stored array first, so the button-state and count calls
        ' below see the restored rows.
        DownloaderXLManager.LoadValueDataGridView(Me.QueueGrid, _
                              mMySettingsXL.ArrayDataGridView, _
                              Me.QueueLabel)

        DownloaderXLManager.EnableGrourButtomDataGridView(Me.QueueGrid, _
                                      Me.QueueMoveUpButton, Me.QueueClearButton, _
                                      Me.QueueRemoveButton, Me.QueueAddButton)

        DownloaderXLManager.DataGridCount(Me.QueueGrid, Me.QueueLabel)

        ApplyDownloadTypeLayout()
        ' The check box to setting mapping here (LogCheck to Date, CompressCheck to High,
        ' EnableSslCheck to AdjClose) must match SaveSettings and BuildSelectedColumns. Restored
        ' after the layout, which ticks every field box.
        Me.LogCheck.Checked = mMySettingsXL.CheckBoxDate
        Me.ExtraCheck3.Checked = mMySettingsXL.CheckBoxOpen
        Me.CompressCheck.Checked = mMySettingsXL.CheckBoxHigh
        Me.ExtraCheck2.Checked = mMySettingsXL.CheckBoxLow
        Me.ExtraCheck1.Checked = mMySettingsXL.CheckBoxClose
        Me.KeepAliveCheck.Checked = mMySettingsXL.CheckBoxVolume
        Me.EnableSslCheck.Checked = mMySettingsXL.CheckBoxAdjClose
        ' Runs after both the grid and the field boxes are restored, so Start and Pause match the
        ' loaded row count.
        UpdateGridButtonsEnabled()

        ' The options tab is removed whenever FreeProgram is False. It stays out of the tab
        ' control for the rest of the form's life.
        If Not DownloaderXLManager.FreeProgram Then
            MainTabControl.TabPages.Remove(OptionsTabPage)
        End If

        mMySettingsXL = Nothing

    End Sub

    ''' <summary>
    ''' Each tooltip comes from TextBuilder.GetText, given a text id and a StringTable fallback.
    ''' ml_UpdateControls builds its captions the same way.
    ''' </summary>
    Private Sub ApplyTooltips()
        HintToolTip.SetToolTip(Me.QueueMoveUpButton, TextBuilder.GetText(144, StringTable.GetString(-635238451)))
        HintToolTip.SetToolTip(Me.QueueClearButton, TextBuilder.GetText(145, StringTable.GetString(-635238433)))
        HintToolTip.SetToolTip(Me.QueueRemoveButton, TextBuilder.GetText(89, StringTable.GetString(-635238417)))
        HintToolTip.SetToolTip(Me.QueueAddButton, TextBuilder.GetText(90, StringTable.GetString(-635238430)))
        HintToolTip.SetToolTip(Me.QueueActionButton, TextBuilder.GetText(146, StringTable.GetString(-635238415)))

        HintToolTip.SetToolTip(Me.PauseButton, _
                                  TextBuilder.GetText(147, StringTable.GetString(-635238870)))
        HintToolTip.SetToolTip(Me.BrowseButton, _
                                  TextBuilder.GetText(148, StringTable.GetString(-635238843)))
    End Sub

    ''' <summary>
    ''' Runs from FormClosing. The SaveSettings flag is copied from ShowProgressCheck first. When it
    ''' is False, only that flag changes, and Save below persists it while every other setting keeps
    ''' its last saved value.
    ''' </summary>
    Private Sub SaveSettings()

        Dim mMySettingsXL As My.MySettings = My.Settings
        mMySettingsXL.SaveSettings = Me.ShowProgressCheck.Checked

        If mMySettingsXL.SaveSettings Then

            mMySettingsXL.SaveSettings = Me.ShowProgressCheck.Checked
            mMySettingsXL.DownloadDecimalPlaces = _
                CInt(Me.ConnectionLimitBox.Value)
            mMySettingsXL.DrawChart = Me.DateOptionCheckBox.Checked
            mMySettingsXL.MainFormSize = Me.Size
            mMySettingsXL.MainFormPostion = Me.Location

            ' SaveDateRange fetches My.Settings itself and writes to the same instance, so its
            ' values are included in the single Save at the end.
            SaveDateRange()
            ' Выходной диапазон с проверкой на правильность 
            ' внесение адреса
            If DownloaderXLManager.CheckRangeAddress(Me.RangeRefEdit.RefEditValue) Then
                ' An address that CheckRangeAddress rejects leaves the previously stored
                ' OutputRange unchanged, so LoadSettings never gets an invalid range back from
                ' this path.
                mMySettingsXL.OutputRange _
                    = Me.RangeRefEdit.RefEditValue
            End If

            With mMySettingsXL
                ' The queue rows are stored in the form SaveValueDataGridView returns.
                ' LoadSettings hands that same setting to LoadValueDataGridView.
                .ArrayDataGridView = _
                DownloaderXLManager.SaveValueDataGridView(Me.QueueGrid)
                ' Same check-box-to-field pairing that LoadSettings restores and
                ' BuildSelectedColumns reads.
                .CheckBoxDate = Me.LogCheck.Checked
                .CheckBoxOpen = Me.ExtraCheck3.Checked
                .CheckBoxHigh = Me.CompressCheck.Checked
                .CheckBoxLow = Me.ExtraCheck2.Checked
                .CheckBoxClose = Me.ExtraCheck1.Checked
                .CheckBoxVolume = Me.KeepAliveCheck.Checked
                .CheckBoxAdjClose = Me.EnableSslCheck.Checked

                .PrefixSheetName = Me.UrlTextBox.Text
                .SourceOfData = Me.SchedulePresetCombo.SelectedIndex
                .TypeChart = Me.ThemeComboBox.SelectedIndex
                .ArrayChartStyle = Me.SheetComboBox.SelectedIndex
                .TableStyleIndex = Me.FormatComboBox.SelectedIndex
                .ChartSize = Me.HistoryComboBox.SelectedIndex
                .ComboBoxViewOptions _
                    = Me.LanguageComboBox.SelectedIndex
                .ShowVolume = Me.HistoryCheck.Checked
                .RadioButtonExponential = Me.ClosePriceRadio.Checked
                .RadioButtonLinear = Me.LowPriceRadio.Checked
                .RadioButtonLogarithmic = Me.OpenPriceRadio.Checked
                .RadioButtonPolynomial = Me.AdvancedThreeRadio.Checked
                .RadioButtonPower = Me.AdvancedTwoRadio.Checked
                .RadioButtonMovingAverage = _
                    Me.AdvancedOneRadio.Checked
                .NumericUpDownOrder _
                    = CInt(Me.TickerLimitUpDown.Value)
                .NumericUpDownPeriod _
                    = CInt(Me.PeriodUpDown.Value)
                .NumericUpDownForward _
                    = CInt(Me.MaxRowsUpDown.Value)
                .RadioButtonNewSheet = Me.AllSheetsRadio.Checked
                .RadioButtonActiveSheet = _
                    Me.SelectedRangeRadio.Checked
                .RadioButtonTickersSheet = _
                    Me.ActiveSheetRadio.Checked
                .SeparatorForOption = Me.TickerTextBox.Text
            End With
        End If

        ' Save runs on both branches, so switching ShowProgressCheck off still persists the False
        ' flag.
        mMySettingsXL.Save()

        mMySettingsXL = Nothing

    End Sub

    ''' <summary>
    ''' Сохранение даты в My.MySettings
    ''' </summary>
    Private Sub SaveDateRange()

        ' Writes the two dates, the span between them and the three radio-group codes that
        ' LoadSettings reads back.
        Dim mMySettingsXL As My.MySettings = My.Settings

        ' В The DatePicker отсутствует функция написания даты начала
        ' периода InitialDate, поэтому приходиться
        ' использовать переменную MySettings
        mMySettingsXL.StartDate _
            = Me.EndDatePicker.Value
        mMySettingsXL.EndDate _
            = Me.StartDatePicker.Value

        ' Example: EndDatePicker on 1 March and StartDatePicker on 31 March gives 30. The next
        ' LoadSettings then shows today minus 30 days through today. vbSunday only affects
        ' week-based intervals, not this day count.
        mMySettingsXL.DayEndStartDate _
            = DateDiff(DateInterval.Day, _
                       Me.EndDatePicker.Value, _
                       Me.StartDatePicker.Value, _
                       vbSunday)

        ' If none of the three radios is checked, the previous Periodicity stays as it was.
        If Me.ThreadAutoRadio.Checked Then
            mMySettingsXL.Periodicity = 0
        ElseIf Me.ThreadMultiRadio.Checked Then
            mMySettingsXL.Periodicity = 1
        ElseIf Me.ThreadSingleRadio.Checked Then
            mMySettingsXL.Periodicity = 2
        End If

        ' The branches are checked in a different order from LoadSettings, but the mapping is the
        ' same: ProxyNoneRadio is 1 and ProxyHttpRadio is 0.
        If Me.ProxyNoneRadio.Checked Then
            mMySettingsXL.DataDirection = 1
        ElseIf Me.ProxyHttpRadio.Checked Then
            mMySettingsXL.DataDirection = 0
        End If

        ' SourceRadioTwo is 0 and SourceRadioOne is 1, matching the enable rule in LoadSettings
        ' and UpdateDateRangeEnabled.
        If Me.SourceRadioTwo.Checked Then
            mMySettingsXL.RangeView = 0
        ElseIf Me.SourceRadioOne.Checked Then
            mMySettingsXL.RangeView = 1
        End If

        mMySettingsXL = Nothing

    End Sub

    ''' <summary>
    ''' Clicking CancelButton asks for a settings reset rather than closing the form.
    ''' </summary>
    Private Sub OnResetClick(ByVal sender As Object, _
                                              ByVal e As System.EventArgs) Handles CancelButton.Click

        ResetSettings()

    End Sub

    ''' <summary>
    ''' Asks for confirmation first. Only a Yes answer resets the settings, reinitialises the
    ''' manager's fields and reloads every control. Any other answer changes nothing.
    ''' </summary>
    Private Sub ResetSettings()

        ' Простое сброс MySettingsXL.Default.Reset() ведет к проблемам
        ' при последующей установки патча сохраняется старая
        ' версия настроек
        Dim mAnswer As MsgBoxResult
        mAnswer = _
            MsgBox(TextBuilder.GetText(38, StringTable.GetString(-635238809)), MsgBoxStyle.YesNo, StringTable.GetString(-635233236))

        If mAnswer = MsgBoxResult.Yes Then

            My.Settings.Reset()

            ' Runs before LoadSettings, which then repopulates every control from the reset
            ' values.
            DownloaderXLManager.LoadFieldsOneStartSearchXL()
            LoadSettings()
        End If

    End Sub

    ''' <summary>
    ''' Lists culture folders found beside the running assembly and picks the one closest to the
    ''' stored language. Folders whose names aren't valid culture names throw in the CultureInfo
    ''' constructor and are skipped by the empty Catch, so they never reach the combo or the index
    ''' count.
    ''' </summary>
    Private Sub LoadCultures()

        QualityComboBox.Items.Clear()

        Dim mExecutingAssemblyPath As String
        Dim mDirectoryCultures As String
        Dim mCultureMatch As EnumCultureMatch = EnumCultureMatch.None

        ' Получаем директорию, в которой находиться исполняемая сборка (программа)
        mExecutingAssemblyPath = New Uri(Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath
        ' Путь с названием папкой
        mDirectoryCultures = System.IO.Path.GetDirectoryName(mExecutingAssemblyPath)

        Dim mArrayCulture As New List(Of String)

        ' Declared outside the loop, so after a match it keeps that level for later folders that
        ' don't match. A carried value can never be strictly higher than the best found so far, so
        ' it cannot move the chosen index.
        Dim mCurrentCultureMatch As EnumCultureMatch = EnumCultureMatch.None

        Dim mCurrentCulture As CultureInfo = _
            My.Settings.Language

        ' Ищем все папки с названием языков
        mArrayCulture.AddRange _
                (System.IO.Directory.GetDirectories(mDirectoryCultures, "??"))
        mArrayCulture.AddRange _
                (System.IO.Directory.GetDirectories(mDirectoryCultures, "??-??"))

        Dim mIndexCulture As Integer = 0

        For Each mFullPathToDirectoryCulture As String In mArrayCulture
            Try
                ' Получаем только название папки
                Dim mDirectoryCulture As String = _
                    System.IO.Path.GetFileName(mFullPathToDirectoryCulture)

                ' Пробуем создать состояние языка. Если название папки
                ' не соотвествует названию, то выйдем по ошибке из Try Catch
                Dim mIterCultureInfo As New CultureInfo(mDirectoryCulture)
                Me.QualityComboBox.Items.Add(mIterCultureInfo)

                ' Example with a stored language of en-US: an en-US folder is an exact Region
                ' match, an en folder is Neutral and an en-GB folder is Language. A folder with a
                ' different two-letter language leaves the match level unchanged.
                If mCurrentCulture.Equals(mIterCultureInfo) Then
                    mCurrentCultureMatch = EnumCultureMatch.Region
                ElseIf mIterCultureInfo.TwoLetterISOLanguageName = _
                    mCurrentCulture.TwoLetterISOLanguageName Then

                    If mIterCultureInfo.IsNeutralCulture Then
                        mCurrentCultureMatch = EnumCultureMatch.Neutral
                    Else
                        mCurrentCultureMatch = EnumCultureMatch.Language
                    End If
                End If

                ' A later folder replaces the current choice only with a strictly higher
                ' EnumCultureMatch value, so on ties the first folder found wins. This relies
                ' on the enum values rising with match quality. The index counts every listed
                ' folder, so it is the folder's position in the combo.
                If mCurrentCultureMatch > mCultureMatch Then
                    mCultureMatch = mCurrentCultureMatch
                    Me._bestCultureIndex = mIndexCulture
                End If

                mIndexCulture = mIndexCulture + 1
            Catch ex As Exception
                ' Угадывание не получилось
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Items are CultureInfo objects added by LoadCultures. The selected one becomes the interface
    ''' language, and the manager then reloads its language-dependent constants.
    ''' </summary>
    Private Sub OnLanguageChanged _
                    (ByVal sender As Object, ByVal e As System.EventArgs) Handles QualityComboBox.SelectedIndexChanged

        LanguageManager.ChangeInterfaceLangugae _
          (CType(Me.QualityComboBox.SelectedItem, CultureInfo))

        DownloaderXLManager.LoadAllConstantLanguage()

    End Sub

    ''' <summary>
    ''' Every close, whatever the reason, goes through SaveSettings, which decides from
    ''' ShowProgressCheck how much to store.
    ''' </summary>
    Private Sub OnFormClosing(ByVal sender As Object, _
                                             ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                             Handles Me.FormClosing

        SaveSettings()

    End Sub

    ''' <summary>
    ''' Reapplies every caption from TextBuilder.GetText with a numeric text id and a StringTable
    ''' fallback. It is the handler removed from MlRuntime.LanguageChanged on dispose, and
    ''' Overridable lets a derived form extend it.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.CancelButton.Text = TextBuilder.GetText(32, StringTable.GetString(-635238706))
        Me.RangeLinkLabel.Text = TextBuilder.GetText(121, StringTable.GetString(-635238673))
        Me.QueueAddButton.Text = TextBuilder.GetText(5, StringTable.GetString(-635238661))
        Me.StartButton.Text = TextBuilder.GetText(37, StringTable.GetString(-635240181))
        Me.ShowProgressCheck.Text = TextBuilder.GetText(34, StringTable.GetString(-635240169))
        Me.HeadersCheckBox.Text = TextBuilder.GetText(116, StringTable.GetString(-635240134))
        Me.DateOptionCheckBox.Text = TextBuilder.GetText(7, StringTable.GetString(-635240122))
        Me.HistoryCheck.Text = TextBuilder.GetText(117, StringTable.GetString(-635240107))
        Me.QueueUrlColumn.HeaderText = TextBuilder.GetText(3, StringTable.GetString(-635240093))
        ' Replaces entries 0 and 1 at their current positions, so the index stored as
        ' ComboBoxViewOptions still points to the same option. Both collections need at least two
        ' entries, or the indexer throws.
        Me.LanguageComboBox.AutoCompleteCustomSource.Item(0) = TextBuilder.GetText(53, StringTable.GetString(-635240080))
        Me.LanguageComboBox.AutoCompleteCustomSource.Item(1) = TextBuilder.GetText(54, StringTable.GetString(-635240062))
        Me.LanguageComboBox.Items.Item(0) = TextBuilder.GetText(53, StringTable.GetString(-635240080))
        Me.LanguageComboBox.Items.Item(1) = TextBuilder.GetText(54, StringTable.GetString(-635240062))
        Me.HistoryGroup.Text = TextBuilder.GetText(102, StringTable.GetString(-635240045))
        Me.ProxyGroup.Text = TextBuilder.GetText(20, StringTable.GetString(-635240005))
        Me.SourceGroup.Text = TextBuilder.GetText(6, StringTable.GetString(-635239998))
        Me.ThreadGroup.Text = TextBuilder.GetText(16, StringTable.GetString(-635239980))
        Me.DateGroup.Text = TextBuilder.GetText(23, StringTable.GetString(-635239967))
        Me.AdvancedGroup.Text = TextBuilder.GetText(107, StringTable.GetString(-635240433))
        Me.ThemeLabel.Text = TextBuilder.GetText(28, StringTable.GetString(-635240429))
        Me.UrlHintLabel.Text = TextBuilder.GetText(100, StringTable.GetString(-635240390))
        Me.EndDateLabel.Text = TextBuilder.GetText(99, StringTable.GetString(-635240376))
        Me.StartDateLabel.Text = TextBuilder.GetText(24, StringTable.GetString(-635240363))
        Me.TickerCaptionLabel.Text = TextBuilder.GetText(120, StringTable.GetString(-635240347))
        Me.PeriodUnitLabel.Text = TextBuilder.GetText(109, StringTable.GetString(-635240331))
        Me.PeriodLabel.Text = TextBuilder.GetText(108, StringTable.GetString(-635240312))
        Me.RangeCaptionLabel.Text = TextBuilder.GetText(119, StringTable.GetString(-635240294))
        Me.UrlLabel.Text = TextBuilder.GetText(70, StringTable.GetString(-635240284))
        Me.ScheduleLabel.Text = TextBuilder.GetText(30, StringTable.GetString(-635240245))
        Me.EndDateLabel2.Text = TextBuilder.GetText(25, StringTable.GetString(-635240232))
        Me.HistoryCountLabel.Text = TextBuilder.GetText(101, StringTable.GetString(-635240218))
        Me.LogLabel.Text = TextBuilder.GetText(61, StringTable.GetString(-635240205))
        Me.OutputFolderLabel.Text = TextBuilder.GetText(52, StringTable.GetString(-635239679))
        Me.QueueLabel.Text = TextBuilder.GetText(88, StringTable.GetString(-635239640))
        Me.QualityLabel.Text = TextBuilder.GetText(36, StringTable.GetString(-635239622))
        Me.ProxyAddressLabel.Text = TextBuilder.GetText(35, StringTable.GetString(-635239612))
        Me.SelectedRangeRadio.Text = TextBuilder.GetText(104, StringTable.GetString(-635239596))
        Me.ThreadAutoRadio.Text = TextBuilder.GetText(19, StringTable.GetString(-635239577))
        Me.ClosePriceRadio.Text = TextBuilder.GetText(115, StringTable.GetString(-635239557))
        Me.SourceRadioTwo.Text = TextBuilder.GetText(27, StringTable.GetString(-635239543))
        Me.SourceRadioOne.Text = TextBuilder.GetText(26, StringTable.GetString(-635239523))
        Me.ProxyNoneRadio.Text = TextBuilder.GetText(21, StringTable.GetString(-635239506))
        Me.ProxyHttpRadio.Text = TextBuilder.GetText(22, StringTable.GetString(-635239499))
        Me.ThreadSingleRadio.Text = TextBuilder.GetText(17, StringTable.GetString(-635239460))
        Me.AllSheetsRadio.Text = TextBuilder.GetText(105, StringTable.GetString(-635239442))
        Me.ActiveSheetRadio.Text = TextBuilder.GetText(103, StringTable.GetString(-635239452))
        Me.ThreadMultiRadio.Text = TextBuilder.GetText(18, StringTable.GetString(-635239435))
        Me.FirstTab.Text = TextBuilder.GetText(2, StringTable.GetString(-635239928))
        Me.SecondTab.Text = TextBuilder.GetText(15, StringTable.GetString(-635239920))
        Me.SettingsTab.Text = TextBuilder.GetText(31, StringTable.GetString(-635239873))
        Me.LogTab.Text = TextBuilder.GetText(106, StringTable.GetString(-635239859))
    End Sub


    ''' <summary>
    ''' Detaching on Disposed keeps the shared LanguageChanged event from holding this form and from
    ''' calling ml_UpdateControls on disposed controls.
    ''' </summary>
    Private Sub OnLanguageUnsubscribe(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles Me.Disposed

        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

        UnhookRefEditEvents()

    End Sub


    ''' <summary>
    ''' Each queue button hands the grid to one manager operation and then refreshes the button
    ''' states. Button and handler names are paired as written in the Handles clauses.
    ''' </summary>
    Private Sub OnMoveUpClick(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles QueueMoveUpButton.Click

        DownloaderXLManager.DataGridViewUp(Me.QueueGrid)
        RefreshGridButtons()

    End Sub

    ''' <summary>
    ''' QueueClearButton drives DataGridViewDown, matching its tooltip slot in ApplyTooltips.
    ''' </summary>
    Private Sub OnMoveDownClick(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles QueueClearButton.Click

        DownloaderXLManager.DataGridViewDown(Me.QueueGrid)
        RefreshGridButtons()

    End Sub

    Private Sub OnDeleteClick(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles QueueRemoveButton.Click

        DownloaderXLManager.DataGridViewDel(Me.QueueGrid)
        RefreshGridButtons()

    End Sub

    ''' <summary>
    ''' QueueAddButton drives DataGridViewDelAll, which removes the whole queue.
    ''' </summary>
    Private Sub OnDeleteAllClick(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles QueueAddButton.Click

        DownloaderXLManager.DataGridViewDelAll(Me.QueueGrid)
        RefreshGridButtons()

    End Sub

    ''' <summary>
    ''' Every grid change routes here so the button states, the count label and the download and
    ''' export buttons stay in step with the rows.
    ''' </summary>
    Private Sub RefreshGridButtons()

        DownloaderXLManager.EnableGrourButtomDataGridView(Me.QueueGrid, QueueMoveUpButton, _
                                      QueueClearButton, QueueRemoveButton, _
                                      QueueAddButton)

        DownloaderXLManager.DataGridCount(Me.QueueGrid, Me.QueueLabel)

        UpdateGridButtonsEnabled()

    End Sub

    Private Sub UpdateGridButtonsEnabled() Handles MyBase.Load

        ' Download and export need a ticker row besides the grid's new-row line, so with zero or
        ' one row both buttons are disabled. This also runs on form Load through Handles.
        If Me.QueueGrid.Rows.Count > 1 Then

            Me.StartButton.Enabled = True
            Me.PauseButton.Enabled = True
        Else
            Me.StartButton.Enabled = False
            Me.PauseButton.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' These four grid events cover edits, user deletions and user additions. Changes made through
    ''' the manager reach RefreshGridButtons through the button handlers above instead.
    ''' </summary>
    Private Sub OnGridCellChanged( _
        ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles QueueGrid.CellValueChanged

        RefreshGridButtons()

    End Sub

    Private Sub OnGridCellEndEdit( _
        ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles QueueGrid.CellEndEdit

        RefreshGridButtons()
    End Sub

    Private Sub OnGridRowRemoved( _
        ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles QueueGrid.UserDeletedRow

        RefreshGridButtons()

    End Sub

    Private Sub OnGridRowAdded( _
        ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles QueueGrid.UserAddedRow

        RefreshGridButtons()

    End Sub

    ''' <summary>
    ''' Same rule LoadSettings applies from RangeView: StartDatePicker is editable only while
    ''' SourceRadioTwo is checked.
    ''' </summary>
    Private Sub UpdateDateRangeEnabled()

        If Me.SourceRadioTwo.Checked Then
            Me.StartDatePicker.Enabled = True
        Else
            Me.StartDatePicker.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Builds a dot-prefixed list of the ticked fields for the source selected in
    ''' SchedulePresetCombo. Date applies to every source; the other boxes map per index, and index
    ''' 3 uses only ExtraCheck3.
    ''' </summary>
    Private Function BuildSelectedColumns() As String

        ' Stays Nothing if no box is ticked or if anything throws. Callers get Nothing, not an
        ' empty string, in both cases.
        Dim selectedColumns As String = Nothing

        Try
            Dim mTmpString As String = Nothing

            ' Date is added before the source check, so it is the only field possible when
            ' SchedulePresetCombo has no selection (-1) or an index above 3.
            If Me.LogCheck.Checked Then
                mTmpString = mTmpString & ".Date"
            End If

            ' Source 0 offers all seven fields, with EnableSslCheck mapped to AdjClose.
            If SchedulePresetCombo.SelectedIndex = 0 Then
                If Me.ExtraCheck3.Checked Then
                    mTmpString = mTmpString & ".Open"
                End If
                If Me.CompressCheck.Checked Then
                    mTmpString = mTmpString & ".High"
                End If
                If Me.ExtraCheck2.Checked Then
                    mTmpString = mTmpString & ".Low"
                End If
                If Me.ExtraCheck1.Checked Then
                    mTmpString = mTmpString & ".Close"
                End If
                If Me.KeepAliveCheck.Checked Then
                    mTmpString = mTmpString & ".Volume"
                End If
                If Me.EnableSslCheck.Checked Then
                    mTmpString = mTmpString & ".AdjClose"
                End If

            ElseIf SchedulePresetCombo.SelectedIndex = 2 Then

                If Me.ExtraCheck3.Checked Then
                    mTmpString = mTmpString & ".Open"
                End If
                If Me.CompressCheck.Checked Then
                    mTmpString = mTmpString & ".High"
                End If
                If Me.ExtraCheck2.Checked Then
                    mTmpString = mTmpString & ".Low"
                End If
                If Me.ExtraCheck1.Checked Then
                    mTmpString = mTmpString & ".Close"
                End If
                If Me.KeepAliveCheck.Checked Then
                    mTmpString = mTmpString & ".Volume"
                End If
                If Me.EnableSslCheck.Checked Then
                    ' Source 2 maps EnableSslCheck to Ord instead of AdjClose. Its other five
                    ' boxes map as for source 0.
                    mTmpString = mTmpString & ".Ord"
                End If

            ElseIf SchedulePresetCombo.SelectedIndex = 3 Then
                ' Source 3 offers only OpenIntrest, through ExtraCheck3. Every other ticked box
                ' except Date is ignored.
                If Me.ExtraCheck3.Checked Then
                    mTmpString = mTmpString & ".OpenIntrest"
                End If

            ElseIf SchedulePresetCombo.SelectedIndex = 1 Then
                ' Source 1 takes the same five price and volume fields and ignores EnableSslCheck.
                If Me.ExtraCheck3.Checked Then
                    mTmpString = mTmpString & ".Open"
                End If
                If Me.CompressCheck.Checked Then
                    mTmpString = mTmpString & ".High"
                End If
                If Me.ExtraCheck2.Checked Then
                    mTmpString = mTmpString & ".Low"
                End If
                If Me.ExtraCheck1.Checked Then
                    mTmpString = mTmpString & ".Close"
                End If
                If Me.KeepAliveCheck.Checked Then
                    mTmpString = mTmpString & ".Volume"
                End If
            End If

            ' Example: with source 0 and Date, Open and Close ticked, the result is
            ' ".Date.Open.Close". The leading dot comes from every field adding its own dot.
            selectedColumns = mTmpString

        Catch ex As Exception

        End Try

        Return selectedColumns

    End Function

#End Region

End Class
End Namespace
