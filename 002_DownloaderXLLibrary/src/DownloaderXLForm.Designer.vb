Namespace DownloaderXLLibrary
Partial Class DownloaderXLForm
    Inherits System.Windows.Forms.Form

    'Обязательный метод для поддержки конструктора - не изменяйте
    'содержимое данного метода при помощи редактора кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DownloaderXLForm))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainTabControl = New System.Windows.Forms.TabControl()
        Me.FirstTab = New System.Windows.Forms.TabPage()
        Me.RangeLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.SchedulePresetCombo = New System.Windows.Forms.ComboBox()
        Me.ScheduleLabel = New System.Windows.Forms.Label()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.DateOptionCheckBox = New System.Windows.Forms.CheckBox()
        Me.SourceGroup = New System.Windows.Forms.GroupBox()
        Me.EnableSslCheck = New System.Windows.Forms.CheckBox()
        Me.KeepAliveCheck = New System.Windows.Forms.CheckBox()
        Me.ExtraCheck1 = New System.Windows.Forms.CheckBox()
        Me.ExtraCheck2 = New System.Windows.Forms.CheckBox()
        Me.CompressCheck = New System.Windows.Forms.CheckBox()
        Me.ExtraCheck3 = New System.Windows.Forms.CheckBox()
        Me.LogCheck = New System.Windows.Forms.CheckBox()
        Me.ProgressPanel = New System.Windows.Forms.Panel()
        Me.QueueGroup = New System.Windows.Forms.GroupBox()
        Me.PauseButton = New System.Windows.Forms.Button()
        Me.QueueActionButton = New System.Windows.Forms.Button()
        Me.QueueGrid = New System.Windows.Forms.DataGridView()
        Me.QueueUrlColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.QueueLabel = New System.Windows.Forms.Label()
        Me.QueueAddButton = New System.Windows.Forms.Button()
        Me.QueueRemoveButton = New System.Windows.Forms.Button()
        Me.QueueClearButton = New System.Windows.Forms.Button()
        Me.QueueMoveUpButton = New System.Windows.Forms.Button()
        Me.SecondTab = New System.Windows.Forms.TabPage()
        Me.ProxyGroup = New System.Windows.Forms.GroupBox()
        Me.ProxyNoneRadio = New System.Windows.Forms.RadioButton()
        Me.ProxyHttpRadio = New System.Windows.Forms.RadioButton()
        Me.ThreadGroup = New System.Windows.Forms.GroupBox()
        Me.ThreadSingleRadio = New System.Windows.Forms.RadioButton()
        Me.ThreadMultiRadio = New System.Windows.Forms.RadioButton()
        Me.ThreadAutoRadio = New System.Windows.Forms.RadioButton()
        Me.DateGroup = New System.Windows.Forms.GroupBox()
        Me.StartDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.StartDateLabel = New System.Windows.Forms.Label()
        Me.EndDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.EndDateLabel2 = New System.Windows.Forms.Label()
        Me.SourceRadioOne = New System.Windows.Forms.RadioButton()
        Me.SourceRadioTwo = New System.Windows.Forms.RadioButton()
        Me.LogTab = New System.Windows.Forms.TabPage()
        Me.RowsPanel = New System.Windows.Forms.Panel()
        Me.TickerCaptionLabel = New System.Windows.Forms.Label()
        Me.RangeCaptionLabel = New System.Windows.Forms.Label()
        Me.MaxRowsUpDown = New System.Windows.Forms.NumericUpDown()
        Me.AdvancedGroup = New System.Windows.Forms.GroupBox()
        Me.PeriodLabel = New System.Windows.Forms.Label()
        Me.PeriodUnitLabel = New System.Windows.Forms.Label()
        Me.PeriodUpDown = New System.Windows.Forms.NumericUpDown()
        Me.TickerLimitUpDown = New System.Windows.Forms.NumericUpDown()
        Me.AdvancedOneRadio = New System.Windows.Forms.RadioButton()
        Me.AdvancedTwoRadio = New System.Windows.Forms.RadioButton()
        Me.OpenPriceRadio = New System.Windows.Forms.RadioButton()
        Me.AdvancedThreeRadio = New System.Windows.Forms.RadioButton()
        Me.LowPriceRadio = New System.Windows.Forms.RadioButton()
        Me.ClosePriceRadio = New System.Windows.Forms.RadioButton()
        Me.HeadersCheckBox = New System.Windows.Forms.CheckBox()
        Me.HistoryCheck = New System.Windows.Forms.CheckBox()
        Me.LogLabel = New System.Windows.Forms.Label()
        Me.ThemeComboBox = New System.Windows.Forms.ComboBox()
        Me.SettingsTab = New System.Windows.Forms.TabPage()
        Me.RangeRefEdit = New RefEditControl.Excel2010RefEdit()
        Me.EndDateLabel = New System.Windows.Forms.Label()
        Me.SheetComboBox = New System.Windows.Forms.ComboBox()
        Me.HistoryComboBox = New System.Windows.Forms.ComboBox()
        Me.UrlTextBox = New System.Windows.Forms.TextBox()
        Me.UrlHintLabel = New System.Windows.Forms.Label()
        Me.UrlLabel = New System.Windows.Forms.Label()
        Me.HistoryCountLabel = New System.Windows.Forms.Label()
        Me.HistoryGroup = New System.Windows.Forms.GroupBox()
        Me.ActiveSheetRadio = New System.Windows.Forms.RadioButton()
        Me.SelectedRangeRadio = New System.Windows.Forms.RadioButton()
        Me.AllSheetsRadio = New System.Windows.Forms.RadioButton()
        Me.LogPanel = New System.Windows.Forms.Panel()
        Me.QualityComboBox = New System.Windows.Forms.ComboBox()
        Me.ProxyAddressLabel = New System.Windows.Forms.Label()
        Me.ThemeLabel = New System.Windows.Forms.Label()
        Me.OutputFolderLabel = New System.Windows.Forms.Label()
        Me.LanguageComboBox = New System.Windows.Forms.ComboBox()
        Me.FormatComboBox = New System.Windows.Forms.ComboBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ShowProgressCheck = New System.Windows.Forms.CheckBox()
        Me.QualityLabel = New System.Windows.Forms.Label()
        Me.ConnectionLimitBox = New System.Windows.Forms.NumericUpDown()
        Me.OptionsTabPage = New System.Windows.Forms.TabPage()
        Me.HelpLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.FooterPictureBox = New System.Windows.Forms.PictureBox()
        Me.ForumLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox()
        Me.SiteLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.InputErrorProvider = New System.Windows.Forms.ErrorProvider(Me._components)
        Me.StartButton = New System.Windows.Forms.Button()
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.OpenListDialog = New System.Windows.Forms.OpenFileDialog()
        Me.SaveListDialog = New System.Windows.Forms.SaveFileDialog()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SymbolLabel = New System.Windows.Forms.Label()
        Me.TickerTextBox = New System.Windows.Forms.TextBox()
        Me.MainTabControl.SuspendLayout()
        Me.FirstTab.SuspendLayout()
        Me.ButtonLayoutPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.SourceGroup.SuspendLayout()
        Me.ProgressPanel.SuspendLayout()
        Me.QueueGroup.SuspendLayout()
        CType(Me.QueueGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SecondTab.SuspendLayout()
        Me.ProxyGroup.SuspendLayout()
        Me.ThreadGroup.SuspendLayout()
        Me.DateGroup.SuspendLayout()
        Me.LogTab.SuspendLayout()
        Me.RowsPanel.SuspendLayout()
        CType(Me.MaxRowsUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvancedGroup.SuspendLayout()
        CType(Me.PeriodUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TickerLimitUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SettingsTab.SuspendLayout()
        Me.HistoryGroup.SuspendLayout()
        Me.LogPanel.SuspendLayout()
        CType(Me.ConnectionLimitBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsTabPage.SuspendLayout()
        CType(Me.FooterPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainTabControl
        '
        resources.ApplyResources(Me.MainTabControl, "tabCtrlPrimary")
        Me.MainTabControl.Controls.Add(Me.FirstTab)
        Me.MainTabControl.Controls.Add(Me.SecondTab)
        Me.MainTabControl.Controls.Add(Me.LogTab)
        Me.MainTabControl.Controls.Add(Me.SettingsTab)
        Me.MainTabControl.Controls.Add(Me.OptionsTabPage)
        Me.MainTabControl.Name = "tabCtrlPrimary"
        Me.MainTabControl.SelectedIndex = 0
        '
        'FirstTab
        '
        Me.FirstTab.Controls.Add(Me.RangeLinkLabel)
        Me.FirstTab.Controls.Add(Me.VersionLabel)
        Me.FirstTab.Controls.Add(Me.SchedulePresetCombo)
        Me.FirstTab.Controls.Add(Me.ScheduleLabel)
        Me.FirstTab.Controls.Add(Me.ButtonLayoutPanel)
        resources.ApplyResources(Me.FirstTab, "tabPrimaryMain")
        Me.FirstTab.Name = "tabPrimaryMain"
        Me.FirstTab.UseVisualStyleBackColor = True
        '
        'RangeLinkLabel
        '
        resources.ApplyResources(Me.RangeLinkLabel, "lnkLblMainBookStatus")
        Me.RangeLinkLabel.Name = "lnkLblMainBookStatus"
        Me.RangeLinkLabel.TabStop = True
        '
        'VersionLabel
        '
        resources.ApplyResources(Me.VersionLabel, "Label12")
        Me.VersionLabel.Name = "Label12"
        '
        'SchedulePresetCombo
        '
        resources.ApplyResources(Me.SchedulePresetCombo, "cmbMainActiveSheets")
        Me.SchedulePresetCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SchedulePresetCombo.FormattingEnabled = True
        Me.SchedulePresetCombo.Items.AddRange(New Object() {resources.GetString("cmbMainActiveSheets.Items"), resources.GetString("cmbMainActiveSheets.Items1"), resources.GetString("cmbMainActiveSheets.Items2"), resources.GetString("cmbMainActiveSheets.Items3"), resources.GetString("cmbMainActiveSheets.Items4"), resources.GetString("cmbMainActiveSheets.Items5")})
        Me.SchedulePresetCombo.Name = "cmbMainActiveSheets"
        '
        'ScheduleLabel
        '
        resources.ApplyResources(Me.ScheduleLabel, "Label8")
        Me.ScheduleLabel.Name = "Label8"
        '
        'ButtonLayoutPanel
        '
        resources.ApplyResources(Me.ButtonLayoutPanel, "tabLayoutMainBottom")
        Me.ButtonLayoutPanel.Controls.Add(Me.OptionsPanel, 1, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.ProgressPanel, 0, 0)
        Me.ButtonLayoutPanel.Name = "tabLayoutMainBottom"
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.DateOptionCheckBox)
        Me.OptionsPanel.Controls.Add(Me.SourceGroup)
        resources.ApplyResources(Me.OptionsPanel, "pnlMainDownloadGropupSheet")
        Me.OptionsPanel.Name = "pnlMainDownloadGropupSheet"
        '
        'DateOptionCheckBox
        '
        resources.ApplyResources(Me.DateOptionCheckBox, "chkbxResumeIsOn")
        Me.DateOptionCheckBox.Name = "chkbxResumeIsOn"
        Me.DateOptionCheckBox.UseVisualStyleBackColor = True
        '
        'SourceGroup
        '
        resources.ApplyResources(Me.SourceGroup, "GroupBox2")
        Me.SourceGroup.Controls.Add(Me.EnableSslCheck)
        Me.SourceGroup.Controls.Add(Me.KeepAliveCheck)
        Me.SourceGroup.Controls.Add(Me.ExtraCheck1)
        Me.SourceGroup.Controls.Add(Me.ExtraCheck2)
        Me.SourceGroup.Controls.Add(Me.CompressCheck)
        Me.SourceGroup.Controls.Add(Me.ExtraCheck3)
        Me.SourceGroup.Controls.Add(Me.LogCheck)
        Me.SourceGroup.Name = "GroupBox2"
        Me.SourceGroup.TabStop = False
        '
        'EnableSslCheck
        '
        resources.ApplyResources(Me.EnableSslCheck, "btnAddControlGroup")
        Me.EnableSslCheck.Checked = True
        Me.EnableSslCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EnableSslCheck.Name = "btnAddControlGroup"
        Me.EnableSslCheck.UseVisualStyleBackColor = True
        '
        'KeepAliveCheck
        '
        resources.ApplyResources(Me.KeepAliveCheck, "btnAddGroup")
        Me.KeepAliveCheck.Checked = True
        Me.KeepAliveCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.KeepAliveCheck.Name = "btnAddGroup"
        Me.KeepAliveCheck.UseVisualStyleBackColor = True
        '
        'ExtraCheck1
        '
        resources.ApplyResources(Me.ExtraCheck1, "btnRemoveAll")
        Me.ExtraCheck1.Checked = True
        Me.ExtraCheck1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ExtraCheck1.Name = "btnRemoveAll"
        Me.ExtraCheck1.UseVisualStyleBackColor = True
        '
        'ExtraCheck2
        '
        resources.ApplyResources(Me.ExtraCheck2, "btnRemove")
        Me.ExtraCheck2.Checked = True
        Me.ExtraCheck2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ExtraCheck2.Name = "btnRemove"
        Me.ExtraCheck2.UseVisualStyleBackColor = True
        '
        'CompressCheck
        '
        resources.ApplyResources(Me.CompressCheck, "btnClear")
        Me.CompressCheck.Checked = True
        Me.CompressCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CompressCheck.Name = "btnClear"
        Me.CompressCheck.UseVisualStyleBackColor = True
        '
        'ExtraCheck3
        '
        resources.ApplyResources(Me.ExtraCheck3, "btnUpdate")
        Me.ExtraCheck3.Checked = True
        Me.ExtraCheck3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ExtraCheck3.Name = "btnUpdate"
        Me.ExtraCheck3.UseVisualStyleBackColor = True
        '
        'LogCheck
        '
        resources.ApplyResources(Me.LogCheck, "btnAdd")
        Me.LogCheck.Checked = True
        Me.LogCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.LogCheck.Name = "btnAdd"
        Me.LogCheck.UseVisualStyleBackColor = True
        '
        'ProgressPanel
        '
        Me.ProgressPanel.Controls.Add(Me.QueueGroup)
        resources.ApplyResources(Me.ProgressPanel, "pnlGroupQue")
        Me.ProgressPanel.Name = "pnlGroupQue"
        '
        'QueueGroup
        '
        Me.QueueGroup.Controls.Add(Me.PauseButton)
        Me.QueueGroup.Controls.Add(Me.QueueActionButton)
        Me.QueueGroup.Controls.Add(Me.QueueGrid)
        Me.QueueGroup.Controls.Add(Me.QueueLabel)
        Me.QueueGroup.Controls.Add(Me.QueueAddButton)
        Me.QueueGroup.Controls.Add(Me.QueueRemoveButton)
        Me.QueueGroup.Controls.Add(Me.QueueClearButton)
        Me.QueueGroup.Controls.Add(Me.QueueMoveUpButton)
        resources.ApplyResources(Me.QueueGroup, "gpBxSheetsGroup")
        Me.QueueGroup.Name = "gpBxSheetsGroup"
        Me.QueueGroup.TabStop = False
        '
        'PauseButton
        '
        resources.ApplyResources(Me.PauseButton, "btnCancelAll")
        Me.PauseButton.Name = "btnCancelAll"
        Me.PauseButton.UseVisualStyleBackColor = True
        '
        'QueueActionButton
        '
        resources.ApplyResources(Me.QueueActionButton, "btnCancelSheet")
        Me.QueueActionButton.Name = "btnCancelSheet"
        Me.QueueActionButton.UseVisualStyleBackColor = True
        '
        'QueueGrid
        '
        resources.ApplyResources(Me.QueueGrid, "dgvGroupGroup")
        Me.QueueGrid.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.QueueGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.QueueGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.QueueGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.QueueUrlColumn})
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.QueueGrid.DefaultCellStyle = DataGridViewCellStyle7
        Me.QueueGrid.Name = "dgvGroupGroup"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.QueueGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle8
        '
        'QueueUrlColumn
        '
        Me.QueueUrlColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.QueueUrlColumn, "GroupNameColumn")
        Me.QueueUrlColumn.Name = "GroupNameColumn"
        '
        'QueueLabel
        '
        resources.ApplyResources(Me.QueueLabel, "lblGroupPath")
        Me.QueueLabel.Name = "lblGroupPath"
        '
        'QueueAddButton
        '
        resources.ApplyResources(Me.QueueAddButton, "btnGroupDastination")
        Me.QueueAddButton.Name = "btnGroupDastination"
        Me.QueueAddButton.UseVisualStyleBackColor = True
        '
        'QueueRemoveButton
        '
        resources.ApplyResources(Me.QueueRemoveButton, "btnAddSheet")
        Me.QueueRemoveButton.Image = LocalizedResources.RemoveIcon
        Me.QueueRemoveButton.Name = "btnAddSheet"
        Me.QueueRemoveButton.UseVisualStyleBackColor = True
        '
        'QueueClearButton
        '
        resources.ApplyResources(Me.QueueClearButton, "btnReset")
        Me.QueueClearButton.Image = LocalizedResources.ClearIcon
        Me.QueueClearButton.Name = "btnReset"
        Me.QueueClearButton.UseVisualStyleBackColor = True
        '
        'QueueMoveUpButton
        '
        resources.ApplyResources(Me.QueueMoveUpButton, "QueueMoveUpButton")
        Me.QueueMoveUpButton.Image = LocalizedResources.MoveUpIcon
        Me.QueueMoveUpButton.Name = "QueueMoveUpButton"
        Me.QueueMoveUpButton.UseVisualStyleBackColor = True
        '
        'SecondTab
        '
        Me.SecondTab.Controls.Add(Me.ProxyGroup)
        Me.SecondTab.Controls.Add(Me.ThreadGroup)
        Me.SecondTab.Controls.Add(Me.DateGroup)
        resources.ApplyResources(Me.SecondTab, "tabSecondaryDateTime")
        Me.SecondTab.Name = "tabSecondaryDateTime"
        Me.SecondTab.UseVisualStyleBackColor = True
        '
        'ProxyGroup
        '
        resources.ApplyResources(Me.ProxyGroup, "GroupBox1")
        Me.ProxyGroup.Controls.Add(Me.ProxyNoneRadio)
        Me.ProxyGroup.Controls.Add(Me.ProxyHttpRadio)
        Me.ProxyGroup.Name = "GroupBox1"
        Me.ProxyGroup.TabStop = False
        '
        'ProxyNoneRadio
        '
        resources.ApplyResources(Me.ProxyNoneRadio, "RadioButton2")
        Me.ProxyNoneRadio.Name = "RadioButton2"
        Me.ProxyNoneRadio.TabStop = True
        Me.ProxyNoneRadio.UseVisualStyleBackColor = True
        '
        'ProxyHttpRadio
        '
        resources.ApplyResources(Me.ProxyHttpRadio, "RadioButton1")
        Me.ProxyHttpRadio.Checked = True
        Me.ProxyHttpRadio.Name = "RadioButton1"
        Me.ProxyHttpRadio.TabStop = True
        Me.ProxyHttpRadio.UseVisualStyleBackColor = True
        '
        'ThreadGroup
        '
        resources.ApplyResources(Me.ThreadGroup, "ThreadGroup")
        Me.ThreadGroup.Controls.Add(Me.ThreadSingleRadio)
        Me.ThreadGroup.Controls.Add(Me.ThreadMultiRadio)
        Me.ThreadGroup.Controls.Add(Me.ThreadAutoRadio)
        Me.ThreadGroup.Name = "ThreadGroup"
        Me.ThreadGroup.TabStop = False
        '
        'ThreadSingleRadio
        '
        resources.ApplyResources(Me.ThreadSingleRadio, "ThreadSingleRadio")
        Me.ThreadSingleRadio.Name = "ThreadSingleRadio"
        Me.ThreadSingleRadio.UseVisualStyleBackColor = True
        '
        'ThreadMultiRadio
        '
        resources.ApplyResources(Me.ThreadMultiRadio, "ThreadMultiRadio")
        Me.ThreadMultiRadio.Name = "ThreadMultiRadio"
        Me.ThreadMultiRadio.UseVisualStyleBackColor = True
        '
        'ThreadAutoRadio
        '
        resources.ApplyResources(Me.ThreadAutoRadio, "ThreadAutoRadio")
        Me.ThreadAutoRadio.Checked = True
        Me.ThreadAutoRadio.Name = "ThreadAutoRadio"
        Me.ThreadAutoRadio.TabStop = True
        Me.ThreadAutoRadio.UseVisualStyleBackColor = True
        '
        'DateGroup
        '
        resources.ApplyResources(Me.DateGroup, "grpBxTimeLimits")
        Me.DateGroup.Controls.Add(Me.StartDatePicker)
        Me.DateGroup.Controls.Add(Me.StartDateLabel)
        Me.DateGroup.Controls.Add(Me.EndDatePicker)
        Me.DateGroup.Controls.Add(Me.EndDateLabel2)
        Me.DateGroup.Controls.Add(Me.SourceRadioOne)
        Me.DateGroup.Controls.Add(Me.SourceRadioTwo)
        Me.DateGroup.Name = "grpBxTimeLimits"
        Me.DateGroup.TabStop = False
        '
        'StartDatePicker
        '
        resources.ApplyResources(Me.StartDatePicker, "dtdpStartTime")
        Me.StartDatePicker.Name = "dtdpStartTime"
        '
        'StartDateLabel
        '
        resources.ApplyResources(Me.StartDateLabel, "lblStartTime")
        Me.StartDateLabel.Name = "lblStartTime"
        '
        'EndDatePicker
        '
        resources.ApplyResources(Me.EndDatePicker, "dtdpEndTime")
        Me.EndDatePicker.Name = "dtdpEndTime"
        '
        'EndDateLabel2
        '
        resources.ApplyResources(Me.EndDateLabel2, "lblEndTime")
        Me.EndDateLabel2.Name = "lblEndTime"
        '
        'SourceRadioOne
        '
        resources.ApplyResources(Me.SourceRadioOne, "rbtnTimer")
        Me.SourceRadioOne.Name = "rbtnTimer"
        Me.SourceRadioOne.UseVisualStyleBackColor = True
        '
        'SourceRadioTwo
        '
        resources.ApplyResources(Me.SourceRadioTwo, "rbtnNow")
        Me.SourceRadioTwo.Checked = True
        Me.SourceRadioTwo.Name = "rbtnNow"
        Me.SourceRadioTwo.TabStop = True
        Me.SourceRadioTwo.UseVisualStyleBackColor = True
        '
        'LogTab
        '
        Me.LogTab.Controls.Add(Me.RowsPanel)
        Me.LogTab.Controls.Add(Me.AdvancedGroup)
        Me.LogTab.Controls.Add(Me.HeadersCheckBox)
        Me.LogTab.Controls.Add(Me.HistoryCheck)
        Me.LogTab.Controls.Add(Me.LogLabel)
        Me.LogTab.Controls.Add(Me.ThemeComboBox)
        resources.ApplyResources(Me.LogTab, "tabSecondaryRecalculate")
        Me.LogTab.Name = "tabSecondaryRecalculate"
        Me.LogTab.UseVisualStyleBackColor = True
        '
        'RowsPanel
        '
        resources.ApplyResources(Me.RowsPanel, "pnlRecordData")
        Me.RowsPanel.Controls.Add(Me.TickerCaptionLabel)
        Me.RowsPanel.Controls.Add(Me.RangeCaptionLabel)
        Me.RowsPanel.Controls.Add(Me.MaxRowsUpDown)
        Me.RowsPanel.Name = "pnlRecordData"
        '
        'TickerCaptionLabel
        '
        resources.ApplyResources(Me.TickerCaptionLabel, "TickerCaptionLabel")
        Me.TickerCaptionLabel.Name = "TickerCaptionLabel"
        '
        'RangeCaptionLabel
        '
        resources.ApplyResources(Me.RangeCaptionLabel, "RangeCaptionLabel")
        Me.RangeCaptionLabel.Name = "RangeCaptionLabel"
        '
        'MaxRowsUpDown
        '
        resources.ApplyResources(Me.MaxRowsUpDown, "MaxRowsUpDown")
        Me.MaxRowsUpDown.Name = "MaxRowsUpDown"
        '
        'AdvancedGroup
        '
        resources.ApplyResources(Me.AdvancedGroup, "GroupBox4")
        Me.AdvancedGroup.Controls.Add(Me.PeriodLabel)
        Me.AdvancedGroup.Controls.Add(Me.PeriodUnitLabel)
        Me.AdvancedGroup.Controls.Add(Me.PeriodUpDown)
        Me.AdvancedGroup.Controls.Add(Me.TickerLimitUpDown)
        Me.AdvancedGroup.Controls.Add(Me.AdvancedOneRadio)
        Me.AdvancedGroup.Controls.Add(Me.AdvancedTwoRadio)
        Me.AdvancedGroup.Controls.Add(Me.AdvancedThreeRadio)
        Me.AdvancedGroup.Controls.Add(Me.OpenPriceRadio)
        Me.AdvancedGroup.Controls.Add(Me.LowPriceRadio)
        Me.AdvancedGroup.Controls.Add(Me.ClosePriceRadio)
        Me.AdvancedGroup.Name = "GroupBox4"
        Me.AdvancedGroup.TabStop = False
        '
        'PeriodLabel
        '
        resources.ApplyResources(Me.PeriodLabel, "lblTimesPer")
        Me.PeriodLabel.Name = "lblTimesPer"
        '
        'PeriodUnitLabel
        '
        resources.ApplyResources(Me.PeriodUnitLabel, "Label5")
        Me.PeriodUnitLabel.Name = "Label5"
        '
        'PeriodUpDown
        '
        resources.ApplyResources(Me.PeriodUpDown, "numUpDwnEvery")
        Me.PeriodUpDown.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.PeriodUpDown.Name = "numUpDwnEvery"
        Me.PeriodUpDown.Value = New Decimal(New Integer() {14, 0, 0, 0})
        '
        'TickerLimitUpDown
        '
        resources.ApplyResources(Me.TickerLimitUpDown, "numUpDwnTimes")
        Me.TickerLimitUpDown.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.TickerLimitUpDown.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.TickerLimitUpDown.Name = "numUpDwnTimes"
        Me.TickerLimitUpDown.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'AdvancedOneRadio
        '
        resources.ApplyResources(Me.AdvancedOneRadio, "rbtnEvery")
        Me.AdvancedOneRadio.Name = "rbtnEvery"
        Me.AdvancedOneRadio.UseVisualStyleBackColor = True
        '
        'AdvancedTwoRadio
        '
        resources.ApplyResources(Me.AdvancedTwoRadio, "rbtnTimes")
        Me.AdvancedTwoRadio.Name = "rbtnTimes"
        Me.AdvancedTwoRadio.UseVisualStyleBackColor = True
        '
        'AdvancedThreeRadio
        '
        resources.ApplyResources(Me.AdvancedThreeRadio, "rbtnChange")
        Me.AdvancedThreeRadio.Name = "rbtnChange"
        Me.AdvancedThreeRadio.UseVisualStyleBackColor = True
        '
        'OpenPriceRadio
        '
        resources.ApplyResources(Me.OpenPriceRadio, "RadioButton8")
        Me.OpenPriceRadio.Name = "RadioButton8"
        Me.OpenPriceRadio.UseVisualStyleBackColor = True
        '
        'LowPriceRadio
        '
        resources.ApplyResources(Me.LowPriceRadio, "RadioButton7")
        Me.LowPriceRadio.Name = "RadioButton7"
        Me.LowPriceRadio.UseVisualStyleBackColor = True
        '
        'ClosePriceRadio
        '
        resources.ApplyResources(Me.ClosePriceRadio, "rbtnClose")
        Me.ClosePriceRadio.Checked = True
        Me.ClosePriceRadio.Name = "rbtnClose"
        Me.ClosePriceRadio.TabStop = True
        Me.ClosePriceRadio.UseVisualStyleBackColor = True
        '
        'HeadersCheckBox
        '
        resources.ApplyResources(Me.HeadersCheckBox, "chkBxYieldExcell")
        Me.HeadersCheckBox.Checked = True
        Me.HeadersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HeadersCheckBox.Name = "chkBxYieldExcell"
        Me.HeadersCheckBox.UseVisualStyleBackColor = True
        '
        'HistoryCheck
        '
        resources.ApplyResources(Me.HistoryCheck, "chkBxYieldApp")
        Me.HistoryCheck.Checked = True
        Me.HistoryCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HistoryCheck.Name = "chkBxYieldApp"
        Me.HistoryCheck.UseVisualStyleBackColor = True
        '
        'LogLabel
        '
        resources.ApplyResources(Me.LogLabel, "lblSwitchExcell")
        Me.LogLabel.Name = "lblSwitchExcell"
        '
        'ThemeComboBox
        '
        resources.ApplyResources(Me.ThemeComboBox, "cmbSwitchBack")
        Me.ThemeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ThemeComboBox.FormattingEnabled = True
        Me.ThemeComboBox.Items.AddRange(New Object() {resources.GetString("cmbSwitchBack.Items"), resources.GetString("cmbSwitchBack.Items1"), resources.GetString("cmbSwitchBack.Items2"), resources.GetString("cmbSwitchBack.Items3"), resources.GetString("cmbSwitchBack.Items4"), resources.GetString("cmbSwitchBack.Items5")})
        Me.ThemeComboBox.Name = "cmbSwitchBack"
        '
        'SettingsTab
        '
        Me.SettingsTab.Controls.Add(Me.TickerTextBox)
        Me.SettingsTab.Controls.Add(Me.SymbolLabel)
        Me.SettingsTab.Controls.Add(Me.RangeRefEdit)
        Me.SettingsTab.Controls.Add(Me.EndDateLabel)
        Me.SettingsTab.Controls.Add(Me.SheetComboBox)
        Me.SettingsTab.Controls.Add(Me.HistoryComboBox)
        Me.SettingsTab.Controls.Add(Me.UrlTextBox)
        Me.SettingsTab.Controls.Add(Me.UrlHintLabel)
        Me.SettingsTab.Controls.Add(Me.UrlLabel)
        Me.SettingsTab.Controls.Add(Me.HistoryCountLabel)
        Me.SettingsTab.Controls.Add(Me.HistoryGroup)
        Me.SettingsTab.Controls.Add(Me.LogPanel)
        Me.SettingsTab.Controls.Add(Me.ThemeLabel)
        Me.SettingsTab.Controls.Add(Me.OutputFolderLabel)
        Me.SettingsTab.Controls.Add(Me.LanguageComboBox)
        Me.SettingsTab.Controls.Add(Me.FormatComboBox)
        Me.SettingsTab.Controls.Add(Me.CancelButton)
        Me.SettingsTab.Controls.Add(Me.ShowProgressCheck)
        Me.SettingsTab.Controls.Add(Me.QualityLabel)
        Me.SettingsTab.Controls.Add(Me.ConnectionLimitBox)
        resources.ApplyResources(Me.SettingsTab, "tabSecondaryPath")
        Me.SettingsTab.Name = "tabSecondaryPath"
        Me.SettingsTab.UseVisualStyleBackColor = True
        '
        'RangeRefEdit
        '
        Me.RangeRefEdit.AddressRangeAbsolute = False
        resources.ApplyResources(Me.RangeRefEdit, "ReferenceEditor1")
        Me.RangeRefEdit.Connection = Nothing
        Me.RangeRefEdit.Name = "ReferenceEditor1"
        Me.RangeRefEdit.ParentFormRefEdit = Nothing
        Me.RangeRefEdit.RefEditValue = String.Empty
        Me.RangeRefEdit.SheetAddRange = False
        Me.RangeRefEdit.ShortFormRefEdit = Nothing
        Me.RangeRefEdit.ViewRangeAll = True
        '
        'EndDateLabel
        '
        resources.ApplyResources(Me.EndDateLabel, "Label11")
        Me.EndDateLabel.Name = "Label11"
        '
        'SheetComboBox
        '
        resources.ApplyResources(Me.SheetComboBox, "cmbShowFormats")
        Me.SheetComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SheetComboBox.FormattingEnabled = True
        Me.SheetComboBox.Name = "cmbShowFormats"
        '
        'HistoryComboBox
        '
        resources.ApplyResources(Me.HistoryComboBox, "cmbHiddenColAC")
        Me.HistoryComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HistoryComboBox.FormattingEnabled = True
        Me.HistoryComboBox.Name = "cmbHiddenColAC"
        '
        'UrlTextBox
        '
        resources.ApplyResources(Me.UrlTextBox, "txtbxQuery")
        Me.UrlTextBox.Name = "txtbxQuery"
        '
        'UrlHintLabel
        '
        resources.ApplyResources(Me.UrlHintLabel, "Label4")
        Me.UrlHintLabel.Name = "Label4"
        '
        'UrlLabel
        '
        resources.ApplyResources(Me.UrlLabel, "Label7")
        Me.UrlLabel.Name = "Label7"
        '
        'HistoryCountLabel
        '
        resources.ApplyResources(Me.HistoryCountLabel, "Label9")
        Me.HistoryCountLabel.Name = "Label9"
        '
        'HistoryGroup
        '
        resources.ApplyResources(Me.HistoryGroup, "rbtnColumnAC")
        Me.HistoryGroup.Controls.Add(Me.ActiveSheetRadio)
        Me.HistoryGroup.Controls.Add(Me.SelectedRangeRadio)
        Me.HistoryGroup.Controls.Add(Me.AllSheetsRadio)
        Me.HistoryGroup.Name = "rbtnColumnAC"
        Me.HistoryGroup.TabStop = False
        '
        'ActiveSheetRadio
        '
        resources.ApplyResources(Me.ActiveSheetRadio, "rbtnShowOptions")
        Me.ActiveSheetRadio.Name = "rbtnShowOptions"
        Me.ActiveSheetRadio.UseVisualStyleBackColor = True
        '
        'SelectedRangeRadio
        '
        resources.ApplyResources(Me.SelectedRangeRadio, "rbtnHiddenOptions")
        Me.SelectedRangeRadio.Name = "rbtnHiddenOptions"
        Me.SelectedRangeRadio.UseVisualStyleBackColor = True
        '
        'AllSheetsRadio
        '
        resources.ApplyResources(Me.AllSheetsRadio, "rbtnZayavkaOptions")
        Me.AllSheetsRadio.Checked = True
        Me.AllSheetsRadio.Name = "rbtnZayavkaOptions"
        Me.AllSheetsRadio.TabStop = True
        Me.AllSheetsRadio.UseVisualStyleBackColor = True
        '
        'LogPanel
        '
        Me.LogPanel.Controls.Add(Me.QualityComboBox)
        Me.LogPanel.Controls.Add(Me.ProxyAddressLabel)
        resources.ApplyResources(Me.LogPanel, "pnlRadioPnlHidden")
        Me.LogPanel.Name = "pnlRadioPnlHidden"
        '
        'QualityComboBox
        '
        resources.ApplyResources(Me.QualityComboBox, "cmbPhoneNumberChoise")
        Me.QualityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.QualityComboBox.FormattingEnabled = True
        Me.QualityComboBox.Name = "cmbPhoneNumberChoise"
        '
        'ProxyAddressLabel
        '
        resources.ApplyResources(Me.ProxyAddressLabel, "Label17")
        Me.ProxyAddressLabel.Name = "Label17"
        '
        'ThemeLabel
        '
        Me.ThemeLabel.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ThemeLabel, "Label18")
        Me.ThemeLabel.Name = "Label18"
        '
        'OutputFolderLabel
        '
        resources.ApplyResources(Me.OutputFolderLabel, "Label19")
        Me.OutputFolderLabel.Name = "Label19"
        '
        'LanguageComboBox
        '
        resources.ApplyResources(Me.LanguageComboBox, "cmbPhoneHref")
        Me.LanguageComboBox.AutoCompleteCustomSource.AddRange(New String() {resources.GetString("cmbPhoneHref.AutoCompleteCustomSource"), resources.GetString("cmbPhoneHref.AutoCompleteCustomSource1")})
        Me.LanguageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguageComboBox.FormattingEnabled = True
        Me.LanguageComboBox.Items.AddRange(New Object() {resources.GetString("cmbPhoneHref.Items"), resources.GetString("cmbPhoneHref.Items1")})
        Me.LanguageComboBox.Name = "cmbPhoneHref"
        '
        'FormatComboBox
        '
        resources.ApplyResources(Me.FormatComboBox, "cmbIDhref")
        Me.FormatComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FormatComboBox.FormattingEnabled = True
        Me.FormatComboBox.Name = "cmbIDhref"
        '
        'CancelButton
        '
        resources.ApplyResources(Me.CancelButton, "btnIDpath")
        Me.CancelButton.Name = "btnIDpath"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ShowProgressCheck
        '
        resources.ApplyResources(Me.ShowProgressCheck, "ckboxDirectionIsActive")
        Me.ShowProgressCheck.Name = "ckboxDirectionIsActive"
        Me.ShowProgressCheck.UseVisualStyleBackColor = True
        '
        'QualityLabel
        '
        resources.ApplyResources(Me.QualityLabel, "Label20")
        Me.QualityLabel.Name = "Label20"
        '
        'ConnectionLimitBox
        '
        resources.ApplyResources(Me.ConnectionLimitBox, "numUpceycbxDirectionColumn")
        Me.ConnectionLimitBox.Name = "numUpceycbxDirectionColumn"
        Me.ConnectionLimitBox.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'OptionsTabPage
        '
        Me.OptionsTabPage.Controls.Add(Me.HelpLinkLabel)
        Me.OptionsTabPage.Controls.Add(Me.StatusLabel)
        Me.OptionsTabPage.Controls.Add(Me.FooterPictureBox)
        Me.OptionsTabPage.Controls.Add(Me.ForumLinkLabel)
        Me.OptionsTabPage.Controls.Add(Me.NoteLabel)
        Me.OptionsTabPage.Controls.Add(Me.BannerPictureBox)
        Me.OptionsTabPage.Controls.Add(Me.SiteLinkLabel)
        Me.OptionsTabPage.Controls.Add(Me.WarningLabel)
        Me.OptionsTabPage.Controls.Add(Me.LogoPictureBox)
        resources.ApplyResources(Me.OptionsTabPage, "tabPrimaryUpdate")
        Me.OptionsTabPage.Name = "tabPrimaryUpdate"
        Me.OptionsTabPage.UseVisualStyleBackColor = True
        '
        'HelpLinkLabel
        '
        resources.ApplyResources(Me.HelpLinkLabel, "LinkLabel4")
        Me.HelpLinkLabel.Name = "LinkLabel4"
        Me.HelpLinkLabel.TabStop = True
        '
        'StatusLabel
        '
        resources.ApplyResources(Me.StatusLabel, "Label13")
        Me.StatusLabel.Name = "Label13"
        '
        'FooterPictureBox
        '
        Me.FooterPictureBox.Image = LocalizedResources.item3
        resources.ApplyResources(Me.FooterPictureBox, "PictureBox5")
        Me.FooterPictureBox.Name = "PictureBox5"
        Me.FooterPictureBox.TabStop = False
        '
        'ForumLinkLabel
        '
        resources.ApplyResources(Me.ForumLinkLabel, "LinkLabel3")
        Me.ForumLinkLabel.Name = "LinkLabel3"
        Me.ForumLinkLabel.TabStop = True
        '
        'NoteLabel
        '
        resources.ApplyResources(Me.NoteLabel, "Label10")
        Me.NoteLabel.Name = "Label10"
        '
        'BannerPictureBox
        '
        Me.BannerPictureBox.Image = LocalizedResources.item5
        resources.ApplyResources(Me.BannerPictureBox, "PictureBox4")
        Me.BannerPictureBox.Name = "PictureBox4"
        Me.BannerPictureBox.TabStop = False
        '
        'SiteLinkLabel
        '
        resources.ApplyResources(Me.SiteLinkLabel, "LinkLabelDonate")
        Me.SiteLinkLabel.Name = "LinkLabelDonate"
        Me.SiteLinkLabel.TabStop = True
        '
        'WarningLabel
        '
        resources.ApplyResources(Me.WarningLabel, "Label6")
        Me.WarningLabel.Name = "Label6"
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = LocalizedResources.item2
        resources.ApplyResources(Me.LogoPictureBox, "PictureBox3")
        Me.LogoPictureBox.Name = "PictureBox3"
        Me.LogoPictureBox.TabStop = False
        '
        'InputErrorProvider
        '
        Me.InputErrorProvider.ContainerControl = Me
        '
        'StartButton
        '
        resources.ApplyResources(Me.StartButton, "btnDownload")
        Me.StartButton.Name = "btnDownload"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'OpenListDialog
        '
        resources.ApplyResources(Me.OpenListDialog, "opendlgDownloaderFile")
        '
        'SaveListDialog
        '
        resources.ApplyResources(Me.SaveListDialog, "savedlgDirectoryResult")
        '
        'BrowseButton
        '
        resources.ApplyResources(Me.BrowseButton, "Button1")
        Me.BrowseButton.FlatAppearance.BorderSize = 0
        Me.BrowseButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton.Image = LocalizedResources.BrowseIcon
        Me.BrowseButton.Name = "Button1"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SymbolLabel
        '
        resources.ApplyResources(Me.SymbolLabel, "Label1")
        Me.SymbolLabel.Name = "Label1"
        '
        'TickerTextBox
        '
        resources.ApplyResources(Me.TickerTextBox, "txtbxResult")
        Me.TickerTextBox.Name = "txtbxResult"
        '
        'DownloaderXLForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.MainTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DownloaderXLForm"
        Me.MainTabControl.ResumeLayout(False)
        Me.FirstTab.ResumeLayout(False)
        Me.FirstTab.PerformLayout()
        Me.ButtonLayoutPanel.ResumeLayout(False)
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.SourceGroup.ResumeLayout(False)
        Me.SourceGroup.PerformLayout()
        Me.ProgressPanel.ResumeLayout(False)
        Me.QueueGroup.ResumeLayout(False)
        Me.QueueGroup.PerformLayout()
        CType(Me.QueueGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SecondTab.ResumeLayout(False)
        Me.ProxyGroup.ResumeLayout(False)
        Me.ProxyGroup.PerformLayout()
        Me.ThreadGroup.ResumeLayout(False)
        Me.ThreadGroup.PerformLayout()
        Me.DateGroup.ResumeLayout(False)
        Me.DateGroup.PerformLayout()
        Me.LogTab.ResumeLayout(False)
        Me.LogTab.PerformLayout()
        Me.RowsPanel.ResumeLayout(False)
        Me.RowsPanel.PerformLayout()
        CType(Me.MaxRowsUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvancedGroup.ResumeLayout(False)
        Me.AdvancedGroup.PerformLayout()
        CType(Me.PeriodUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TickerLimitUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SettingsTab.ResumeLayout(False)
        Me.SettingsTab.PerformLayout()
        Me.HistoryGroup.ResumeLayout(False)
        Me.HistoryGroup.PerformLayout()
        Me.LogPanel.ResumeLayout(False)
        Me.LogPanel.PerformLayout()
        CType(Me.ConnectionLimitBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsTabPage.ResumeLayout(False)
        Me.OptionsTabPage.PerformLayout()
        CType(Me.FooterPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents FirstTab As System.Windows.Forms.TabPage
    Friend WithEvents RangeLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents SchedulePresetCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ScheduleLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents DateOptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SourceGroup As System.Windows.Forms.GroupBox
    Friend WithEvents EnableSslCheck As System.Windows.Forms.CheckBox
    Friend WithEvents KeepAliveCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtraCheck1 As System.Windows.Forms.CheckBox
    Friend WithEvents ExtraCheck2 As System.Windows.Forms.CheckBox
    Friend WithEvents CompressCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtraCheck3 As System.Windows.Forms.CheckBox
    Friend WithEvents LogCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ProgressPanel As System.Windows.Forms.Panel
    Friend WithEvents QueueGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PauseButton As System.Windows.Forms.Button
    Friend WithEvents QueueActionButton As System.Windows.Forms.Button
    Friend WithEvents QueueGrid As System.Windows.Forms.DataGridView
    Friend WithEvents QueueUrlColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents QueueLabel As System.Windows.Forms.Label
    Friend WithEvents QueueAddButton As System.Windows.Forms.Button
    Friend WithEvents QueueRemoveButton As System.Windows.Forms.Button
    Friend WithEvents QueueClearButton As System.Windows.Forms.Button
    Friend WithEvents QueueMoveUpButton As System.Windows.Forms.Button
    Friend WithEvents SecondTab As System.Windows.Forms.TabPage
    Friend WithEvents ProxyGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ProxyNoneRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ProxyHttpRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ThreadGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ThreadSingleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ThreadMultiRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ThreadAutoRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DateGroup As System.Windows.Forms.GroupBox
    Friend WithEvents StartDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents StartDateLabel As System.Windows.Forms.Label
    Friend WithEvents EndDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents EndDateLabel2 As System.Windows.Forms.Label
    Friend WithEvents SourceRadioOne As System.Windows.Forms.RadioButton
    Friend WithEvents SourceRadioTwo As System.Windows.Forms.RadioButton
    Friend WithEvents LogTab As System.Windows.Forms.TabPage
    Friend WithEvents RowsPanel As System.Windows.Forms.Panel
    Friend WithEvents TickerCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents RangeCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents MaxRowsUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents AdvancedGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PeriodLabel As System.Windows.Forms.Label
    Friend WithEvents PeriodUnitLabel As System.Windows.Forms.Label
    Friend WithEvents PeriodUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents TickerLimitUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents AdvancedOneRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedTwoRadio As System.Windows.Forms.RadioButton
    Friend WithEvents OpenPriceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedThreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LowPriceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ClosePriceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents HeadersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HistoryCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LogLabel As System.Windows.Forms.Label
    Friend WithEvents ThemeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SettingsTab As System.Windows.Forms.TabPage
    Friend WithEvents RangeRefEdit As RefEditControl.Excel2010RefEdit
    Friend WithEvents EndDateLabel As System.Windows.Forms.Label
    Friend WithEvents SheetComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents HistoryComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents UrlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UrlHintLabel As System.Windows.Forms.Label
    Friend WithEvents UrlLabel As System.Windows.Forms.Label
    Friend WithEvents HistoryCountLabel As System.Windows.Forms.Label
    Friend WithEvents HistoryGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ActiveSheetRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SelectedRangeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AllSheetsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LogPanel As System.Windows.Forms.Panel
    Friend WithEvents QualityComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ProxyAddressLabel As System.Windows.Forms.Label
    Friend WithEvents ThemeLabel As System.Windows.Forms.Label
    Friend WithEvents OutputFolderLabel As System.Windows.Forms.Label
    Friend WithEvents LanguageComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FormatComboBox As System.Windows.Forms.ComboBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ShowProgressCheck As System.Windows.Forms.CheckBox
    Friend WithEvents QualityLabel As System.Windows.Forms.Label
    Friend WithEvents ConnectionLimitBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents OptionsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents HelpLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ForumLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents BannerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents SiteLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents InputErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents OpenListDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveListDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SymbolLabel As System.Windows.Forms.Label
    Friend WithEvents TickerTextBox As System.Windows.Forms.TextBox

End Class
End Namespace
