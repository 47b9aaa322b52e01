' Checks the form's inputs before a download runs and attaches the form to an Excel instance for
' range picking. Each Validate function returns True only when its check passes. On failure it
' switches MainTabControl to a fixed tab index and reports the problem, either through
' InputErrorProvider next to the control or through a critical MsgBox. ConnectExcel must run
' before HookRefEditEvents, because the RefEdit's Connection is taken from _excelApplication.
' UnhookRefEditEvents removes the focus handler that HookRefEditEvents added.
Imports RefEditControl

Namespace DownloaderXLLibrary
    Partial Public Class DownloaderXLForm
        Inherits System.Windows.Forms.Form

#Region "Controls Excel"
        Private Sub ConnectExcel()
            ' Stores the shared Excel application from MyExcelProperties so the RefEdit setup can
            ' use it, and makes that instance visible.
            _excelApplication = MyExcelProperties.MyExcel
            _excelApplication.Visible = True
        End Sub

        'Активный диапазон с тикерами
        Private Sub HookRefEditEvents()
            With RangeRefEdit
                .SheetAddRange = False
                .AddressRangeAbsolute = False
                .ViewRangeAll = False
                ' If ConnectExcel has not run yet, _excelApplication is still unset when it is
                ' assigned here.
                .Connection = _excelApplication
                .ParentFormRefEdit = Me
            End With

            ' When the RefEdit gains focus, any earlier address error is cleared so a stale icon
            ' does not stay while the user picks a new range.
            AddHandler RangeRefEdit.RefEditGotFocus, AddressOf OnRefEditFocusClearError
        End Sub

        Private Sub OnRefEditFocusClearError(ByVal sender As System.Windows.Forms.TextBox)
            InputErrorProvider.SetError(RangeRefEdit, String.Empty)
        End Sub

        Private Sub UnhookRefEditEvents()
            ' Must name the same handler as the AddHandler call, otherwise the subscription stays
            ' attached.
            RemoveHandler RangeRefEdit.RefEditGotFocus, AddressOf OnRefEditFocusClearError
        End Sub

        Private Function ValidateRefEditNotEmpty(ByRef refEdit As Excel2010RefEdit) As Boolean
            Dim DefaultValue As Boolean = False
            Dim curValue As String = refEdit.RefEditValue
            ' Both Nothing and "" count as empty, but whitespace does not. A blank-looking value
            ' made of spaces passes here and is left to ValidateRangeAddress.
            If String.IsNullOrEmpty(curValue) Then
                MainTabControl.SelectedIndex = 3
                InputErrorProvider.SetError(refEdit, DownloaderXLManager.TextEmptyAddres)
            Else
                InputErrorProvider.SetError(refEdit, String.Empty)
                DefaultValue = True
            End If
            Return DefaultValue
        End Function

        Private Function ValidateRangeAddress(ByRef refEdit As Excel2010RefEdit) As Boolean
            Dim DefaultValue As Boolean = False
            Dim curValue As String = refEdit.RefEditValue
            ' The address rule itself lives in DownloaderXLManager.CheckRangeAddress. This
            ' function only turns the result into the error icon and the tab switch.
            If Not DownloaderXLManager.CheckRangeAddress(curValue) Then
                MainTabControl.SelectedIndex = 3
                InputErrorProvider.SetError(refEdit, DownloaderXLManager.TextErrorAddres)
            Else
                InputErrorProvider.SetError(refEdit, String.Empty)
                DefaultValue = True
            End If
            Return DefaultValue
        End Function

        Private Function ValidateTickerList(ByRef grid As DataGridView) As Boolean
            Dim rowNumber As Integer
            Dim CurValue As String
            Dim Res As Boolean
            Try

                Res = False

                With grid
                    ' When FreeProgram is set, more than four rows is rejected before any ticker
                    ' is read. Exit Function returns the function's default value, False.
                    If .RowCount > 4 AndAlso DownloaderXLManager.FreeProgram Then
                        DownloaderXLManager.ViewFreeForm(DownloaderXLManager.textMaxTickerCountFreeMessage)
                        Exit Function
                    End If
                    ' Row indexes 0 through Rows.Count - 2 are read, so the last grid row is never
                    ' checked. For example, with 3 rows only rows 0 and 1 are tested.
                    For rowNumber = 1 To .Rows.Count - 1
                        CurValue = CStr(.Item(0, rowNumber - 1).Value)
                        ' A cell that is Nothing, empty or only spaces stops validation at the
                        ' first such row and returns False.
                        If String.IsNullOrEmpty(CurValue) Or Len(Trim(CurValue)) = 0 Then
                            MainTabControl.SelectedIndex = 0
                            MsgBox(DownloaderXLManager.TextErrorTickerIsEmpty, MsgBoxStyle.Critical, StringTable.GetString(-635233236))
                            Exit Function
                        End If
                    Next rowNumber
                End With
                Res = True

            Catch exp As Exception
                Res = False
            End Try
            Return Res
        End Function
#End Region

#Region "Controls DownloaderXLForm"
        'проверяем наличие а строке символов недопустимых для имени Excel-страницы
        ''' <summary>
        ''' проверяем наличие а строке символов недопустимых для имени Excel-страницы
        ''' </summary>
        ''' <param name="curValue">параметры, содержащие символы, недопустимые для имени Excel-страницы</param>
        Private Function ValidateNameCharacters(ByRef curValue As String) As Boolean

            Dim curStrChar As String = Nothing
            Dim i As Integer
            Dim CheckCase As Boolean = False
            Dim DefaultValue As Boolean = False
            'Проверяем наличие в строке символов недопустимых для имени Excel-страницы
            CheckCase = False
            ' Nothing, an empty string or all-spaces input counts as invalid, just like a
            ' forbidden character.
            If String.IsNullOrEmpty(curValue) Or Len(Trim(curValue)) = 0 Then
                CheckCase = True
            Else
                For i = 1 To Len(curValue)
                    curStrChar = Mid(curValue, i, 1)
                    ' Stops at the first character found in : \ / ? * [ ]. For example, "A/B"
                    ' fails at position 2.
                    If InStr(":\/?*[]", curStrChar, CompareMethod.Text) > 0 Then
                        CheckCase = True
                        Exit For
                    End If
                Next i
            End If
            If CheckCase Then
                MainTabControl.SelectedIndex = 3
                ' The message template has a placeholder replaced by the caption of SymbolLabel.
                ' Focus then moves to TickerTextBox.
                MsgBox(Replace(DownloaderXLManager.TextErrorSymbolInName, StringTable.GetString(-635238552), SymbolLabel.Text), MsgBoxStyle.Critical, StringTable.GetString(-635233236))
                TickerTextBox.Focus()
            Else
                DefaultValue = True
            End If
            Return DefaultValue
        End Function
        Private Function ValidateFieldSelection() As Boolean
            Dim DefaultValue As Boolean = False
            'Проверяем выбрали хотя бы одно поле
            If LogCheck.Checked = False And ExtraCheck3.Checked = False And CompressCheck.Checked = False And ExtraCheck2.Checked = False And ExtraCheck1.Checked = False And KeepAliveCheck.Checked = False And EnableSslCheck.Checked = False Then
                MainTabControl.SelectedIndex = 0
                MsgBox(DownloaderXLManager.TextNotFieldView, MsgBoxStyle.Critical, StringTable.GetString(-635233236))
            Else
                DefaultValue = True
            End If
            Return DefaultValue
        End Function
        'Проверяем даты
        Private Function ValidateDateRange() As Boolean
            Dim DefaultValue As Boolean = False
            Try
                ' Passes only when StartDatePicker holds a strictly later value than
                ' EndDatePicker. Equal dates are rejected.
                If StartDatePicker.Value <= EndDatePicker.Value Then
                    MainTabControl.SelectedIndex = 1
                    MsgBox(DownloaderXLManager.TextErrorEndStartDate, MsgBoxStyle.Critical, StringTable.GetString(-635233236))
                    Exit Function
                End If
                ' DateDiff counts year boundaries from EndDatePicker to StartDatePicker, not
                ' elapsed years. For example, ending a range in December of one year and starting
                ' it in January three years later gives 3 and is refused in the free mode.
                If DateDiff(DateInterval.Year, EndDatePicker.Value, StartDatePicker.Value) > 2 AndAlso DownloaderXLManager.FreeProgram Then
                    MainTabControl.SelectedIndex = 1
                    DownloaderXLManager.ViewFreeForm(DownloaderXLManager.textMaxDateFreeMessage)
                    Exit Function
                End If
                DefaultValue = True

            Catch exp As Exception
                DefaultValue = False
            End Try
            Return DefaultValue
        End Function

        Private Function ValidateSingleTickerSheet() As Boolean
            Dim rowNumber As Integer
            Dim CurValue As String
            Dim nonEmptyTickerCount As Integer
            Dim msg As String
            Dim DefaultValue As Boolean = False
            ' The ticker count matters only when SelectedRangeRadio is chosen. In every other mode
            ' this check always passes.
            If SelectedRangeRadio.Checked = True Then
                nonEmptyTickerCount = 0
                With QueueGrid
                    For rowNumber = 1 To .Rows.Count - 1
                        CurValue = CStr(.Item(0, rowNumber - 1).Value)
                        If Not (String.IsNullOrEmpty(CurValue) Or Len(Trim(CurValue)) = 0) Then
                            nonEmptyTickerCount = nonEmptyTickerCount + 1
                        End If
                    Next rowNumber
                End With
                ' One ticker or none is allowed. With two filled rows the count 2 is written into
                ' the message placeholder.
                If nonEmptyTickerCount > 1 Then
                    MainTabControl.SelectedIndex = 3
                    msg = DownloaderXLManager.TextErrorTickerCountAndActiveSheet
                    msg = Replace(msg, StringTable.GetString(-635238540), CStr(nonEmptyTickerCount))
                    MsgBox(msg, MsgBoxStyle.Critical, StringTable.GetString(-635233236))
                    Exit Function
                End If
            End If
            DefaultValue = True
            Return DefaultValue
        End Function
        Private Function ValidateMovingAveragePeriod() As Boolean
            Dim DefaultValue As Boolean = False
            Dim CountDay As Integer = 0
            Dim CountWeekDay As Integer = 0
            Dim CountMonth As Integer = 0
            Dim CountRes As Integer = 0
            ' The period check applies only when both HeadersCheckBox and AdvancedOneRadio are
            ' set. Otherwise the function returns True.
            If HeadersCheckBox.Checked AndAlso AdvancedOneRadio.Checked Then
                CountDay = DateDiff(DateInterval.Day, EndDatePicker.Value, StartDatePicker.Value)
                ' DateInterval.Weekday makes DateDiff count whole weeks, so two days per week are
                ' removed below.
                CountWeekDay = DateDiff(DateInterval.Weekday, EndDatePicker.Value, StartDatePicker.Value)
                CountMonth = DateDiff(DateInterval.Month, EndDatePicker.Value, StartDatePicker.Value)

                If ThreadAutoRadio.Checked Then
                    ' The result is days minus two days per week. For example, 30 days spanning 4
                    ' weeks gives 30 - 8 = 22. If none of the three radios is checked, CountRes
                    ' stays 0.
                    CountRes = CountDay - 2 * CountWeekDay
                ElseIf ThreadMultiRadio.Checked Then
                    CountRes = CountWeekDay
                ElseIf ThreadSingleRadio.Checked Then
                    CountRes = CountMonth
                End If


                ' Two units are held back from the count. With CountRes 22, any period above 20 is
                ' rejected and focus moves to PeriodUpDown.
                If CountRes - 2 < PeriodUpDown.Value Then
                    MainTabControl.SelectedIndex = 2
                    MsgBox(DownloaderXLManager.TextErrorPeriodMovAvg, MsgBoxStyle.Critical, StringTable.GetString(-635233236))
                    PeriodUpDown.Focus()
                    Exit Function
                End If
            End If
            DefaultValue = True
            Return DefaultValue
        End Function
        Private Function ValidateNameStartCharacter(ByRef curValue As String) As Boolean
            Dim DefaultValue As Boolean = False
            Dim curStrChar As String = Nothing
            Dim i As Integer
            Dim CheckCase As Boolean
            'Проверяем наличие в строке символов недопустимых для имени алгоритма
            curStrChar = Mid(curValue, 1, 1)
            CheckCase = False
            ' A leading digit fails at once. An empty value also fails here, because InStr returns
            ' 1 when the searched-for string is empty.
            If InStr("1234567890", curStrChar, CompareMethod.Text) > 0 Then
                CheckCase = True
            Else
                For i = 1 To Len(curValue)
                    curStrChar = Mid(curValue, i, 1)
                    ' Spaces, punctuation and path characters anywhere in the value make the name
                    ' invalid.
                    If InStr(" -%@'`~!#^&()+={};,<>/?*:[]|\./.", curStrChar, CompareMethod.Text) > 0 Then
                        CheckCase = True
                        Exit For
                    End If
                Next
            End If
            If CheckCase Then
                MainTabControl.SelectedIndex = 2
                ' The error is attached to UrlTextBox, with the template's placeholder replaced by
                ' UrlLabel's caption. A successful check clears that error.
                InputErrorProvider.SetError(UrlTextBox, Replace(DownloaderXLManager.TextErrorSymbolInName, StringTable.GetString(-635238552), UrlLabel.Text))
            Else
                InputErrorProvider.SetError(UrlTextBox, String.Empty)
                DefaultValue = True
            End If
            Return DefaultValue
        End Function
#End Region
    End Class
End Namespace
