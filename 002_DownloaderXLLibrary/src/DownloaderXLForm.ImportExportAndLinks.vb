' Handles the ticker-list side of the form: importing a text file into the queue grid, exporting
' the grid back to a file, and keeping dependent controls enabled or disabled as check boxes and
' radio buttons change. Import and export share one format, which is one ticker per line separated
' by vbNewLine, so an exported file can be read back in. The enable/disable rules are kept in
' UpdateDependentControls, UpdateTrendlineControls and UpdateFormatControls, and each
' CheckedChanged handler only calls one of them. The remaining handlers check the tab being
' selected, open help topics and open web links.
Imports System.IO

Namespace DownloaderXLLibrary
Partial Public Class DownloaderXLForm
    Inherits Form

    ''' <summary>
    ''' The members take the implicit values 0 to 3 in declaration order, from None = 0 to Region =
    ''' 3.
    ''' </summary>
    Enum EnumCultureMatch
        None
        Language
        Neutral
        Region
    End Enum

    ''' <summary>
    ''' Adds one grid row for each non-empty line of the file and returns how many rows it added.
    ''' For example, "A", CRLF, CRLF, "B" splits into "A", "" and "B", which adds two rows and
    ''' returns 2.
    ''' </summary>
    Private Function ImportLinesFromFile(ByRef FileNameTickerList As String) As Integer
        Dim CountLines As Integer = 0
        Try
            Dim I As Integer = 0
            Dim J As Integer
            Dim fileText As String
            Dim Line As String
            Dim pieces As Object
            Dim fS As System.IO.FileStream = New FileStream(FileNameTickerList, FileMode.Open, FileAccess.Read)
            ' The Using blocks dispose the reader and the stream even if reading fails. The
            ' explicit Close calls before them only close the same objects earlier.
            Using fS
                Using Reader = New StreamReader(fS)
                    fileText = Reader.ReadToEnd
                    Reader.Close()
                    fS.Close()
                End Using
            End Using
            ' Splits on the two-character vbNewLine. A trailing line break, like the one
            ' SaveGridToFile writes, leaves an empty last piece, and the length check skips it.
            pieces = Split(fileText, vbNewLine)
            For J = LBound(pieces) To UBound(pieces)
                Line = CStr(pieces(J))
                ' Only zero-length pieces are skipped, so a line holding only spaces still becomes
                ' a row.
                If Len(Line) > 0 Then
                    QueueGrid.Rows.Add(Line)
                    I += 1
                End If
            Next
            ' The count is assigned only after the loop ends, so any exception returns 0 even if
            ' some rows were already added.
            CountLines = I
        Catch ex As Exception
        End Try
        Return CountLines
    End Function

    Private Sub ExportButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseButton.Click
        Try
            ' In the free program, export is replaced by an informational form, and no dialog or
            ' file write happens.
            If DownloaderXLManager.FreeProgram Then
                DownloaderXLManager.ViewFreeForm(DownloaderXLManager.textExportFreeMessage)
            Else
                Dim FileName As String
                Dim Result As DialogResult = SaveListDialog.ShowDialog
                If Result = Windows.Forms.DialogResult.OK Then
                    With SaveListDialog
                        FileName = .FileName
                    End With
                    If SaveGridToFile(FileName) Then
                        ' The vbNewLine inside the message template acts as the placeholder and is
                        ' replaced by the chosen file name. The success message appears only when
                        ' SaveGridToFile returns True.
                        MsgBox(Replace(DownloaderXLManager.textExportListTickers, vbNewLine, CStr(SaveListDialog.FileName)), MsgBoxStyle.Information, DownloaderXLManager.TextValueError)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , DownloaderXLManager.TextValueError)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the first cell of every grid row as one line. Rows whose cell is Nothing or empty are
    ''' skipped. Returns True only when the write finishes, and otherwise shows the error and
    ''' returns False.
    ''' </summary>
    Private Function SaveGridToFile(ByRef FileNameTickerList As String) As Boolean
        Dim Res As Boolean = False
        Try
            Dim StrRes As String = Nothing
            Dim CurrentValue As String = Nothing
            ' J counts from 1, so rows are read at J - 1, which keeps the index zero-based.
            For J = 1 To QueueGrid.Rows.Count
                CurrentValue = CStr(QueueGrid.Rows(J - 1).Cells(0).Value)
                If Not String.IsNullOrEmpty(CurrentValue) Then
                    StrRes += CurrentValue
                    ' Each kept value ends with vbNewLine, so two rows "A" and "B" produce "A",
                    ' CRLF, "B", CRLF.
                    StrRes += vbNewLine
                End If
            Next
            ' FileMode.Create replaces any existing file. If the grid holds no values, StrRes
            ' stays Nothing and the file is left empty.
            Using fS As FileStream = New FileStream(FileNameTickerList, FileMode.Create, FileAccess.Write)
                Using Writer = New StreamWriter(fS)
                    Writer.Write(StrRes)
                    Writer.Close()
                    fS.Close()
                End Using
            End Using
            Res = True
        Catch ex As Exception
            MsgBox(ex.Message, , DownloaderXLManager.TextValueError)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Přepínání karet ve formuláři s nastavením
    ''' </summary>
    Private Sub ValidateTabSelection(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles MainTabControl.Selecting
        ' The check applies only when presets 4 or 5 are chosen. With any other index, every tab
        ' can be selected.
        Select Case SchedulePresetCombo.SelectedIndex
            Case 4, 5
                If MainTabControl.SelectedTab Is SecondTab Then
                    MessageBox.Show(TextBuilder.GetText(149, "The Bloomberg website is not completely localized for Czech readers."))
                    ' Setting Cancel in the Selecting event stops the tab switch after the message
                    ' is shown.
                    e.Cancel = True
                End If
                If MainTabControl.SelectedTab Is LogTab Then
                    MessageBox.Show(TextBuilder.GetText(150, "The RealTimeReut program Site is not completely localized for Czech readers."))
                    e.Cancel = True
                End If
        End Select
    End Sub

    Private Sub OnDependentCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeadersCheckBox.CheckedChanged
        UpdateDependentControls()
    End Sub

    Private Sub UpdateDependentControls()
        ' Both containers follow the check box directly.
        AdvancedGroup.Enabled = HeadersCheckBox.Checked
        RowsPanel.Enabled = HeadersCheckBox.Checked
        ' Runs after RowsPanel is set, so the per-radio rules can disable RowsPanel again. When
        ' the box is unchecked, the trendline controls keep their previous states.
        If HeadersCheckBox.Checked Then UpdateTrendlineControls()
    End Sub

    ''' <summary>
    ''' Only AdvancedThree enables the order label and box. Only AdvancedOne enables the period and
    ''' disables the forecast panel. If no radio is checked, nothing changes.
    ''' </summary>
    Private Sub UpdateTrendlineControls()
        ' The branches are tested in order, and the first checked radio decides the states. In a
        ' radio group only one is normally checked.
        If ClosePriceRadio.Checked Then
            PeriodUnitLabel.Enabled = False
            TickerLimitUpDown.Enabled = False
            PeriodLabel.Enabled = False
            PeriodUpDown.Enabled = False
            RowsPanel.Enabled = True
        ElseIf LowPriceRadio.Checked Then
            PeriodUnitLabel.Enabled = False
            TickerLimitUpDown.Enabled = False
            PeriodLabel.Enabled = False
            PeriodUpDown.Enabled = False
            RowsPanel.Enabled = True
        ElseIf OpenPriceRadio.Checked Then
            PeriodUnitLabel.Enabled = False
            TickerLimitUpDown.Enabled = False
            PeriodLabel.Enabled = False
            PeriodUpDown.Enabled = False
            RowsPanel.Enabled = True
        ElseIf AdvancedThreeRadio.Checked Then
            PeriodUnitLabel.Enabled = True
            TickerLimitUpDown.Enabled = True
            PeriodLabel.Enabled = False
            PeriodUpDown.Enabled = False
            RowsPanel.Enabled = True
        ElseIf AdvancedTwoRadio.Checked Then
            PeriodUnitLabel.Enabled = False
            TickerLimitUpDown.Enabled = False
            PeriodLabel.Enabled = False
            PeriodUpDown.Enabled = False
            RowsPanel.Enabled = True
        ElseIf AdvancedOneRadio.Checked Then
            PeriodUnitLabel.Enabled = False
            TickerLimitUpDown.Enabled = False
            PeriodLabel.Enabled = True
            PeriodUpDown.Enabled = True
            RowsPanel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the radio being unchecked as well as the one being checked, so one
    ''' switch can run the update twice. The second run sees the same final state.
    ''' </summary>
    Private Sub OnSourceOptionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClosePriceRadio.CheckedChanged
        UpdateTrendlineControls()
    End Sub

    Private Sub OnSourceModeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LowPriceRadio.CheckedChanged
        UpdateTrendlineControls()
    End Sub

    Private Sub OnSourceRangeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenPriceRadio.CheckedChanged
        UpdateTrendlineControls()
    End Sub

    Private Sub OnSourceFilterChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedThreeRadio.CheckedChanged
        UpdateTrendlineControls()
    End Sub

    Private Sub OnSourceSortChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedTwoRadio.CheckedChanged
        UpdateTrendlineControls()
    End Sub

    Private Sub OnSourceLimitChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedOneRadio.CheckedChanged
        UpdateTrendlineControls()
    End Sub

    Private Sub OnFormatOptionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllSheetsRadio.CheckedChanged
        UpdateFormatControls()
    End Sub

    Private Sub OnFormatTypeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectedRangeRadio.CheckedChanged
        UpdateFormatControls()
    End Sub

    Private Sub OnFormatDelimiterChanged(sender As Object, e As EventArgs) Handles ActiveSheetRadio.CheckedChanged
        UpdateFormatControls()
    End Sub

    Private Sub UpdateFormatControls()
        Dim Flag As Boolean
        ' The URL field is enabled for all sheets or the active sheet, and disabled when only
        ' SelectedRangeRadio, or no radio, is checked.
        If AllSheetsRadio.Checked Or ActiveSheetRadio.Checked Then
            Flag = True
        Else
            Flag = False
        End If
        UrlLabel.Enabled = Flag
        UrlTextBox.Enabled = Flag
    End Sub

    Private Sub OpenSelectedTabLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles RangeLinkLabel.LinkClicked
        Dim sourceIndex As Integer = SchedulePresetCombo.SelectedIndex
        ' The bounds check skips the call when the combo has no selection, which gives
        ' SelectedIndex -1, or when there are more presets than links. For example, index 2 opens
        ' the element at position 2.
        If LBound(DownloaderXLManager.ArrayLinkForWebRequest) <= sourceIndex And sourceIndex <= UBound(DownloaderXLManager.ArrayLinkForWebRequest) Then
            Dim Link As String = DownloaderXLManager.ArrayLinkForWebRequest(sourceIndex)
            ' Process.Start with a web address hands it to the system's default handler.
            System.Diagnostics.Process.Start(Link)
        End If
    End Sub

    Private Sub ShowHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        ' This default topic is kept when the selected tab index is outside 0 to 3.
        Dim NameKeyWordHelp As String = "Obsah"
        If MainTabControl.SelectedIndex = 0 Then
            NameKeyWordHelp = "Yahoo Quotes"
        ElseIf MainTabControl.SelectedIndex = 1 Then
            NameKeyWordHelp = "Yahoo Finance"
        ElseIf MainTabControl.SelectedIndex = 2 Then
            NameKeyWordHelp = "Google"
        ElseIf MainTabControl.SelectedIndex = 3 Then
            NameKeyWordHelp = "Google Australia"
        End If
        ' Uses the local directory of the executing assembly's CodeBase, so the help file is
        ' looked up next to the library and not in the working directory.
        Dim dirPath As String = System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath)
        Dim Filename As String = System.IO.Path.Combine(dirPath, "DXL_HelpRu.chm")
        ' HelpNavigator.Topic makes the keyword chosen above act as the topic to open in the
        ' compiled help file.
        System.Windows.Forms.Help.ShowHelp(Me, Filename, HelpNavigator.Topic, NameKeyWordHelp)
    End Sub

    Private Sub OpenFirstLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ForumLinkLabel.LinkClicked
        ' Each of the three link handlers passes a fixed address to Process.Start and does not
        ' depend on the form's state.
        System.Diagnostics.Process.Start("http://forums.brinorel.com/showthread.php?145-Quotes")
    End Sub

    Private Sub OpenSecondLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles HelpLinkLabel.LinkClicked
        System.Diagnostics.Process.Start("http://downloaderxl.brinorel.com/documentation/")
    End Sub

    Private Sub OpenThirdLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles SiteLinkLabel.LinkClicked
        System.Diagnostics.Process.Start("https://www.youtube.com/watch?v=DTDGiFAUFf4")
    End Sub

End Class
End Namespace
