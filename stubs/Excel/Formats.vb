' Stand-in for Excel's interop library (Microsoft.Office.Interop.Excel): cell formats and conditional formats
' (data bars, colour scales, rules), plain objects that keep what is set; nothing is drawn.

Namespace Microsoft.Office.Interop.Excel
    ''' <summary>
    ''' Every property starts as Nothing, where Excel reads a cell's actual font, such as its name
    ''' and size, and gives Null only where a range mixes values.
    ''' </summary>
    Public Class FontClass
        Implements Font
        Public Property Background As Object Implements Font.Background
        Public Property Bold As Object Implements Font.Bold
        Public Property Color As Object Implements Font.Color
        Public Property ColorIndex As Object Implements Font.ColorIndex
        Public Property FontStyle As Object Implements Font.FontStyle
        Public Property Italic As Object Implements Font.Italic
        Public Property Name As Object Implements Font.Name
        Public Property OutlineFont As Object Implements Font.OutlineFont
        Public Property Shadow As Object Implements Font.Shadow
        Public Property Size As Object Implements Font.Size
        Public Property Strikethrough As Object Implements Font.Strikethrough
        Public Property Subscript As Object Implements Font.Subscript
        Public Property Superscript As Object Implements Font.Superscript
        Public Property TintAndShade As Object Implements Font.TintAndShade
        Public Property Underline As Object Implements Font.Underline
    End Class

    Public Class BorderClass
        Implements Border
        Public Property LineStyle As Object Implements Border.LineStyle
        Public Property Weight As Object Implements Border.Weight
        Public Property ColorIndex As Object Implements Border.ColorIndex
    End Class

    Public Class BordersClass
        Implements Borders
        Private ReadOnly _items As New Dictionary(Of XlBordersIndex, BorderClass)

        Default Public ReadOnly Property _Default(Index As XlBordersIndex) As Border Implements Borders._Default
            Get
                If Not _items.ContainsKey(Index) Then _items(Index) = New BorderClass()
                Return _items(Index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Values start as Nothing, where Excel reads an unfilled cell's ColorIndex as xlNone (-4142).
    ''' </summary>
    Public Class InteriorClass
        Implements Interior
        Public Property Pattern As Object Implements Interior.Pattern
        Public Property TintAndShade As Object Implements Interior.TintAndShade
        Public Property PatternTintAndShade As Object Implements Interior.PatternTintAndShade
        Public Property ColorIndex As Object Implements Interior.ColorIndex
    End Class

    Public Class FormatConditionsClass
        Implements FormatConditions
        Private ReadOnly _items As New List(Of Object)

        Public ReadOnly Property Count As Integer Implements FormatConditions.Count
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>The rule at a 1-based position, in priority order.</summary>
        Default Public ReadOnly Property _Default(Index As Object) As Object Implements FormatConditions._Default
            Get
                If Not IsNumeric(Index) OrElse CInt(Index) < 1 OrElse CInt(Index) > _items.Count Then Throw Ref.Fail()
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        Public Sub Delete() Implements FormatConditions.Delete
            _items.Clear()
        End Sub

        Public Function AddDatabar() As Object Implements FormatConditions.AddDatabar
            Return Added(New Databar(_items))
        End Function

        ''' <summary>
        ''' Any count is taken, 0 or 5 included, and gives that many criteria; Excel accepts only 2
        ''' or 3.
        ''' </summary>
        Public Function AddColorScale(ColorScaleType As Integer) As Object Implements FormatConditions.AddColorScale
            Return Added(New ColorScale(_items, ColorScaleType))
        End Function

        ''' <summary>
        ''' Excel's Add also takes Formula2 and further arguments for between-type and text rules;
        ''' only one formula is kept here.
        ''' </summary>
        Public Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing) As Object Implements FormatConditions.Add
            Return Added(New FormatCondition With {.Type = Type, .Operator = [Operator], .Formula1 = Formula1})
        End Function

        Private Function Added(rule As Object) As Object
            _items.Add(rule)
            Return rule
        End Function
    End Class

    Public Class FormatCondition
        Public Property Type As Object
        Public Property [Operator] As Object
        Public Property Formula1 As Object
        Public ReadOnly Property Font As New FontClass()
    End Class

    Public Class Databar
        Private ReadOnly _rules As List(Of Object)
        Public Property ShowValue As Object = True
        Public Property BarFillType As Object
        Public Property Direction As Object
        Public Property AxisPosition As Object
        Public ReadOnly Property MinPoint As New ConditionValue()
        Public ReadOnly Property MaxPoint As New ConditionValue()
        Public ReadOnly Property BarColor As New FormatColor()
        Public ReadOnly Property AxisColor As New FormatColor()
        Public ReadOnly Property BarBorder As New DataBarBorder()
        Public ReadOnly Property NegativeBarFormat As New NegativeBarFormat()

        Friend Sub New(rules As List(Of Object))
            _rules = rules
        End Sub

        ''' <summary>Moves this rule to the front of its range's rules.</summary>
        Public Sub SetFirstPriority()
            _rules.Remove(Me)
            _rules.Insert(0, Me)
        End Sub
    End Class

    Public Class ConditionValue
        Public Property Type As Object
        Public Property Value As Object

        Public Sub Modify(newtype As XlConditionValueTypes, Optional newvalue As Object = Nothing)
            Type = newtype
            Value = newvalue
        End Sub
    End Class

    Public Class FormatColor
        Public Property Color As Object
        Public Property TintAndShade As Object
    End Class

    Public Class NegativeBarFormat
        Public Property ColorType As Object
        Public Property BorderColorType As Object
        Public ReadOnly Property Color As New FormatColor()
        Public ReadOnly Property BorderColor As New FormatColor()
    End Class

    Public Class DataBarBorder
        Public Property Type As Object
        Public ReadOnly Property Color As New FormatColor()
    End Class

    Public Class ColorScale
        Private ReadOnly _rules As List(Of Object)
        Public ReadOnly Property ColorScaleCriteria As ColorScaleCriteria

        Friend Sub New(rules As List(Of Object), points As Integer)
            _rules = rules
            ColorScaleCriteria = New ColorScaleCriteria(points)
        End Sub

        Public Sub SetFirstPriority()
            _rules.Remove(Me)
            _rules.Insert(0, Me)
        End Sub
    End Class

    Public Class ColorScaleCriteria
        Private ReadOnly _items As New List(Of ColorScaleCriterion)

        Friend Sub New(points As Integer)
            For i = 1 To points
                _items.Add(New ColorScaleCriterion())
            Next
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As ColorScaleCriterion
            Get
                If Not IsNumeric(Index) OrElse CInt(Index) < 1 OrElse CInt(Index) > _items.Count Then Throw Ref.Fail()
                Return _items(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class ColorScaleCriterion
        Public Property Type As Object
        Public Property Value As Object
        Public ReadOnly Property FormatColor As New FormatColor()
    End Class
End Namespace
