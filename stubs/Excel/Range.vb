' Stand-in for Excel's interop library (Microsoft.Office.Interop.Excel): a block of cells on a worksheet, reading and
' writing the sheet's values and formulas; its formats are plain objects that keep what is set.
Imports System.Globalization

Namespace Microsoft.Office.Interop.Excel
    ''' <summary>
    ''' Models a rectangular block of one worksheet by its corner rows and columns, plus a mode that
    ''' decides whether Count and one-argument indexing step through cells, rows or columns. Every
    ''' sub-range it returns comes from the sheet's GetRange. Values are read and written through
    ''' the sheet. Fonts, fills, borders and the other formats are held on this range object itself.
    ''' </summary>
    Public Class RangeClass
        Implements Range
        Friend ReadOnly Sheet As WorksheetClass
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly _mode As Integer
        Private _font As New FontClass()
        Private _interior As New InteriorClass()
        Private _borders As New BordersClass()
        Private _formatConditions As New FormatConditionsClass()

        ''' <summary>mode: 0 = the cells, 1 = its rows, 2 = its columns (what Count and one index count).</summary>
        Friend Sub New(sheet As WorksheetClass, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, mode As Integer)
            Me.Sheet = sheet
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
            _mode = mode
        End Sub

        ''' <summary>The cell at (row, column) counted from this range's top-left; one index counts cells (or rows, or columns) in turn.</summary>
        Default Public ReadOnly Property _Default(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object Implements Range._Default
            Get
                Dim i = CInt(RowIndex) - 1
                If Not Ref.IsMissing(ColumnIndex) Then Return Sheet.GetRange(R1 + i, C1 + CInt(ColumnIndex) - 1, R1 + i, C1 + CInt(ColumnIndex) - 1)
                If _mode = 1 Then Return Sheet.GetRange(R1 + i, C1, R1 + i, C2)
                If _mode = 2 Then Return Sheet.GetRange(R1, C1 + i, R2, C1 + i)
                Dim width = C2 - C1 + 1
                Return Sheet.GetRange(R1 + i \ width, C1 + i Mod width, R1 + i \ width, C1 + i Mod width)
            End Get
        End Property

        Public ReadOnly Property Cells As Range Implements Range.Cells
            Get
                Return Sheet.GetRange(R1, C1, R2, C2)
            End Get
        End Property

        Public ReadOnly Property Rows As Range Implements Range.Rows
            Get
                Return Sheet.GetRange(R1, C1, R2, C2, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range Implements Range.Columns
            Get
                Return Sheet.GetRange(R1, C1, R2, C2, 2)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range Implements Range.EntireColumn
            Get
                Return Sheet.GetRange(1, C1, Ref.MaxRow, C2, 2)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements Range.Count
            Get
                Return If(_mode = 1, R2 - R1 + 1, If(_mode = 2, C2 - C1 + 1, CInt((R2 - R1 + 1L) * (C2 - C1 + 1L))))
            End Get
        End Property

        Public ReadOnly Property Row As Integer Implements Range.Row
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer Implements Range.Column
            Get
                Return C1
            End Get
        End Property

        ''' <summary>"$A$1" or "$A$1:$C$5" (whole columns "$A:$C", whole rows "$1:$3"); RowAbsolute/ColumnAbsolute False drop the "$".</summary>
        Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing,
                                         Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing,
                                         Optional RelativeTo As Object = Nothing) As String Implements Range.Address
            Get
                ' ReferenceStyle, External and RelativeTo are ignored, so the text is always in A1
                ' style with no workbook or sheet name. Excel instead gives R1C1 text for xlR1C1
                ' and a qualified reference when External is True.
                Dim r = If(Ref.IsMissing(RowAbsolute) OrElse CBool(RowAbsolute), "$", ""), c = If(Ref.IsMissing(ColumnAbsolute) OrElse CBool(ColumnAbsolute), "$", "")
                If C1 = 1 AndAlso C2 = Ref.MaxColumn Then Return r & R1 & ":" & r & R2
                If R1 = 1 AndAlso R2 = Ref.MaxRow Then Return c & Ref.ColumnName(C1) & ":" & c & Ref.ColumnName(C2)
                Dim first = c & Ref.ColumnName(C1) & r & R1
                Return If(R1 = R2 AndAlso C1 = C2, first, first & ":" & c & Ref.ColumnName(C2) & r & R2)
            End Get
        End Property

        ''' <summary>One cell's value; for several cells a 1-based 2-D array. Setting a 2-D array fills the block cell by cell, anything else goes into every cell.</summary>
        Public Property Value As Object Implements Range.Value
            Get
                Return Read(Function(rw, cl) Sheet.GetValue(rw, cl))
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        ''' <summary>Stored as text; "=..." is kept as given and is not calculated.</summary>
        Public Property Formula As Object Implements Range.Formula
            Get
                Return Read(Function(rw, cl) Convert.ToString(Sheet.GetValue(rw, cl), CultureInfo.CurrentCulture))
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        ''' <summary>Down from the top-left cell: the last filled cell of its block, else the next filled cell below, else the last row.</summary>
        Public ReadOnly Property [End](Direction As XlDirection) As Range Implements Range.[End]
            Get
                ' Only xlDown is handled here and any other direction throws, unlike Excel, which
                ' also moves up, left and right.
                If Direction <> XlDirection.xlDown Then Throw Ref.Fail()
                Dim r = R1, last = Sheet.Filled().Where(Function(p) p(1) = C1).Select(Function(p) p(0)).DefaultIfEmpty(0).Max()
                If Sheet.GetValue(r, C1) IsNot Nothing AndAlso Sheet.GetValue(r + 1, C1) IsNot Nothing Then
                    Do While Sheet.GetValue(r + 1, C1) IsNot Nothing
                        r += 1
                    Loop
                Else
                    Do
                        r += 1
                    Loop Until r > last OrElse Sheet.GetValue(r, C1) IsNot Nothing
                    If r > last Then r = Ref.MaxRow
                End If
                Return Sheet.GetRange(r, C1, r, C1)
            End Get
        End Property

        Public ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range Implements Range.Resize
            Get
                Dim rows = If(Ref.IsMissing(RowSize), R2 - R1 + 1, CInt(RowSize)), columns = If(Ref.IsMissing(ColumnSize), C2 - C1 + 1, CInt(ColumnSize))
                Return Sheet.GetRange(R1, C1, R1 + rows - 1, C1 + columns - 1)
            End Get
        End Property

        Public ReadOnly Property Font As Font Implements Range.Font
            Get
                Return _font
            End Get
        End Property

        Public ReadOnly Property Interior As Interior Implements Range.Interior
            Get
                Return _interior
            End Get
        End Property

        Public ReadOnly Property Borders As Borders Implements Range.Borders
            Get
                Return _borders
            End Get
        End Property

        Public ReadOnly Property FormatConditions As FormatConditions Implements Range.FormatConditions
            Get
                Return _formatConditions
            End Get
        End Property

        Public Property NumberFormat As Object = "General" Implements Range.NumberFormat
        Public Property HorizontalAlignment As Object Implements Range.HorizontalAlignment
        Public Property VerticalAlignment As Object Implements Range.VerticalAlignment
        Public Property WrapText As Object Implements Range.WrapText
        Public Property Orientation As Object Implements Range.Orientation
        Public Property AddIndent As Object Implements Range.AddIndent
        Public Property IndentLevel As Object Implements Range.IndentLevel
        Public Property ShrinkToFit As Object Implements Range.ShrinkToFit
        Public Property MergeCells As Object Implements Range.MergeCells
        Public Property ReadingOrder As Integer Implements Range.ReadingOrder

        ''' <summary>In characters: the first column's width; setting it sets every column of the range.</summary>
        Public Property ColumnWidth As Object Implements Range.ColumnWidth
            Get
                ' This always gives the first column's width, unlike Excel, which gives Null when
                ' the range's columns differ in width.
                Return Sheet.ColumnWidth(C1)
            End Get
            Set(value As Object)
                For cl = C1 To C2
                    Sheet.ColumnWidth(cl) = CDbl(value)
                Next
            End Set
        End Property

        ''' <summary>In points, from 15-point rows and the column widths.</summary>
        Public ReadOnly Property Top As Object Implements Range.Top
            Get
                Return (R1 - 1) * 15.0
            End Get
        End Property

        Public ReadOnly Property Left As Object Implements Range.Left
            Get
                Return Points(1, C1 - 1)
            End Get
        End Property

        Public ReadOnly Property Width As Object Implements Range.Width
            Get
                Return Points(C1, C2)
            End Get
        End Property

        ''' <summary>Empties the cells and resets the formats of this range and of the ranges inside it.</summary>
        Public Function Clear() As Object Implements Range.Clear
            Sheet.Clear(Me)
            Return True
        End Function

        ''' <summary>Each column as wide as its longest text, counted in characters.</summary>
        Public Function AutoFit() As Object Implements Range.AutoFit
            For cl = C1 To C2
                Dim c = cl
                Sheet.ColumnWidth(cl) = Sheet.Filled().Where(Function(p) p(1) = c AndAlso Holds(p(0), c)).
                    Select(Function(p) Convert.ToString(Sheet.GetValue(p(0), c), CultureInfo.CurrentCulture).Length + 1.0).DefaultIfEmpty(8.43).Max()
            Next
            Return True
        End Function

        ''' <summary>
        ''' This does nothing, unlike Excel, which adds filter drop-downs to the range's header row.
        ''' </summary>
        Public Function AutoFilter() As Object Implements Range.AutoFilter
            Return True
        End Function

        ''' <summary>
        ''' This changes no selection, unlike Excel, which makes this range the selection.
        ''' </summary>
        Public Function [Select]() As Object Implements Range.[Select]
            Return True
        End Function

        Friend Function Holds(rw As Integer, cl As Integer) As Boolean
            Return rw >= R1 AndAlso rw <= R2 AndAlso cl >= C1 AndAlso cl <= C2
        End Function

        Friend Sub ResetFormats()
            _font = New FontClass() : _interior = New InteriorClass() : _borders = New BordersClass() : _formatConditions = New FormatConditionsClass()
            NumberFormat = "General" : HorizontalAlignment = Nothing : VerticalAlignment = Nothing : WrapText = Nothing : Orientation = Nothing
            AddIndent = Nothing : IndentLevel = Nothing : ShrinkToFit = Nothing : MergeCells = Nothing : ReadingOrder = 0
        End Sub

        ''' <summary>The cells' values, left to right, top to bottom.</summary>
        Friend Function CellValues() As List(Of Object)
            Dim values As New List(Of Object)
            For rw = R1 To R2
                For cl = C1 To C2
                    values.Add(Sheet.GetValue(rw, cl))
                Next
            Next
            Return values
        End Function

        Private Function Read(cell As Func(Of Integer, Integer, Object)) As Object
            If R1 = R2 AndAlso C1 = C2 Then Return cell(R1, C1)
            Dim block = Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1})
            For rw = R1 To R2
                For cl = C1 To C2
                    block.SetValue(cell(rw, cl), rw - R1 + 1, cl - C1 + 1)
                Next
            Next
            Return block
        End Function

        ''' <summary>A 2-D array fills the cells it covers from its first element; a 1-D array fills each row; anything else fills every cell.</summary>
        Private Sub Write(value As Object)
            Dim items = TryCast(value, Array)
            For rw = R1 To R2
                For cl = C1 To C2
                    If items Is Nothing Then
                        Sheet.SetValue(rw, cl, value)
                    ElseIf items.Rank = 1 Then
                        Dim i = items.GetLowerBound(0) + cl - C1
                        ' Cells past the end of a 1-D or 2-D array keep their old values here,
                        ' unlike Excel, which fills them with #N/A.
                        If i <= items.GetUpperBound(0) Then Sheet.SetValue(rw, cl, items.GetValue(i))
                    ElseIf items.Rank = 2 Then
                        Dim i = items.GetLowerBound(0) + rw - R1, j = items.GetLowerBound(1) + cl - C1
                        If i <= items.GetUpperBound(0) AndAlso j <= items.GetUpperBound(1) Then Sheet.SetValue(rw, cl, items.GetValue(i, j))
                    End If
                Next
            Next
        End Sub

        Private Function Points(firstColumn As Integer, lastColumn As Integer) As Double
            Dim total = 0.0
            For cl = firstColumn To lastColumn
                total += Sheet.ColumnWidth(cl) * 48 / 8.43
            Next
            Return total
        End Function
    End Class
End Namespace
