' Applies Excel conditional formatting to a named range on a worksheet of MyExcel, and also covers
' form text localisation and a worksheet header lookup. Each formatting routine follows the same
' order: resolve the range, add a rule, move it to first priority, then configure it as index 1.
' Errors go to a message box and are swallowed, so the caller carries on. The Disposed handler
' detaches ml_UpdateControls from the runtime's LanguageChanged event.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits System.Windows.Forms.Form

#Region " Delegates "

    ''' <summary>
    ''' Callback signatures: each loader delegate takes its response object by reference, while the
    ''' close, cancelled and failed delegates take no arguments.
    ''' </summary>
    Private Delegate Sub CloseFormDelegate()
    Private Delegate Sub CboeOptionsDelegate(ByRef response As AxdlLibrary.Api.Responses.LoadCBOEOptionDataResponse)
    Private Delegate Sub GoogleHistoricalDelegate(ByRef response As AxdlLibrary.Api.Responses.LoadGoogleHistoricalDataResponse)
    Private Delegate Sub LoadYahooHistoricalDataHandler(ByRef response As AxdlLibrary.Api.Responses.LoadYahooHistoricalDataResponse)
    Private Delegate Sub LoadPifinHistoricalDataHandler(ByRef response As AxdlLibrary.Api.Responses.LoadPIFINHistoricalDataResponse)
    Private Delegate Sub CancelledHandler()
    Private Delegate Sub LoadYahooDividendsDataHandler(ByRef response As AxdlLibrary.Api.Responses.LoadYahooDividendsDataResponse)
    Private Delegate Sub FailedHandler()
    Private Delegate Sub LoadYahooOptionsDataHandler(ByRef response As AxdlLibrary.Api.Responses.LoadYahooOptionsDataResponse)

#End Region

#Region " Structures "

    ''' <summary>
    ''' Plain value records with no behaviour in this file; a new instance holds default values
    ''' (Nothing strings, zero decimals, the minimum Date).
    ''' </summary>
    Private Structure PriceBar
        Dim [Date] As Date
        Dim Open As Decimal
        Dim Symbol As String
        Dim High As Decimal
        Dim Low As Decimal
        Dim Close2 As Decimal
        Dim AdjustedClose As Decimal
        Dim Dividend As Decimal
        Dim SplitRatio As Decimal
        Dim Note As String
        Dim Bid As Decimal
        Dim Ask As Decimal
        Dim Strike As Decimal
        Dim Delta As Decimal
        Dim Gamma As Decimal
        Dim Vega As Decimal
    End Structure

    Private Structure ColumnDefinition
        Dim Strike As Decimal
        Dim Symbol As String
        Dim Bid As Decimal
        Dim Ask As Decimal
        Dim Last As Decimal
        Dim Change As Decimal
        Dim Volume As Decimal
        Dim OpenInterest As Decimal
        Dim Expiry As String
        Dim ImpliedVolatility As Decimal
        Dim Delta As Decimal
        Dim Gamma As Decimal
        Dim Theta As Decimal
        Dim Vega As Decimal
        Dim Rho As Decimal
    End Structure

    Private Structure OptionRow
        Dim [Date] As Date
        Dim Open As Decimal
        Dim Symbol As String
        Dim High As Decimal
        Dim Low As Decimal
        Dim Close3 As Decimal
        Dim AdjustedClose As Decimal
        Dim Dividend As Decimal
        Dim SplitRatio As Decimal
        Dim Note As String
        Dim Volume As Decimal
        Dim Turnover As Decimal
        Dim Change As Decimal
        Dim ChangePercent As Decimal
        Dim High52Week As Decimal
        Dim Low52Week As Decimal
    End Structure

#End Region ' Structures

#Region " Private Methods & Functions "

    ''' <summary>
    ''' Adds a data bar whose fill and border use the colour fiValue, scaled between the range's
    ''' lowest and highest values. A sheet name or address that does not resolve throws, and the
    ''' Catch only shows the message.
    ''' </summary>
    Private Sub FormatDataBars(ByRef fsSheetName As String, ByRef fsRangeName As String, ByRef fiValue As Integer)

        Try
            Dim lr As Excel.Range = MyExcel.Worksheets(fsSheetName).Range(fsRangeName)

            Dim liPos As Integer = 0

            With lr
                .FormatConditions.AddDatabar()
                ' AddDatabar appends the rule, so Count is its index. For example, with two
                ' existing rules the new one is 3; after SetFirstPriority it becomes 1.
                liPos = .FormatConditions.Count
                .FormatConditions(liPos).ShowValue = True
                .FormatConditions(liPos).SetFirstPriority()
                ' The new rule now comes first, ahead of any rule the range already had.
                liPos = 1
                With .FormatConditions(1)
                    ' Bar length is relative to the smallest and largest cell in the range itself,
                    ' not to fixed bounds.
                    .MinPoint.Modify(newtype:=Excel.XlConditionValueTypes.xlConditionValueLowestValue)
                    .MaxPoint.Modify(newtype:=Excel.XlConditionValueTypes.xlConditionValueHighestValue)
                End With
                With .FormatConditions(1).BarColor
                    .Color = fiValue
                    .TintAndShade = 0
                End With
                ' The next lines set gradient fill, context-based direction and a solid border.
                ' Negative bars get an explicit colour type, which lets the Color assignments
                ' below take effect.
                .FormatConditions(liPos).BarFillType = Excel.XlDataBarFillType.xlDataBarFillGradient
                .FormatConditions(liPos).Direction = Excel.Constants.xlContext
                .FormatConditions(liPos).NegativeBarFormat.ColorType = Excel.XlDataBarNegativeColorType.xlDataBarColor
                .FormatConditions(liPos).BarBorder.Type = Excel.XlDataBarBorderType.xlDataBarBorderSolid
                .FormatConditions(liPos).NegativeBarFormat.BorderColorType = Excel.XlDataBarNegativeColorType.xlDataBarColor
                With .FormatConditions(liPos).BarBorder.Color
                    .Color = fiValue
                    .TintAndShade = 0
                End With
                ' The axis is placed automatically, so it appears only when the range holds
                ' negative values.
                .FormatConditions(liPos).AxisPosition = Excel.XlDataBarAxisPosition.xlDataBarAxisAutomatic
                With .FormatConditions(1).AxisColor
                    .Color = 0
                    .TintAndShade = 0
                End With
                ' Negative bars use fill and border colour 255, whatever fiValue is.
                With .FormatConditions(liPos).NegativeBarFormat.Color
                    .Color = 255
                    .TintAndShade = 0
                End With
                With .FormatConditions(liPos).NegativeBarFormat.BorderColor
                    .Color = 255
                    .TintAndShade = 0
                End With
            End With

            ' Reached only on success. If a property assignment above fails, the rule stays on the
            ' range partly configured.
            lr = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "msgError")
        End Try


    End Sub

    ''' <summary>
    ''' Adds a three-colour scale: lowest value, 50th percentile and highest value each get a fixed
    ''' colour, and cells in between are blended.
    ''' </summary>
    Private Sub ApplyColorScale(ByRef fsSheetName As String, ByRef fsRangeName As String)

        Try

            Dim lr As Excel.Range = MyExcel.Worksheets(fsSheetName).Range(fsRangeName)

            Dim iPos As Integer

            iPos = 0

            With lr
                .FormatConditions.AddColorScale(3)
                ' The colour scale is appended after any rule the range already has, then moved first.
                iPos = .FormatConditions.Count
                .FormatConditions(iPos).SetFirstPriority()
                iPos = 1
                .FormatConditions(iPos).ColorScaleCriteria(1).Type = Excel.XlConditionValueTypes.xlConditionValueLowestValue
                With .FormatConditions(iPos).ColorScaleCriteria(1).FormatColor
                    .Color = 8109667
                    .TintAndShade = 0
                End With
                ' The midpoint is a percentile, not the arithmetic middle. For values 10, 20, 30,
                ' 40, 100, the 30 gets the middle colour, even though the midpoint of 10 and 100
                ' is 55.
                .FormatConditions(iPos).ColorScaleCriteria(2).Type = Excel.XlConditionValueTypes.xlConditionValuePercentile
                .FormatConditions(iPos).ColorScaleCriteria(2).Value = 50
                With .FormatConditions(iPos).ColorScaleCriteria(2).FormatColor
                    .Color = 8711167
                    .TintAndShade = 0
                End With
                .FormatConditions(iPos).ColorScaleCriteria(3).Type = Excel.XlConditionValueTypes.xlConditionValueHighestValue
                With .FormatConditions(iPos).ColorScaleCriteria(3).FormatColor
                    .Color = 7039480
                    .TintAndShade = 0
                End With
            End With

            lr = Nothing

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "msgError")
        End Try

    End Sub

    ''' <summary>
    ''' Scans row index 0 of a two-dimensional array across its column bounds for the text "Nombre".
    ''' Matching ignores case, so "NOMBRE" also matches. It returns the first matching column index,
    ''' or -1 when none matches. For example, a header row of "Id" and "nombre" at columns 0 and 1
    ''' returns 1.
    ''' </summary>
    Private Function FindHeaderIndex(ByVal searchRange As Object(,)) As Integer

        Dim foundIndex As Integer = -1
        Dim Columna As Integer

        For Columna = LBound(searchRange, 2) To UBound(searchRange, 2)
            If StrComp(searchRange(0, Columna).ToString, "Nombre", CompareMethod.Text) = 0 Then
                foundIndex = Columna
                Exit For
            End If
        Next

        Return foundIndex

    End Function

    ''' <summary>
    ''' Reloads the form's visible captions from TextBuilder by numeric id and key. This method is
    ''' the handler that UnhookLanguageChanged removes from LanguageChanged.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = TextBuilder.GetText(48, "TextFormsTitulo")
        ButtonCancel.Text = TextBuilder.GetText(51, "TextFormsByDay")
        LabelMessage.Text = TextBuilder.GetText(49, "TextFormsByMonth")
        LabelQuery.Text = TextBuilder.GetText(50, "TextFormsByYear")

    End Sub

    ''' <summary>
    ''' Runs on disposal and removes ml_UpdateControls from LanguageChanged, so the event no longer
    ''' holds this form or calls into it once it is disposed.
    ''' </summary>
    Private Sub UnhookLanguageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub

#End Region

End Class
End Namespace
