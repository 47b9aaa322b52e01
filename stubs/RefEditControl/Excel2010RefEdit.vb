' Stand-in for the vendor's range-address edit control (RefEditControl.Excel2010RefEdit): a plain
' text box holding a range address; the settings the forms make are kept as given.
Namespace RefEditControl
    Public Class Excel2010RefEdit
        Inherits UserControl
        Private ReadOnly _box As New TextBox With {.Dock = DockStyle.Fill}

        Public Event RefEditGotFocus(sender As TextBox)

        Public Sub New()
            Controls.Add(_box)
            Size = New Size(150, _box.PreferredHeight)
            AddHandler _box.GotFocus, Sub() RaiseEvent RefEditGotFocus(_box)
        End Sub

        Public Property AddressRangeAbsolute As Boolean
        Public Property Connection As Object
        Public Property ParentFormRefEdit As Form
        Public Property SheetAddRange As Boolean
        Public Property ShortFormRefEdit As Object
        Public Property ViewRangeAll As Boolean

        Public Property RefEditValue As String
            Get
                Return _box.Text
            End Get
            Set(value As String)
                _box.Text = value
            End Set
        End Property
    End Class
End Namespace
