' Clears and writes cells in the workbook held by the form's MyExcel object, which both methods
' reach by sheet name and cell address. FormatRange puts a range back to a plain, unformatted
' state. TrySetCellValue writes text into a range as a formula and marks it with font color index
' 3. It reports any failure with a message box and a False result.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace DownloaderXLLibrary
Partial Class DownloaderForm
    Inherits System.Windows.Forms.Form

    Private Sub FormatRange(ByRef sheetName As String, ByRef cellAddress As String)

        ' This single xlNone value is used both to remove every border and to clear the interior
        ' pattern.
        Dim no_style As Integer = Excel.Constants.xlNone

        With MyExcel.Worksheets(sheetName).Range(cellAddress)
            ' Clear removes values and formats, and the explicit settings below then set each
            ' listed property to its default.
            .Clear()

            .Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = no_style
            .Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = no_style

            .Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = no_style
            .Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = no_style
            .Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = no_style
            .Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = no_style

            .Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = no_style
            .Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = no_style

            With .Interior
                .Pattern = no_style
                .TintAndShade = 0
                .PatternTintAndShade = 0
            End With
            With .Font
                .ColorIndex = Excel.Constants.xlAutomatic
                .TintAndShade = 0
            End With

            ' Conditional formats are deleted separately so that no rule can recolor the reset
            ' cells.
            .FormatConditions.Delete()
            .HorizontalAlignment = Excel.Constants.xlGeneral
            .VerticalAlignment = Excel.Constants.xlBottom
            .WrapText = False
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            .ReadingOrder = Excel.Constants.xlContext
            .MergeCells = False
            .Font.Bold = False
        End With
    End Sub

    Private Function TrySetCellValue(ByRef sheetName As String, ByRef cellAddress As String, ByRef contents As String) As Boolean

        Dim succeeded As Boolean = False
        'Below is the code used to write information back to the cell
        Try
            With MyExcel
                With .Worksheets(sheetName)
                    With .Range(cellAddress)
                        ' Because the text is assigned through formula, text that starts with an
                        ' equals sign is evaluated instead of stored as written.
                        .formula = contents
                        .Font.ColorIndex = 3
                    End With
                End With
            End With
            ' This line runs only if the write and the color change both succeed; any exception
            ' skips it, so the function returns False.
            succeeded = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Save data error")
        End Try
        Return succeeded
    End Function


End Class
End Namespace
