' Styles an Excel chart through Interop (axis fonts, title, legend, axes and plot-area geometry),
' builds VBA macro sheets from the form's download settings, and stops an active download when the
' user cancels. Each chart-styling function wraps its Interop calls in Try, so a failure shows a
' message box instead of propagating, and none of them sets a return value, so each yields
' Nothing. The three macro builders copy the same settings onto a fresh VBAMacrosSheet and differ
' only in which Create method they call. Cancel first aborts the loader that matches the current
' WebRequest, then closes the form.
#Region "Imports"

Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports DownloaderXLLibrary.DownloaderXLManager

#End Region

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region


#Region "Sheet methods"

    ''' <summary>
    ''' Sets the value-axis tick labels to Arial at SizeFont with every decoration off and automatic
    ''' colour; if any property assignment throws, the ones after it are skipped and the message is
    ''' shown.
    ''' </summary>
    Private Function StyleValueAxisFont(ByRef MainChart As Chart, ByVal SizeFont As Integer) As Object
        Try
            With MainChart.Axes(XlAxisType.xlValue).TickLabels.Font
                .Name = "Arial"
                .Size = SizeFont
                .Strikethrough = False
                .Superscript = False
                .Subscript = False
                .OutlineFont = False
                .Shadow = False
                .Underline = XlUnderlineStyle.xlUnderlineStyleNone
                .ColorIndex = Excel.Constants.xlAutomatic
                .Background = Excel.Constants.xlAutomatic
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
    End Function


    ''' <summary>
    ''' Makes the title font bold Arial at SizeFont; unlike the axis font, the colour index is left
    ''' as it is and only the background is set to automatic.
    ''' </summary>
    Private Function StyleChartTitle(ByRef MainChart As Chart, ByVal SizeFont As Integer) As Object
        Try
            With MainChart.ChartTitle.Font
                .Name = "Arial"
                .FontStyle = "Bold"
                .Size = SizeFont
                .Strikethrough = False
                .Superscript = False
                .Subscript = False
                .OutlineFont = False
                .Shadow = False
                .Underline = XlUnderlineStyle.xlUnderlineStyleNone
                .Background = Excel.Constants.xlAutomatic
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
    End Function


    ''' <summary>
    ''' FieldCount only decides whether deletion happens, not how many entries remain: the loop
    ''' deletes entries Count-1 down to 1, so only the last entry survives. With 5 entries and
    ''' FieldCount 2, entries 4, 3, 2 and 1 are removed and the old entry 5 becomes entry 1. Zero or
    ''' a negative FieldCount leaves the legend untouched.
    ''' </summary>
    Private Function RemoveLegendEntries(ByRef MainChart As Chart, ByVal FieldCount As Integer) As Object
        Try
            With MainChart.Legend
                If FieldCount > 0 Then
                    If .LegendEntries().Count > FieldCount Then
                        Dim id As Integer
                        ' Deleting from the highest index downward keeps the remaining lower
                        ' indexes valid, because removing an entry shifts the ones after it.
                        For id = .LegendEntries().Count - 1 To 1 Step -1
                            .LegendEntries(id).Delete()
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
    End Function


    Private Function StyleLegend(ByRef MainChart As Chart) As Object
        Try
            With MainChart.Legend
                .Top = 0
                With .Border
                    .Weight = XlBorderWeight.xlHairline
                    .LineStyle = Excel.Constants.xlAutomatic
                End With
                .Shadow = False

                With .Font
                    .Name = "Arial"
                    ' The size comes from the shared LegendChartSize value rather than a
                    ' parameter.
                    .Size = LegendChartSize
                    .Strikethrough = False
                    .Superscript = False
                    .Subscript = False
                    .OutlineFont = False
                    .Shadow = False
                    .Underline = XlUnderlineStyle.xlUnderlineStyleNone

                    .Background = Excel.Constants.xlAutomatic
                End With
                ' Runs after the font is set because the legend's width depends on its font size;
                ' the right edge ends 1 point inside the chart area, e.g. an area width of 400 and
                ' a legend width of 80 give Left 319.
                .Left = MainChart.ChartArea.Width - MainChart.Legend.Width - 1
            End With

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
    End Function


    ''' <summary>
    ''' Despite its name, ValueAxis holds the category axis here; its tick marks are spaced to match
    ''' its tick label spacing so marks and labels line up.
    ''' </summary>
    Private Function StyleChartAxes(ByRef MainChart As Chart, ByVal setTitleY As Boolean) As Object
        Try
            Dim ValueAxis As Object
            ValueAxis = MainChart.Axes(XlAxisType.xlCategory)
            Dim lastAxes As Integer
            lastAxes = MainChart.Axes(XlAxisType.xlCategory).TickLabelSpacing
            With ValueAxis
                .TickMarkSpacing = lastAxes

                ' Multi-level category labels are only switched off when setTitleY is False;
                ' otherwise their current setting is kept.
                If setTitleY = False Then
                    .TickLabels.MultiLevel = False
                End If


            End With
            ValueAxis = Nothing

            ' Lets Excel pick the value-axis minimum, maximum and units again, discarding any
            ' fixed scale from earlier.
            With MainChart.Axes(XlAxisType.xlValue)
                .MinimumScaleIsAuto = True
                .MaximumScaleIsAuto = True
                .MinorUnitIsAuto = True
                .MajorUnitIsAuto = True

                With .TickLabels
                    .Font.Size = 8
                End With
            End With

            With MainChart.Axes(XlAxisType.xlCategory)
                .HasMajorGridlines = True
                .Crosses = Excel.Constants.xlAutomatic
                .AxisBetweenCategories = True
                .ReversePlotOrder = False
                .HasMinorGridlines = False
                .HasTitle = False

                ' Category gridlines are dotted hairlines, so they stay lighter than the plot-area
                ' border set elsewhere.
                With .MajorGridlines.Border
                    .Weight = XlBorderWeight.xlHairline
                    .LineStyle = XlLineStyle.xlDot
                End With
                With .TickLabels
                    .NumberFormat = "#,##0"
                    .Font.Size = 8
                End With
            End With

            ' Rotates category labels to vertical so long labels don't overlap along the axis.
            MainChart.Axes(XlAxisType.xlCategory).TickLabels.Orientation = 90

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
    End Function


    ''' <summary>
    ''' Places the plot area inside the chart area with fixed margins plus the caller's offsets; the
    ''' margins are only read even though they are passed ByRef. Example: a 500×300 chart area with
    ''' leftMargin 20 and TopMargin 10 gives Top 28, Left 35, Height 300-18-10 = 272 and Width
    ''' 500-15-20-8 = 457.
    ''' </summary>
    Private Function PositionPlotArea(ByRef MainChart As Chart, ByRef leftMargin As Integer, ByRef TopMargin As Integer) As Object
        Dim widthMargin As Integer = 15
        Dim heightMargin As Integer = 18

        Dim rightMargin As Integer = 8
        Try
            With MainChart.PlotArea
                .Top = heightMargin + TopMargin
                .Left = widthMargin + leftMargin

                With .Border
                    .ColorIndex = 1
                    .Weight = XlBorderWeight.xlThin
                    .LineStyle = XlLineStyle.xlContinuous
                End With
                ' The size is taken from the chart area minus the same offsets used for Top and
                ' Left, so the plot area ends at the bottom edge and 8 points short of the right
                ' edge.
                .Height = MainChart.ChartArea.Height - heightMargin - TopMargin
                .Width = MainChart.ChartArea.Width - widthMargin - leftMargin - rightMargin
            End With

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
    End Function


    ''' <summary>
    ''' Returns the text after the first dot, or the whole input when there is no dot: "ABC.DE"
    ''' gives "DE", "A.B.C" gives "B.C", and "ABC." gives an empty string.
    ''' </summary>
    Private Function ExtractSuffixAfterSeparator(ByVal Tiker As String) As String
        Dim TikerForReturn As String
        TikerForReturn = Nothing
        Try
            Dim dotPosition As Integer
            dotPosition = InStr(1, Tiker, ".", CompareMethod.Binary)
            If dotPosition <> 0 Then
                TikerForReturn = Mid(Tiker, dotPosition + 1)
            Else
                TikerForReturn = Tiker
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Diagram styling is failed")
        End Try
        Return TikerForReturn
    End Function

#End Region

    ''' <summary>
    ''' Each setting is copied from the form onto a new VBAMacrosSheet before the create call,
    ''' because that call works from these copies; a new setting has to be added to all three
    ''' builders.
    ''' </summary>
    Private Sub CreateMacrosOptionsSheet(ByRef sheetName As String, ByRef tickerName As String)

        Dim CommonMacro As New VBAMacrosSheet
        With CommonMacro
            .addressOutput = addressOutput
            .DateRange = DateRange
            .DirectionOfData = DirectionOfData
            .endDate = endDate

            .FieldsOutputToSheet = FieldsOutputToSheet
            .periodicity = periodicity
            .startDate = startDate
            .StyleTableExcel = StyleTableExcel
            .typeViewOptions = typeViewOptions
            .WebRequest = WebRequest
            .CreateMacrosOptionsToUserSheet(sheetName, tickerName)
        End With
        CommonMacro = Nothing
    End Sub


    ''' <summary>
    ''' Same settings copy as the options builder, ending in the general macros call.
    ''' </summary>
    Private Sub CreateMacrosSheet(ByRef sheetName As String, ByRef tickerName As String)

        Dim CommonMacro As New VBAMacrosSheet
        With CommonMacro
            .addressOutput = addressOutput
            .DateRange = DateRange
            .DirectionOfData = DirectionOfData
            .endDate = endDate

            .FieldsOutputToSheet = FieldsOutputToSheet
            .periodicity = periodicity
            .startDate = startDate
            .StyleTableExcel = StyleTableExcel
            .typeViewOptions = typeViewOptions
            .WebRequest = WebRequest
            .CreateMacrosToUserSheet(sheetName, tickerName)
        End With
        CommonMacro = Nothing
    End Sub


    ''' <summary>
    ''' Same settings copy, ending in the dividends macros call.
    ''' </summary>
    Private Sub CreateMacrosDividendsSheet(ByRef sheetName As String, ByRef tickerName As String)

        Dim CommonMacro As New VBAMacrosSheet
        With CommonMacro
            .addressOutput = addressOutput
            .DateRange = DateRange
            .DirectionOfData = DirectionOfData
            .endDate = endDate

            .FieldsOutputToSheet = FieldsOutputToSheet
            .periodicity = periodicity
            .startDate = startDate
            .StyleTableExcel = StyleTableExcel
            .typeViewOptions = typeViewOptions
            .WebRequest = WebRequest
            .CreateMacrosDividendsToUserSheet(sheetName, tickerName)
        End With
        CommonMacro = Nothing
    End Sub


    ''' <summary>
    ''' The download is aborted before closing, and _closeRequested is set before Close so the flag
    ''' is already true while the form is closing.
    ''' </summary>
    Private Sub HandleCancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        AbortActiveDataLoad()
        _closeRequested = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Chooses the abort call from the current WebRequest value; a value not listed here aborts
    ''' nothing.
    ''' </summary>
    Private Sub AbortActiveDataLoad()
        Select Case WebRequest
            Case TypeWebRequest.WebYahooServer
                _mainLoader.AbortLoadYahooHistricalData()
            Case TypeWebRequest.WebGoogleServer
                _mainLoader.AbortLoadGoogleHistoricalData()
            Case TypeWebRequest.WebPiFinServer
                _mainLoader.AbortPifinHistoricalData()
            Case TypeWebRequest.WebYahooServerDividends
                _mainLoader.AbortLoadYahooDividendsData()
            Case TypeWebRequest.WebCboeServerOptions
                _mainLoader.AbortLoadCBOEOptionsData()
            Case TypeWebRequest.WebYahooServerOptions
                _mainLoader.AbortYahooOptionsData()
        End Select
    End Sub

End Class
End Namespace
