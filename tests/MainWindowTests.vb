Imports System.Reflection
Imports DownloaderXLLibrary
Imports M = DownloaderXLLibrary.DownloaderXLManager
Imports Settings = DownloaderXLLibrary.My.MySettings

''' <summary>The main window's jobs, in the window the ribbon opens (free edition) or the one created behind the licence check.</summary>
Public Class MainWindowTests
    ''' <summary>
    ''' Binding flags for the form's non-public instance members; the form's controls are reached as
    ''' non-public properties through them, and the Events lookup below reuses them.
    ''' </summary>
    Const Hidden = BindingFlags.NonPublic Or BindingFlags.Instance
    ' Holds the download dialog's request open: it connects and is never answered.
    Private Shared ReadOnly Silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    ''' <summary>
    ''' The window under test, set by OpenFree or OpenPro; X reads from it, so one of those must run
    ''' first in each test.
    ''' </summary>
    Private w As DownloaderXLForm

    ''' <summary>A control or component of the window by its name in the code.</summary>
    Private Function X(name As String) As Object
        ' An unknown name makes GetProperty return Nothing and GetValue then throws, so a misspelt
        ' control fails the test here; the Object result is used late-bound by the callers.
        Return GetType(DownloaderXLForm).GetProperty(name, Hidden).GetValue(w)
    End Function

    ''' <summary>
    ''' Dialogs.During runs the ribbon click and deals with any window it raises, then Single
    ''' requires exactly one main window to be open, so the previous one must be closed before this
    ''' is called again.
    ''' </summary>
    Private Sub OpenFree(host As Host)
        Dialogs.During(Sub() host.Click("btnDownloaderXL"))
        w = Host.OpenWindows().OfType(Of DownloaderXLForm)().Single()
    End Sub

    ''' <summary>The window as RunManager creates it once the licence check has passed.</summary>
    Private Sub OpenPro(ParamArray tickers As String())
        ' The manager's texts are loaded before the form is built, since the pro path bypasses the
        ' ribbon.
        M.LoadAllConstantLanguage()
        w = New DownloaderXLForm
        w.Show()
        ' Each ticker is added as a new first-column row of the queue grid.
        Array.ForEach(tickers, Sub(t) X("QueueGrid").Rows.Add(t))
    End Sub

    ''' <summary>
    ''' The button is clicked inside Dialogs.During, and the optional check goes with it; callers
    ''' use it to answer each window that appears, and the returned list holds those windows.
    ''' </summary>
    Private Function Click(button As String, Optional check As Action(Of Form) = Nothing) As List(Of Form)
        Return Dialogs.During(Sub() X(button).PerformClick(), check)
    End Function

    Private Function Tickers() As String
        ' Joins first-column values of committed rows, skipping the grid's new-row placeholder, so
        ' rows MSFT and IBM give "MSFT,IBM" and an empty grid gives "".
        Return String.Join(",", DirectCast(X("QueueGrid"), DataGridView).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(0).Value))
    End Function

    ''' <summary>Answers a file dialog with the given path.</summary>
    Private Shared Sub Choose(f As Form, path As String)
        ' Message boxes are left for Dialogs to handle; only a file dialog is answered.
        If Dialogs.MessageText(f) IsNot Nothing Then Return
        ' The editable drop-down combo is the file-name box.
        f.Controls.OfType(Of ComboBox)().First(Function(b) b.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        ' Whichever of Open or Save the dialog carries confirms the path.
        f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
    End Sub

    Private Shared Function Notice(f As Form) As String
        ' IsType fails the test unless the window is the free-edition notice, then returns it
        ' typed so its warning label can be read.
        Return Assert.IsType(Of FreeProgramForm)(f).GetLabelWarningMessage().Text
    End Function

    <Fact>
    Public Sub TickerListIsTypedMovedDeletedAndCounted()
        Using host As New Host(True)
            OpenFree(host)
            Dim grid As DataGridView = X("QueueGrid")
            ' The first ticker is set directly; the rest are typed into the placeholder row as a
            ' user would.
            grid(0, 0).Value = "AAA"
            For Each typed In {"BBB", "CCC"}
                ' RowCount - 1 is the new-row placeholder, so each committed edit adds one row.
                grid.CurrentCell = grid(0, grid.RowCount - 1)
                grid.BeginEdit(True)
                Assert.Equal(CharacterCasing.Upper, DirectCast(grid.EditingControl, TextBox).CharacterCasing)
                grid.EditingControl.Text = typed
                grid.EndEdit()
            Next
            ' The label reads TextCount followed by the number of committed rows, here 3.
            Assert.Equal(M.TextCount & "3", X("QueueLabel").Text)
            grid.CurrentCell = grid(0, 2)
            Click("QueueMoveUpButton")
            grid.CurrentCell = grid(0, 0)
            Click("QueueClearButton")
            ' Starting from AAA,BBB,CCC, the two clicks with these current cells leave the order
            ' CCC,AAA,BBB.
            Assert.Equal("CCC,AAA,BBB", Tickers())
            Click("QueueRemoveButton")
            ' One row, AAA, is gone and the count label drops to 2.
            Assert.Equal("CCC,BBB", Tickers())
            Assert.Equal(M.TextCount & "2", X("QueueLabel").Text)
            Dim buttons = {"QueueMoveUpButton", "QueueClearButton", "QueueRemoveButton", "QueueAddButton", "StartButton", "PauseButton"}
            Assert.All(buttons, Sub(b) Assert.True(X(b).Enabled))
            Click("QueueAddButton")
            Assert.Equal("", Tickers())
            Assert.Equal(M.TextCount & "0", X("QueueLabel").Text)
            ' After QueueAddButton empties the list, the label reads 0 and all six buttons are
            ' disabled.
            Assert.All(buttons, Sub(b) Assert.False(X(b).Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub ExportAndImportOneTickerALineButNotInTheFreeEdition()
        Using host As New Host(True)
            OpenFree(host)
            ' In the free edition, export and import each raise exactly one window, the notice
            ' with their own message.
            Assert.Equal(M.textExportFreeMessage, Notice(Click("PauseButton").Single()))
            Assert.Equal(M.textImportFreeMessage, Notice(Click("QueueActionButton").Single()))
        End Using
        ' A fresh name in the temp folder; the file is deleted once the asserts pass.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".txt")
        Using New Host(False)
            OpenPro("MSFT", "IBM")
            ' Mono's file dialogs open in the folder they last showed, which may be gone.
            X("SaveListDialog").InitialDirectory = IO.Path.GetTempPath()
            X("OpenListDialog").InitialDirectory = IO.Path.GetTempPath()
            ' Export raises two windows: the save dialog that Choose answers, and one other.
            Assert.Equal(2, Click("PauseButton", Sub(f) Choose(f, file)).Count)
            ' One ticker per line, with a CRLF after each, including the last.
            Assert.Equal("MSFT" & vbCrLf & "IBM" & vbCrLf, IO.File.ReadAllText(file))
            Dim seen = Click("QueueActionButton", Sub(f) Choose(f, file))
            ' Import appends the file's tickers to the two already queued.
            Assert.Equal("MSFT,IBM,MSFT,IBM", Tickers())
            ' The second window is the message box, with {0} replaced by the number of tickers
            ' read.
            Assert.Equal(Replace(M.textImportListTickers, "{0}", "2"), Dialogs.MessageText(seen(1)))
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SourceChoiceLaysOutFieldsPeriodicityAndDates()
        Using host As New Host(True)
            OpenFree(host)
            Dim source As ComboBox = X("SchedulePresetCombo"), tabs As TabControl = X("MainTabControl")
            ' The source combo's items are exactly the manager's data-source names.
            Assert.Equal(M.ArrayDataSource, source.Items.Cast(Of String)())
            ' One letter per control, so three visible groups give "VVV"; WinForms reports Visible
            ' as False for controls on a tab page that isn't shown.
            Dim visible = Function(names As String()) String.Concat(names.Select(Function(n) If(X(n).Visible, "V", "-")))
            Dim enabled = Function(names As String()) String.Concat(names.Select(Function(n) If(X(n).Enabled, "E", "-")))
            ' Groups date, periodicity, direction; weekly, monthly, floating, to, from; field boxes Date, Open, Low, 7th.
            Dim expected = {"VVV EEEEE VVVV EEEE", "VVV E-EEE VVV- EEEE", "VVV --EEE VVVV EEEE", "VVV ---EE VV-- EEEE", "--- EEEEE VVVV ----", "--- EEEEE VVVV ----"}
            Dim fields = {"LogCheck", "ExtraCheck3", "ExtraCheck2", "EnableSslCheck"}
            For i = 0 To 5
                source.SelectedIndex = 0
                tabs.SelectedIndex = 1
                ' Resetting to source 0 first makes each index a real change, and tab 1 is shown
                ' so its groups can report Visible.
                source.SelectedIndex = i
                Dim dates = visible({"DateGroup", "ThreadGroup", "ProxyGroup"}) & " " & enabled({"ThreadMultiRadio", "ThreadSingleRadio", "SourceRadioOne", "StartDatePicker", "EndDatePicker"})
                tabs.SelectedIndex = 0
                ' For example, source 1 gives "VVV E-EEE VVV- EEEE": the second radio is disabled
                ' and the fourth field box is hidden.
                Assert.Equal(expected(i), dates & " " & visible(fields) & " " & enabled(fields))
                Assert.Equal(M.ArrayCommentForTypeWebRequest(i), X("VersionLabel").Text)
            Next
            source.SelectedIndex = 4
            ' With source 4, asking for tab 2 raises one window and the tab control falls back to
            ' tab 0.
            Assert.Single(Dialogs.During(Sub() tabs.SelectedIndex = 2))
            Assert.Equal(0, tabs.SelectedIndex)
            source.SelectedIndex = 0
            X("SourceRadioOne").Checked = True
            Assert.False(X("StartDatePicker").Enabled)
            source.SelectedIndex = 3
            source.SelectedIndex = 0
            ' Once the radio is checked, the start date stays disabled even after switching source
            ' to 3 and back.
            Assert.False(X("StartDatePicker").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadChecksEachOptionAndSelectsItsTab()
        Using host As New Host(True)
            OpenFree(host)
            ' Clicks Download and returns the refusal and the tab selected after it; with no
            ' window raised, the refusal is the error provider's text on the range box.
            Dim refused = Function() As (Text As String, Tab As Integer)
                              Dim seen = Click("StartButton")
                              Dim text = If(seen.Count = 0, X("InputErrorProvider").GetError(X("RangeRefEdit")),
                                            If(TypeOf seen.Single() Is FreeProgramForm, Notice(seen(0)), Dialogs.MessageText(seen(0))))
                              Return (text, X("MainTabControl").SelectedIndex)
                          End Function
            ' Checks run in order, and each step below clears the previous refusal so the click
            ' reaches the next check.
            Assert.Equal((M.TextEmptyAddres, 3), refused())
            X("RangeRefEdit").RefEditValue = "no cell"
            Assert.Equal((M.TextErrorAddres, 3), refused())
            X("RangeRefEdit").RefEditValue = "B2"
            Dim boxes = {"LogCheck", "ExtraCheck3", "CompressCheck", "ExtraCheck2", "ExtraCheck1", "KeepAliveCheck", "EnableSslCheck"}
            ' With every field box unticked the refusal points to tab 0.
            Array.ForEach(boxes, Sub(b) X(b).Checked = False)
            Assert.Equal((M.TextNotFieldView, 0), refused())
            X("ExtraCheck3").Checked = True
            X("TickerTextBox").Text = "a/b"
            Assert.Equal((M.TextErrorSymbolInName, 3), refused())
            ' "|" is accepted; it is also the value read back as the default in the settings test.
            X("TickerTextBox").Text = "|"
            Dim from As DateTimePicker = X("EndDatePicker"), until As DateTimePicker = X("StartDatePicker")
            from.Value = until.Value
            ' Equal start and end dates are refused on tab 1.
            Assert.Equal((M.TextErrorEndStartDate, 1), refused())
            from.Value = until.Value.AddYears(-4)
            ' A four-year span is over the free edition's limit, while ten days below passes.
            Assert.Equal((M.textMaxDateFreeMessage, 1), refused())
            from.Value = until.Value.AddDays(-10)
            Dim grid As DataGridView = X("QueueGrid")
            ' A row holding only a space counts as an empty ticker.
            grid.Rows.Insert(0, " ")
            Assert.Equal((M.TextErrorTickerIsEmpty, 0), refused())
            grid(0, 0).Value = "A"
            grid.Rows.Insert(0, "B")
            grid.Rows.Insert(0, "C")
            ' Three tickers exceed the free edition's count limit; removing one leaves two, which
            ' passes.
            Assert.Equal((M.textMaxTickerCountFreeMessage, 0), refused())
            grid.Rows.RemoveAt(0)
            X("AdvancedOneRadio").Checked = True
            ' This radio leads to the moving-average period check, on tab 2.
            Assert.Equal((M.TextErrorPeriodMovAvg, 2), refused())
        End Using
    End Sub

    <Fact>
    Public Sub DownloadOpensTheDialogWithEveryOptionThenCloses()
        ' Port 0 lets the OS pick a free loopback port; the listener accepts connections but never
        ' replies, and an infinite timeout keeps the download dialog open while it is inspected.
        Silent.Start()
        ' Both loader values are saved here and restored in the Finally block.
        Dim source = AxdlLibrary.MainLoader.DataSource, timeout = AxdlLibrary.MainLoader.TimeoutMilliseconds
        AxdlLibrary.MainLoader.DataSource = "http://127.0.0.1:" & DirectCast(Silent.LocalEndpoint, Net.IPEndPoint).Port & "/"
        AxdlLibrary.MainLoader.TimeoutMilliseconds = Threading.Timeout.Infinite
        Try
            Using host As New Host(True)
                OpenFree(host)
                X("QueueGrid")(0, 0).Value = "IBM"
                X("RangeRefEdit").RefEditValue = "B2"
                X("SelectedRangeRadio").Checked = True
                Assert.False(X("UrlTextBox").Enabled)
                X("HeadersCheckBox").Checked = False
                Assert.False(X("AdvancedGroup").Enabled)
                For Each box In {"ThreadMultiRadio", "ActiveSheetRadio", "ProxyNoneRadio", "DateOptionCheckBox", "HeadersCheckBox", "AdvancedThreeRadio"}
                    X(box).Checked = True
                Next
                ' Both controls were disabled just above and are enabled again once these boxes
                ' are ticked.
                Assert.True(X("UrlTextBox").Enabled And X("TickerLimitUpDown").Enabled)
                X("KeepAliveCheck").Checked = False
                X("HistoryCheck").Checked = False
                Array.ForEach({"FormatComboBox", "ThemeComboBox", "SheetComboBox", "LanguageComboBox"}, Sub(c) X(c).SelectedIndex = 1)
                X("UrlTextBox").Text = "Q_"
                X("TickerTextBox").Text = "."
                X("ConnectionLimitBox").Value = 2
                X("TickerLimitUpDown").Value = 3
                X("MaxRowsUpDown").Value = 5
                Dim from As Date = X("EndDatePicker").Value, until As Date = X("StartDatePicker").Value
                Dim separator As String = Nothing
                ' The separator is read while the dialog is open, before the Finally block resets
                ' the settings; Single requires the dialog to be the only window raised.
                Dim d As DownloaderForm = Click("StartButton", Sub(f) separator = Settings.Default.SeparatorForOption).Single()
                ' Fields are joined in a fixed order; the two True values after the count are the
                ' date comparisons.
                Assert.Equal("IBM;1;True;True;w;WebYahooServer;.Date.Open.High.Low.Close.AdjClose;B2;TickerSheet;Q_;2;FBT;IndexTableStillGreen;" &
                             "BarChart;True;IndexStyleChartLight;False;370;3;3;-1;5;Standart;True;True;.",
                             String.Join(";", d.TickerArrayList(0), d.TickerArrayList.Count, d.startDate = from, d.endDate = until, d.periodicity, d.WebRequest,
                                         d.FieldsOutputToSheet, d.addressOutput, d.CreateNewSheet, d.PrefixSheetName, d.DecimalPlaceFormat, d.DirectionOfData,
                                         d.StyleTableExcel, d.DrawChartType, d.DrawChart, d.ChartStyle, d.ShowVolume, d.WithChart, d.typeTrendLyne,
                                         d.OrderTrendLine, d.PeriodMovAvg, d.Forward, d.typeViewOptions, d.DateRange, d.RunFormDownloaderXL, separator))
                ' Starting the download disposes the main window.
                Assert.True(w.IsDisposed)
            End Using
        Finally
            ' The run saves settings, so they are reset for later tests.
            Settings.Default.Reset()
            AxdlLibrary.MainLoader.DataSource = source
            AxdlLibrary.MainLoader.TimeoutMilliseconds = timeout
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAreKeptWhenAskedAndDefaultsRestored()
        Using host As New Host(True)
            OpenFree(host)
            ' Closed unticked: only the flag is stored; what the first start saved must read back whole.
            w.Close()
            Settings.Default.Reload()
            OpenFree(host)
            Assert.Equal("|", X("TickerTextBox").Text)
            Dim kept = Function() (X("SchedulePresetCombo").SelectedIndex, X("KeepAliveCheck").Checked, X("UrlTextBox").Text, Tickers())
            ' Ticking this box makes the next close store the window's values.
            X("ShowProgressCheck").Checked = True
            X("SchedulePresetCombo").SelectedIndex = 2
            X("KeepAliveCheck").Checked = False
            X("UrlTextBox").Text = "Q_"
            X("QueueGrid")(0, 0).Value = "IBM"
            w.Close()
            Settings.Default.Reload()
            OpenFree(host)
            Assert.Equal((2, False, "Q_", "IBM"), kept())
            X("ShowProgressCheck").Checked = False
            X("UrlTextBox").Text = "Z_"
            w.Close()
            Settings.Default.Reload()
            OpenFree(host)
            ' Closing unticked stores only the flag: Z_ is dropped and the earlier values remain.
            Assert.False(X("ShowProgressCheck").Checked)
            Assert.Equal((2, False, "Q_", "IBM"), kept())
            X("MainTabControl").SelectedIndex = 3
            ' Cancel from tab 3 raises one question; answering Yes restores the defaults.
            Assert.Single(Click("CancelButton", Sub(f) f.DialogResult = DialogResult.Yes))
            Assert.Equal((0, True, "", "=RTD(""adxpgd"",,""Nation"")"), kept())
        End Using
    End Sub

    <Fact>
    Public Sub HelpAndTheFreeEditionsLinksRunTheirHandlers()
        Using host As New Host(True)
            OpenFree(host)
            ' Component's private Events list holds the button's handlers, keyed by Control's
            ' private static ClickEvent.
            Dim events As ComponentModel.EventHandlerList = GetType(ComponentModel.Component).GetProperty("Events", Hidden).GetValue(X("BrowseButton"))
            Assert.Equal("ShowHelpClick", events(GetType(Control).GetField("ClickEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)).Method.Name)
            Assert.Empty(Click("BrowseButton"))
            ' OnLinkClicked is protected, so it is invoked by reflection to raise LinkClicked as a
            ' click would.
            Dim clicked = GetType(LinkLabel).GetMethod("OnLinkClicked", Hidden)
            For Each link As LinkLabel In {"ForumLinkLabel", "HelpLinkLabel", "SiteLinkLabel"}.Select(AddressOf X)
                ' No browser here: the start of the address is refused, which shows the handler tried it.
                Dim e = Assert.Throws(Of TargetInvocationException)(Sub() clicked.Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))}))
                Assert.IsType(Of ComponentModel.Win32Exception)(e.InnerException)
            Next
        End Using
    End Sub
End Class
