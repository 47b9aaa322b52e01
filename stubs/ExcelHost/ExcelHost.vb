' Stand-in for Excel and the VSTO runtime as the add-in's host: it creates the Excel stand-in
' with one workbook and sheet, creates and starts the add-in, builds and loads its ribbon, and
' shows the ribbon's visible buttons above a grid of the active sheet's cells.
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelHost
    Public Class HostWindow
        Inherits Form

        ''' <summary>
        ''' Shows and reads only A1:Z200 of the sheet, where an Excel 2010 sheet has 1,048,576 rows
        ''' and 16,384 columns.
        ''' </summary>
        Private Const Rows As Integer = 200, Columns As Integer = 26
        Public ReadOnly Excel As New Excel.ApplicationClass()
        Public ReadOnly AddIn As DownloaderXLPackage2010.ThisAddIn
        Public ReadOnly Ribbon As DownloaderXLPackage2010.DownloaderXLPackageRibbon
        Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly _sheetName As New Label With {.Dock = DockStyle.Top, .Height = 20}
        ''' <summary>
        ''' The grid is read-only, so cells cannot be typed into here as they can in Excel.
        ''' </summary>
        Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

        Public Sub New()
            Text = "Excel"
            ClientSize = New Size(900, 600)
            AddIn = New DownloaderXLPackage2010.ThisAddIn(New Microsoft.Office.Tools.Excel.ApplicationFactory(), Excel)
            AddIn.PerformStartup()
            Ribbon = New DownloaderXLPackage2010.DownloaderXLPackageRibbon()
            Ribbon.PerformLoad()
            For Each tab As RibbonTab In Ribbon.Tabs
                For Each group As RibbonGroup In tab.Groups
                    _buttons.Controls.Add(New Label With {.Text = group.Label, .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)})
                    AddButtons(group.Items)
                Next
            Next
            For c As Integer = 1 To Columns
                _grid.Columns.Add("C" & c, Chr(64 + c))
            Next
            _grid.Rows.Add(Rows)
            Controls.Add(_grid)
            Controls.Add(_sheetName)
            Controls.Add(_buttons)
            ShowActiveSheet()
            AddHandler Activated, Sub() ShowActiveSheet()
        End Sub

        Private Sub AddButtons(items As IEnumerable(Of RibbonControl))
            For Each item As RibbonControl In items
                If Not item.Visible Then Continue For
                ' Only menus and plain buttons are shown; any other visible ribbon control, which
                ' Excel would show, is left out.
                If TypeOf item Is RibbonMenu Then
                    AddButtons(DirectCast(item, RibbonMenu).Items)
                ElseIf TypeOf item Is RibbonButton Then
                    Dim ribbonButton = DirectCast(item, RibbonButton)
                    Dim button As New Button With {.Text = ribbonButton.Label, .AutoSize = True}
                    AddHandler button.Click, Sub()
                                                 ribbonButton.PerformClick()
                                                 ShowActiveSheet()
                                             End Sub
                    _buttons.Controls.Add(button)
                End If
            Next
        End Sub

        ''' <summary>Shows the active sheet's cells, as Excel would after each command.</summary>
        Public Sub ShowActiveSheet()
            Dim sheet = DirectCast(Excel.ActiveSheet, Excel.Worksheet)
            _sheetName.Text = Excel.ActiveWorkbook.Name & " - " & sheet.Name
            Dim values = DirectCast(sheet.Range(sheet.Cells(1, 1), sheet.Cells(Rows, Columns)).Value, Object(,))
            For r As Integer = 1 To Rows
                For c As Integer = 1 To Columns
                    _grid.Rows(r - 1).Cells(c - 1).Value = values(r, c)
                Next
            Next
        End Sub
    End Class

    Module Program
        Sub Main()
            Application.EnableVisualStyles()
            ' As Excel does, an add-in's failing command is reported and Excel goes on.
            AddHandler Application.ThreadException, Sub(sender, e) MsgBox(e.Exception.Message, MsgBoxStyle.Critical)
            Application.Run(New HostWindow())
        End Sub
    End Module
End Namespace
