Imports DownloaderXLLibrary

''' <summary>The Custom Update window's jobs, opened from the ribbon over macros that VBAMacrosSheet wrote.</summary>
Public Class CustomUpdateTests
    ''' <summary>
    ''' Read once when the class loads. The writer ends each macro name with the current day in this
    ''' eight-digit form, so the expected names below are "Refresh_A1" plus the ticker plus Day.
    ''' </summary>
    Private Shared ReadOnly Day As String = Now.ToString("yyyyMMdd")

    ''' <summary>Four refresh macros (Sheet1: MSFT, IBM; "Quotes": AAPL dividends, GOOG), then the window as the ribbon opens it.</summary>
    Private Shared Function Opened(host As Host) As CustomUpdateForm
        ' Loads the texts that the form's captions use and that the assertions on textEndProcess
        ' and textMaxTickerCountFreeMessage compare against.
        DownloaderXLManager.LoadAllConstantLanguage()
        ' The added sheet gets the code name Sheet2, which is why the expected macro names for
        ' "Quotes" read 'Book1'!Sheet2.
        host.Excel.ActiveWorkbook.Worksheets.Add().Name = "Quotes"
        Dim writer As New VBAMacrosSheet With {.WebRequest = DownloaderXLManager.TypeWebRequest.WebYahooServer, .periodicity = "d",
            .startDate = #1/3/2023#, .endDate = #3/29/2023#, .FieldsOutputToSheet = "Date,Close", .addressOutput = "A1"}
        ' The macros are written in this order, and the grid lists them in the same order:
        ' Sheet1's two first, then the two on Quotes.
        writer.CreateMacrosToUserSheet("Sheet1", "MSFT")
        writer.CreateMacrosToUserSheet("Sheet1", "IBM")
        writer.CreateMacrosDividendsToUserSheet("Quotes", "AAPL")
        writer.CreateMacrosToUserSheet("Quotes", "GOOG")
        Return Reopened(host)
    End Function

    Private Shared Function Reopened(host As Host) As CustomUpdateForm
        ' This Dialogs has no check and closes only modal windows. The Custom Update window stays
        ' open, so it must be shown modeless for OpenWindows to find it.
        Using New Dialogs()
            host.Click("btnCustomUpdate")
        End Using
        ' Single throws unless exactly one window is open, so a leftover window from an earlier
        ' step fails the test here.
        Return Assert.IsType(Of CustomUpdateForm)(Host.OpenWindows().Single())
    End Function

    Private Shared Function Grid(f As Form) As DataGridView
        Return DirectCast(f.Controls("DataGridViewMacros"), DataGridView)
    End Function

    ''' <summary>A mouse click on a row's check box, as the grid receives it.</summary>
    Private Shared Sub ClickBox(g As DataGridView, row As Integer)
        ' Column 0 is the check-box column. If the row is not displayed, GetCellDisplayRectangle
        ' gives an empty rectangle and the click lands at its corner instead of on the box.
        Dim r = g.GetCellDisplayRectangle(0, row, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        ' Calls the grid's protected mouse handlers through reflection, in the order a real click
        ' delivers them, so the grid handles the tick as a user click.
        For Each name In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            GetType(DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {e})
        Next
    End Sub

    Private Shared Function Ticked(f As Form) As Boolean()
        ' A cell whose Value is still Nothing reads as False, because CBool(Nothing) is False.
        Return Grid(f).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CBool(r.Cells(0).Value)).ToArray()
    End Function

    Private Shared Function State(f As Form) As String
        ' Gives "caption|count|enabled", for example "Check All|Quantity: 0 of 4|False" when
        ' nothing is ticked.
        Return f.Controls("ButtonCheckUncheck").Text & "|" & f.Controls("LabelCountOf").Text & "|" & f.Controls("ButtonRun").Enabled
    End Function

    <Fact>
    Public Sub ListsEachRefreshMacroWithItsSheetUnticked()
        Using host As New Host(True)
            Dim f = Opened(host)
            Dim rows = Grid(f).Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value & "|" & r.Cells(2).Value)
            ' Column 1 holds the sheet's tab name. Column 2 holds the macro qualified by workbook
            ' and sheet code name.
            Assert.Equal({"Sheet1|'Book1'!Sheet1.Refresh_A1MSFT" & Day, "Sheet1|'Book1'!Sheet1.Refresh_A1IBM" & Day,
                          "Quotes|'Book1'!Sheet2.Refresh_A1AAPL" & Day, "Quotes|'Book1'!Sheet2.Refresh_A1GOOG" & Day}, rows)
            Assert.Equal({False, False, False, False}, Ticked(f))
            Assert.Equal("Check All|Quantity: 0 of 4|False", State(f))
        End Using
    End Sub

    <Fact>
    Public Sub CheckAllUncheckAllAndSingleTicksDriveTheCountAndRun()
        Using host As New Host(True)
            Dim f = Opened(host)
            Dim toggle = DirectCast(f.Controls("ButtonCheckUncheck"), Button)
            ' The first click ticks all four rows, which flips the caption to Uncheck All and
            ' enables Run. The second click clears them again and disables Run.
            toggle.PerformClick()
            Assert.Equal({True, True, True, True}, Ticked(f))
            Assert.Equal("Uncheck All|Quantity: 4 of 4|True", State(f))
            toggle.PerformClick()
            Assert.Equal({False, False, False, False}, Ticked(f))
            Assert.Equal("Check All|Quantity: 0 of 4|False", State(f))
            ' Ticking row 2 (AAPL) and then row 0 (MSFT) gives {True, False, True, False}, so the
            ' count reads 2 of 4 while the caption stays Check All.
            ClickBox(Grid(f), 2)
            Assert.Equal("Check All|Quantity: 1 of 4|True", State(f))
            ClickBox(Grid(f), 0)
            Assert.Equal({True, False, True, False}, Ticked(f))
            Assert.Equal("Check All|Quantity: 2 of 4|True", State(f))
        End Using
    End Sub

    <Fact>
    Public Sub RunsTheTickedMacrosInTurnAndTheFreeEditionRefusesMoreThanThree()
        Using host As New Host(True)
            Dim f = Opened(host)
            Dim run = DirectCast(f.Controls("ButtonRun"), Button)
            ' Ticks all four macros. Running four makes the free edition show its refusal window
            ' and run none of them, so RunCalls stays empty.
            DirectCast(f.Controls("ButtonCheckUncheck"), Button).PerformClick()
            Dim seen = Dialogs.During(AddressOf run.PerformClick)
            Dim refusal = Assert.IsType(Of FreeProgramForm)(seen.Single())
            Assert.Equal(DownloaderXLManager.textMaxTickerCountFreeMessage, refusal.GetLabelWarningMessage().Text)
            Assert.Empty(host.Excel.RunCalls)

            ' Unticking row 1 (IBM) leaves three macros, which is accepted, and they run in grid
            ' order: MSFT, AAPL, GOOG.
            ClickBox(Grid(f), 1)
            Dim bar = DirectCast(f.Controls("ProgressBarProcess"), ProgressBar)
            Dim atEnd = -1
            ' Samples the bar when the end message opens, so atEnd shows how far the bar got
            ' before the user sees that message.
            Using d As New Dialogs(Sub(m) atEnd = bar.Value)
                run.PerformClick()
                seen = d.Seen
            End Using
            Assert.Equal(DownloaderXLManager.textEndProcess, Dialogs.MessageText(seen.Single()))
            Assert.Equal({"Sheet1.Refresh_A1MSFT" & Day, "Sheet2.Refresh_A1AAPL" & Day, "Sheet2.Refresh_A1GOOG" & Day}, host.Excel.RunCalls)
            ' The maximum of 6 is twice the three ticked macros, and the bar has reached it by the
            ' time the end message opens.
            Assert.Equal({6, 6}, {bar.Maximum, atEnd})
        End Using
    End Sub

    <Fact>
    Public Sub SizePlaceAndColumnWidthsAreSavedOnCloseAndRestoredOnOpen()
        Using host As New Host(True)
            Dim f = Opened(host)
            f.Size = New Size(640, 480)
            f.Location = New Point(30, 40)
            Dim widths = {60, 170, 310}
            For i = 0 To 2
                Grid(f).Columns(i).Width = widths(i)
            Next
            ' Reload replaces the in-memory settings with the stored ones, so the restored size,
            ' place and widths must come from what Close saved.
            f.Close()
            DownloaderXLLibrary.My.MySettings.Default.Reload()
            f = Reopened(host)
            Assert.Equal(New Size(640, 480), f.Size)
            Assert.Equal(New Point(30, 40), f.Location)
            Assert.Equal(widths, Grid(f).Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Width))
        End Using
    End Sub
End Class
