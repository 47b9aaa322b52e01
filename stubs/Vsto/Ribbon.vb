' Stand-in for the VSTO ribbon runtime (Microsoft.Office.Tools.Ribbon): plain objects the ribbon
' designer code fills, which a host enumerates and whose events it raises through Perform* methods.
Namespace Microsoft.Office.Tools.Ribbon

    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As RibbonUIEventArgs)
    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Enum RibbonControlIdType
        Custom
        Office
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType = RibbonControlIdType.Custom
    End Class

    Public MustInherit Class RibbonComponent
        Public Property Name As String
        Public Property Label As String
        Public Property Tag As Object
        Public Property Visible As Boolean = True

        ''' <summary>
        ''' Empty in this stub, so suspending, resuming or performing layout changes nothing. In
        ''' VSTO these calls pause and resume the component's layout logic.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As IList(Of RibbonGroup) = New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As IList(Of RibbonControl) = New List(Of RibbonControl)
    End Class

    Public Class RibbonMenu
        Inherits RibbonControl
        Public ReadOnly Property Items As IList(Of RibbonControl) = New List(Of RibbonControl)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Property Image As System.Drawing.Image
        Public Property ShowImage As Boolean
        Public Event Click As RibbonControlEventHandler

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonDropDownItem
        Inherits RibbonComponent
    End Class

    Public Class RibbonDropDown
        Inherits RibbonControl
        Private _selectedItemIndex As Integer
        Public ReadOnly Property Items As IList(Of RibbonDropDownItem) = New List(Of RibbonDropDownItem)
        Public Event SelectionChanged As RibbonControlEventHandler

        Public Property SelectedItemIndex As Integer
            Get
                Return _selectedItemIndex
            End Get
            Set(value As Integer)
                If value < 0 OrElse value >= Items.Count Then Throw New ArgumentOutOfRangeException(NameOf(SelectedItemIndex))
                _selectedItemIndex = value
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RibbonDropDownItem
            Get
                Return If(_selectedItemIndex < Items.Count, Items(_selectedItemIndex), Nothing)
            End Get
        End Property

        Public Sub PerformSelectionChanged()
            RaiseEvent SelectionChanged(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function

        Public Function CreateRibbonDropDown() As RibbonDropDown
            Return New RibbonDropDown
        End Function

        Public Function CreateRibbonDropDownItem() As RibbonDropDownItem
            Return New RibbonDropDownItem
        End Function

        Public Function CreateRibbonMenu() As RibbonMenu
            Return New RibbonMenu
        End Function
    End Class

    Public Class RibbonBase
        Inherits System.ComponentModel.Component
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As IList(Of RibbonTab) = New List(Of RibbonTab)
        Public Event Load As RibbonUIEventHandler

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        ''' <summary>
        ''' Also empty here, unlike VSTO, where these calls pause and resume the ribbon's layout
        ''' logic.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
    End Class

    Public MustInherit Class RibbonCollectionBase
        Private ReadOnly _factory As RibbonFactory

        Protected Sub New(factory As RibbonFactory)
            _factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return _factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

End Namespace
