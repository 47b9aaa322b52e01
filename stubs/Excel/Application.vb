' Stand-in for Excel's interop library (Microsoft.Office.Interop.Excel): an in-memory Excel with one workbook of
' worksheets, A1 addresses, a VBA project of code lines, and a Run that finds the procedure and records it without running it.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Vbe.Interop

Namespace Microsoft.Office.Interop.Excel
    Public Class ApplicationClass
        Implements Application
        Private ReadOnly _book As WorkbookClass
        Friend ActiveChartValue As ChartClass

        ''' <summary>Every procedure that Run found, as "Component.Procedure", in call order.</summary>
        Public ReadOnly Property RunCalls As New List(Of String)

        ''' <summary>Excel with workbook "Book1" holding one worksheet, "Sheet1", which is active.</summary>
        Public Sub New()
            ' Excel started through automation opens no workbook, so its ActiveWorkbook is Nothing
            ' until one is added; this stub starts with Book1 already open and active.
            _book = New WorkbookClass(Me, "Book1")
        End Sub

        Public ReadOnly Property Application As Application Implements _Application.Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook Implements _Application.ActiveWorkbook
            Get
                Return _book
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object Implements _Application.ActiveSheet
            Get
                Return _book.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveChart As Chart Implements _Application.ActiveChart
            Get
                Return ActiveChartValue
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets Implements _Application.Worksheets
            Get
                Return _book.Worksheets
            End Get
        End Property

        Public ReadOnly Property Charts As Sheets Implements _Application.Charts
            Get
                Return New SheetsClass(_book, True)
            End Get
        End Property

        ''' <summary>An address ("A1", "$A$1:$C$5", "'My Sheet'!A1") or two corners; without a sheet name, on the active sheet.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Application.Range
            Get
                Return _book.ResolveRange(Cell1, Cell2, Nothing)
            End Get
        End Property

        Public ReadOnly Property WorksheetFunction As WorksheetFunction = New WorksheetFunctionClass() Implements _Application.WorksheetFunction
        ''' <summary>
        ''' Version is fixed at 14.0 in this stub, whereas Excel reports the version that is
        ''' actually running.
        ''' </summary>
        Public ReadOnly Property Version As String = "14.0" Implements _Application.Version
        Public Property Visible As Boolean Implements _Application.Visible
        Public Property ScreenUpdating As Boolean = True Implements _Application.ScreenUpdating
        Public Property ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1 Implements _Application.ReferenceStyle

        ''' <summary>R1C1 references to A1 ones; relative references count from RelativeTo, or from A1.</summary>
        Public Function ConvertFormula(Formula As Object, FromReferenceStyle As XlReferenceStyle, Optional ToReferenceStyle As Object = Nothing,
                                       Optional ToAbsolute As Object = Nothing, Optional RelativeTo As Object = Nothing) As Object Implements _Application.ConvertFormula
            ' Only R1C1 to A1 is converted here; any other pair of styles returns the formula
            ' unchanged, and ToAbsolute is ignored, whereas Excel also converts A1 to R1C1 and
            ' applies ToAbsolute to the result.
            If FromReferenceStyle <> XlReferenceStyle.xlR1C1 OrElse (Not Ref.IsMissing(ToReferenceStyle) AndAlso CInt(ToReferenceStyle) = XlReferenceStyle.xlR1C1) Then Return Formula
            Dim origin = TryCast(RelativeTo, RangeClass)
            Return Ref.ToA1(CStr(Formula), If(origin Is Nothing, 1, origin.R1), If(origin Is Nothing, 1, origin.C1))
        End Function

        ''' <summary>
        ''' Finds "'Book'!Module.Proc", "Book!Proc", "Module.Proc" or "Proc" among the procedures of the active
        ''' workbook's code modules and records it in RunCalls; the VBA itself is not run. Throws when there is no such procedure.
        ''' </summary>
        Public Function Run(Optional Macro As Object = Nothing, Optional Arg1 As Object = Nothing, Optional Arg2 As Object = Nothing,
            Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing, Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing,
            Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing, Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing,
            Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing, Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing,
            Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing, Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing,
            Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing, Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing,
            Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing, Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing,
            Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing, Optional Arg29 As Object = Nothing,
            Optional Arg30 As Object = Nothing) As Object Implements _Application.Run
            ' Arg1 to Arg30 are ignored and Nothing is returned, whereas Excel passes the
            ' arguments to the macro and returns the macro's own result.
            Dim text = CStr(Macro), bang = text.LastIndexOf("!"c)
            If bang >= 0 Then
                If Not String.Equals(text.Substring(0, bang).Trim("'"c), _book.Name, StringComparison.OrdinalIgnoreCase) Then Throw NoMacro(Macro)
                text = text.Substring(bang + 1)
            End If
            Dim dot = text.LastIndexOf("."c), moduleName = If(dot >= 0, text.Substring(0, dot), Nothing), proc = text.Substring(dot + 1)
            For Each component As VBComponentClass In _book.Components
                Dim count As Integer
                If (moduleName Is Nothing OrElse String.Equals(component.Name, moduleName, StringComparison.OrdinalIgnoreCase)) AndAlso
                   DirectCast(component.CodeModule, CodeModuleClass).FindProc(proc, vbext_ProcKind.vbext_pk_Proc, count) > 0 Then
                    RunCalls.Add(component.Name & "." & proc)
                    Return Nothing
                End If
            Next
            Throw NoMacro(Macro)
        End Function

        Private Shared Function NoMacro(macro As Object) As Exception
            Return Ref.Fail("Cannot run the macro '" & CStr(macro) & "'. The macro may not be available in this workbook or all macros may be disabled.")
        End Function
    End Class

    Public Class WorkbookClass
        Implements Workbook
        Friend ReadOnly App As ApplicationClass
        Friend ReadOnly SheetList As New List(Of WorksheetClass)
        Friend ReadOnly ChartList As New List(Of ChartClass)
        Friend ActiveSheetValue As Object

        Friend Sub New(app As ApplicationClass, name As String)
            Me.App = app
            Me.Name = name
            Components.Add(CodeName)
            AddWorksheet()
        End Sub

        Public ReadOnly Property Name As String Implements Workbook.Name
        ''' <summary>The name of the workbook's own code module.</summary>
        Public ReadOnly Property CodeName As String = "ThisWorkbook" Implements Workbook.CodeName
        Public ReadOnly Property VBProject As VBProject = New VBProjectClass() Implements Workbook.VBProject

        Public ReadOnly Property Worksheets As Sheets Implements Workbook.Worksheets
            Get
                Return New SheetsClass(Me, False)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object Implements Workbook.ActiveSheet
            Get
                Return ActiveSheetValue
            End Get
        End Property

        Friend ReadOnly Property Components As VBComponentsClass
            Get
                Return DirectCast(VBProject.VBComponents, VBComponentsClass)
            End Get
        End Property

        ''' <summary>A new worksheet before the active one, made active, with a default name and a code module of its own.</summary>
        Friend Function AddWorksheet() As WorksheetClass
            Dim sheet As New WorksheetClass(Me, FreeName("Sheet", AllSheets.Select(Function(s) SheetName(s))), FreeName("Sheet", Components.List.Select(Function(c) c.Name)))
            Components.Add(sheet.CodeName)
            SheetList.Insert(Math.Max(0, SheetList.IndexOf(TryCast(ActiveSheetValue, WorksheetClass))), sheet)
            ActiveSheetValue = sheet
            Return sheet
        End Function

        ''' <summary>A new chart sheet before the active one; it becomes the active sheet and the active chart.</summary>
        Friend Function AddChart() As ChartClass
            Dim chart As New ChartClass(Me, FreeName("Chart", AllSheets.Select(Function(s) SheetName(s))))
            ChartList.Insert(Math.Max(0, ChartList.IndexOf(TryCast(ActiveSheetValue, ChartClass))), chart)
            ActiveSheetValue = chart
            App.ActiveChartValue = chart
            Return chart
        End Function

        Friend Function AllSheets() As IEnumerable(Of Object)
            Return SheetList.Cast(Of Object)().Concat(ChartList)
        End Function

        Friend Shared Function SheetName(sheet As Object) As String
            Return If(TypeOf sheet Is ChartClass, DirectCast(sheet, ChartClass).Name, DirectCast(sheet, WorksheetClass).Name)
        End Function

        Private Shared Function FreeName(prefix As String, taken As IEnumerable(Of String)) As String
            Dim n = 1
            Do While taken.Contains(prefix & n, StringComparer.OrdinalIgnoreCase)
                n += 1
            Loop
            Return prefix & n
        End Function

        ''' <summary>Throws unless value is a sheet name Excel accepts and no other sheet has it (in any case).</summary>
        Friend Sub CheckName(value As String, owner As Object)
            If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 Then
                Throw Ref.Fail("The sheet name '" & value & "' is not valid.")
            End If
            If AllSheets.Any(Function(s) s IsNot owner AndAlso String.Equals(SheetName(s), value, StringComparison.OrdinalIgnoreCase)) Then
                Throw Ref.Fail("That name is already taken. Try a different one.")
            End If
        End Sub

        Friend Function FindSheet(name As String) As WorksheetClass
            Dim sheet = SheetList.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            If sheet Is Nothing Then Throw Ref.Fail("Subscript out of range")
            Return sheet
        End Function

        ''' <summary>The block spanned by one or two corners (addresses or ranges); onSheet, when given, must hold them.</summary>
        Friend Function ResolveRange(cell1 As Object, cell2 As Object, onSheet As WorksheetClass) As RangeClass
            Dim a = ToRange(cell1, onSheet)
            If Ref.IsMissing(cell2) Then Return a
            Dim b = ToRange(cell2, a.Sheet)
            Return a.Sheet.GetRange(Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
        End Function

        Private Function ToRange(cell As Object, onSheet As WorksheetClass) As RangeClass
            If TypeOf cell Is RangeClass Then
                If onSheet IsNot Nothing AndAlso DirectCast(cell, RangeClass).Sheet IsNot onSheet Then Throw Ref.Fail()
                Return DirectCast(cell, RangeClass)
            End If
            If Not TypeOf cell Is String Then Throw Ref.Fail()
            Dim sheetName As String = Nothing
            Dim box = Ref.Parse(CStr(cell), sheetName)
            Dim sheet = If(sheetName Is Nothing, If(onSheet, TryCast(ActiveSheetValue, WorksheetClass)), FindSheet(sheetName))
            If sheet Is Nothing OrElse (onSheet IsNot Nothing AndAlso sheet IsNot onSheet) Then Throw Ref.Fail()
            Return sheet.GetRange(box(0), box(1), box(2), box(3))
        End Function

        ''' <summary>Values behind a chart series: a "=Sheet!R1C1:R9C1" or A1 reference gives its cells' values, left to right, top to bottom.</summary>
        Friend Function SeriesValues(source As Object) As Object
            Dim text = TryCast(source, String)
            If text Is Nothing OrElse Not text.StartsWith("=") Then Return source
            Dim values = ResolveRange(Ref.ToA1(text.Substring(1), 1, 1), Nothing, Nothing).CellValues()
            Dim result = Array.CreateInstance(GetType(Object), {values.Count}, {1})
            For i = 0 To values.Count - 1
                result.SetValue(values(i), i + 1)
            Next
            Return result
        End Function
    End Class

    Public Class SheetsClass
        Implements Sheets
        Private ReadOnly _book As WorkbookClass
        Private ReadOnly _charts As Boolean

        Friend Sub New(book As WorkbookClass, charts As Boolean)
            _book = book
            _charts = charts
        End Sub

        Private ReadOnly Property List As IList
            Get
                Return If(_charts, DirectCast(_book.ChartList, IList), _book.SheetList)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements Sheets.Count
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name (case-insensitive); anything else throws.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object Implements Sheets.Item
            Get
                If TypeOf Index Is String Then
                    For Each sheet In List
                        If String.Equals(WorkbookClass.SheetName(sheet), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return sheet
                    Next
                ElseIf Not Ref.IsMissing(Index) AndAlso IsNumeric(Index) AndAlso CInt(Index) >= 1 AndAlso CInt(Index) <= List.Count Then
                    Return List(CInt(Index) - 1)
                End If
                Throw New COMException("Subscript out of range", &H8002000B)
            End Get
        End Property

        Public ReadOnly Property _Default(Index As Object) As Object Implements Sheets._Default
            Get
                Return Item(Index)
            End Get
        End Property

        ''' <summary>A new sheet before the active one, which it replaces as the active sheet.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing,
                            Optional Type As Object = Nothing) As Object Implements Sheets.Add
            ' Before, After, Count and Type are ignored, so exactly one sheet is always added
            ' before the active one, whereas Excel places the sheet by Before or After and adds
            ' Count sheets.
            Return If(_charts, DirectCast(_book.AddChart(), Object), _book.AddWorksheet())
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.Cast(Of Object)().ToArray().GetEnumerator()
        End Function
    End Class

    Public Class WorksheetClass
        Implements Worksheet
        Friend ReadOnly Book As WorkbookClass
        Friend ReadOnly ChartObjects As New List(Of ChartObject)
        Friend ChartCounter As Integer
        Private ReadOnly _contents As New Dictionary(Of Long, Object)
        Private ReadOnly _widths As New Dictionary(Of Integer, Double)
        Private ReadOnly _ranges As New Dictionary(Of String, RangeClass)
        Private _name As String

        Friend Sub New(book As WorkbookClass, name As String, codeName As String)
            Me.Book = book
            _name = name
            Me.CodeName = codeName
        End Sub

        ''' <summary>Unique among the workbook's sheets, ignoring case; at most 31 characters, none of : \ / ? * [ ].</summary>
        Public Property Name As String Implements _Worksheet.Name
            Get
                Return _name
            End Get
            Set(value As String)
                Book.CheckName(value, Me)
                _name = value
            End Set
        End Property

        Public ReadOnly Property CodeName As String Implements _Worksheet.CodeName

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Worksheet.Range
            Get
                Return Book.ResolveRange(Cell1, Cell2, Me)
            End Get
        End Property

        Public ReadOnly Property Cells As Range Implements _Worksheet.Cells
            Get
                Return GetRange(1, 1, Ref.MaxRow, Ref.MaxColumn)
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes Implements _Worksheet.Shapes
            Get
                Return New ShapesClass(Me)
            End Get
        End Property

        Public Sub Activate() Implements _Worksheet.Activate
            ' Activating a worksheet leaves ActiveChart on the last chart added here, whereas in
            ' Excel ActiveChart is Nothing once a worksheet is the active sheet.
            Book.ActiveSheetValue = Me
        End Sub

        ''' <summary>One range object per block, so what is set on a range is there when the same block is asked for again.</summary>
        Friend Function GetRange(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional mode As Integer = 0) As RangeClass
            If r1 < 1 OrElse c1 < 1 OrElse r2 > Ref.MaxRow OrElse c2 > Ref.MaxColumn OrElse r1 > r2 OrElse c1 > c2 Then Throw Ref.Fail()
            Dim key = String.Join(",", r1, c1, r2, c2, mode)
            Dim range As RangeClass = Nothing
            If Not _ranges.TryGetValue(key, range) Then
                range = New RangeClass(Me, r1, c1, r2, c2, mode)
                _ranges(key) = range
            End If
            Return range
        End Function

        Friend Function GetValue(row As Integer, column As Integer) As Object
            Dim value As Object = Nothing
            _contents.TryGetValue(CLng(row) * 100000 + column, value)
            Return value
        End Function

        ''' <summary>Text that reads as a number is stored as one, as Excel does; text starting with "=" is kept as a formula.</summary>
        Friend Sub SetValue(row As Integer, column As Integer, value As Object)
            Dim text = TryCast(value, String), number As Double
            If text IsNot Nothing AndAlso text.Length = 0 Then value = Nothing
            ' A formula is stored as its text and never evaluated, unlike Excel, which computes
            ' it. Text that reads as a date or a percentage also stays text here, whereas Excel
            ' converts it.
            If text <> "" AndAlso Not text.StartsWith("=") AndAlso Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) AndAlso
               Not Double.IsNaN(number) AndAlso Not Double.IsInfinity(number) Then value = number
            If value Is Nothing Then _contents.Remove(CLng(row) * 100000 + column) Else _contents(CLng(row) * 100000 + column) = value
        End Sub

        ''' <summary>Row and column of every filled cell.</summary>
        Friend Function Filled() As IEnumerable(Of Integer())
            Return _contents.Keys.Select(Function(k) New Integer() {CInt(k \ 100000), CInt(k Mod 100000)})
        End Function

        Friend Sub Clear(r As RangeClass)
            For Each cell In Filled().Where(Function(p) r.Holds(p(0), p(1))).ToList()
                SetValue(cell(0), cell(1), Nothing)
            Next
            For Each inner In _ranges.Values.Where(Function(x) r.Holds(x.R1, x.C1) AndAlso r.Holds(x.R2, x.C2))
                inner.ResetFormats()
            Next
        End Sub

        Friend Property ColumnWidth(column As Integer) As Double
            Get
                Dim width As Double
                Return If(_widths.TryGetValue(column, width), width, 8.43)
            End Get
            Set(value As Double)
                _widths(column) = value
            End Set
        End Property
    End Class

    Public Class WorksheetFunctionClass
        Implements WorksheetFunction

        Public Function Count(Arg1 As Object, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing,
            Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing, Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing,
            Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing, Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing,
            Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing, Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing,
            Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing, Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing,
            Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing, Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing,
            Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing, Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing,
            Optional Arg29 As Object = Nothing, Optional Arg30 As Object = Nothing) As Double Implements WorksheetFunction.Count
            Return Numbers(Arg1, Arg2, Arg3, Arg4, Arg5, Arg6, Arg7, Arg8, Arg9, Arg10, Arg11, Arg12, Arg13, Arg14, Arg15, Arg16, Arg17, Arg18, Arg19, Arg20,
                Arg21, Arg22, Arg23, Arg24, Arg25, Arg26, Arg27, Arg28, Arg29, Arg30).Count
        End Function

        Public Function Max(Arg1 As Object, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing,
            Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing, Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing,
            Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing, Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing,
            Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing, Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing,
            Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing, Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing,
            Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing, Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing,
            Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing, Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing,
            Optional Arg29 As Object = Nothing, Optional Arg30 As Object = Nothing) As Double Implements WorksheetFunction.Max
            Dim found = Numbers(Arg1, Arg2, Arg3, Arg4, Arg5, Arg6, Arg7, Arg8, Arg9, Arg10, Arg11, Arg12, Arg13, Arg14, Arg15, Arg16, Arg17, Arg18, Arg19,
                Arg20, Arg21, Arg22, Arg23, Arg24, Arg25, Arg26, Arg27, Arg28, Arg29, Arg30)
            Return If(found.Count = 0, 0, found.Max())
        End Function

        Public Function Min(Arg1 As Object, Optional Arg2 As Object = Nothing, Optional Arg3 As Object = Nothing, Optional Arg4 As Object = Nothing,
            Optional Arg5 As Object = Nothing, Optional Arg6 As Object = Nothing, Optional Arg7 As Object = Nothing, Optional Arg8 As Object = Nothing,
            Optional Arg9 As Object = Nothing, Optional Arg10 As Object = Nothing, Optional Arg11 As Object = Nothing, Optional Arg12 As Object = Nothing,
            Optional Arg13 As Object = Nothing, Optional Arg14 As Object = Nothing, Optional Arg15 As Object = Nothing, Optional Arg16 As Object = Nothing,
            Optional Arg17 As Object = Nothing, Optional Arg18 As Object = Nothing, Optional Arg19 As Object = Nothing, Optional Arg20 As Object = Nothing,
            Optional Arg21 As Object = Nothing, Optional Arg22 As Object = Nothing, Optional Arg23 As Object = Nothing, Optional Arg24 As Object = Nothing,
            Optional Arg25 As Object = Nothing, Optional Arg26 As Object = Nothing, Optional Arg27 As Object = Nothing, Optional Arg28 As Object = Nothing,
            Optional Arg29 As Object = Nothing, Optional Arg30 As Object = Nothing) As Double Implements WorksheetFunction.Min
            Dim found = Numbers(Arg1, Arg2, Arg3, Arg4, Arg5, Arg6, Arg7, Arg8, Arg9, Arg10, Arg11, Arg12, Arg13, Arg14, Arg15, Arg16, Arg17, Arg18, Arg19,
                Arg20, Arg21, Arg22, Arg23, Arg24, Arg25, Arg26, Arg27, Arg28, Arg29, Arg30)
            Return If(found.Count = 0, 0, found.Min())
        End Function

        ''' <summary>The numbers among the arguments, the cells of ranges and the items of arrays; text and empty cells do not count.</summary>
        Private Shared Function Numbers(ParamArray args As Object()) As List(Of Double)
            Dim found As New List(Of Double)
            For Each arg In args
                Dim items = If(TypeOf arg Is RangeClass, DirectCast(arg, RangeClass).CellValues(), If(TypeOf arg Is Array, DirectCast(arg, IEnumerable), {arg}))
                For Each item In items
                    If TypeOf item Is Date Then
                        found.Add(DirectCast(item, Date).ToOADate())
                    ElseIf item IsNot Nothing AndAlso Not TypeOf item Is String AndAlso Not TypeOf item Is Boolean AndAlso IsNumeric(item) Then
                        found.Add(CDbl(item))
                    End If
                Next
            Next
            Return found
        End Function
    End Class

    ''' <summary>Addresses: A1 and R1C1 text to and from row and column numbers.</summary>
    Friend Module Ref
        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxColumn As Integer = 16384
        Private ReadOnly Corner As New Regex("^(?:\$?([A-Z]{1,3}))?(?:\$?([0-9]{1,7}))?$", RegexOptions.IgnoreCase)
        Private ReadOnly R1C1 As New Regex("(?<![A-Z0-9_.])R(\[-?[0-9]+\]|[0-9]+)?C(\[-?[0-9]+\]|[0-9]+)?(?![A-Z0-9_(\[])", RegexOptions.IgnoreCase)

        Friend Function Fail(Optional message As String = "Exception from HRESULT: 0x800A03EC") As COMException
            Return New COMException(message, &H800A03EC)
        End Function

        Friend Function IsMissing(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is System.Reflection.Missing
        End Function

        Friend Function ColumnName(column As Integer) As String
            Dim name = ""
            Do While column > 0
                name = ChrW(AscW("A"c) + (column - 1) Mod 26) & name
                column = (column - 1) \ 26
            Loop
            Return name
        End Function

        ''' <summary>
        ''' {first row, first column, last row, last column} of "A1", "$A$1:$C$5", "A:C" or "1:3", with an optional
        ''' "Sheet!" or "'My Sheet'!" prefix (returned in sheetName, else Nothing); throws on anything else.
        ''' </summary>
        Friend Function Parse(text As String, ByRef sheetName As String) As Integer()
            Dim bang = text.LastIndexOf("!"c)
            If bang >= 0 Then
                sheetName = text.Substring(0, bang)
                If sheetName.StartsWith("'") Then
                    If sheetName.Length < 2 OrElse Not sheetName.EndsWith("'") Then Throw Fail()
                    sheetName = sheetName.Substring(1, sheetName.Length - 2).Replace("''", "'")
                End If
                ' A "[Book]" prefix is dropped without checking which workbook it names, whereas
                ' Excel resolves the reference in that workbook.
                sheetName = sheetName.Substring(sheetName.IndexOf("]"c) + 1)
                If sheetName = "" Then Throw Fail()
            End If
            ' Unions such as "A1,C3" and defined names throw here, though Excel's Range accepts
            ' both.
            Dim parts = text.Substring(bang + 1).Split(":"c)
            If parts.Length > 2 Then Throw Fail()
            Dim a = Cell(parts(0)), b = Cell(parts(parts.Length - 1))
            If a(0) = 0 AndAlso b(0) = 0 AndAlso parts.Length = 2 Then
                a(0) = 1 : b(0) = MaxRow
            ElseIf a(1) = 0 AndAlso b(1) = 0 AndAlso parts.Length = 2 Then
                a(1) = 1 : b(1) = MaxColumn
            ElseIf a(0) = 0 OrElse a(1) = 0 OrElse b(0) = 0 OrElse b(1) = 0 Then
                Throw Fail()
            End If
            Return {Math.Min(a(0), b(0)), Math.Min(a(1), b(1)), Math.Max(a(0), b(0)), Math.Max(a(1), b(1))}
        End Function

        ''' <summary>{row, column} of one corner; 0 for the part that is absent.</summary>
        Private Function Cell(text As String) As Integer()
            Dim m = Corner.Match(text.Trim())
            If Not m.Success OrElse (Not m.Groups(1).Success AndAlso Not m.Groups(2).Success) Then Throw Fail()
            Dim row = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0), column = 0
            For Each letter In m.Groups(1).Value.ToUpperInvariant()
                column = column * 26 + AscW(letter) - AscW("A"c) + 1
            Next
            If row > MaxRow OrElse column > MaxColumn OrElse (m.Groups(2).Success AndAlso row = 0) Then Throw Fail()
            Return {row, column}
        End Function

        ''' <summary>Rewrites the R1C1 references in text as A1 ones; R[n]/C[n] and bare R/C count from the given row and column.</summary>
        Friend Function ToA1(text As String, row As Integer, column As Integer) As String
            Return R1C1.Replace(text, Function(m) A1Part(m.Groups(2).Value, column, True) & A1Part(m.Groups(1).Value, row, False))
        End Function

        Private Function A1Part(spec As String, origin As Integer, isColumn As Boolean) As String
            Dim absolute = spec <> "" AndAlso Not spec.StartsWith("[")
            Dim n = If(absolute, CInt(spec), origin + If(spec = "", 0, CInt(spec.Trim("["c, "]"c))))
            If n < 1 OrElse n > If(isColumn, MaxColumn, MaxRow) Then Throw Fail()
            Return If(absolute, "$", "") & If(isColumn, ColumnName(n), CStr(n))
        End Function
    End Module
End Namespace
