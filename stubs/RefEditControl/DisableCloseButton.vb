' Stand-in for the vendor's DisableCloseButton helper (RefEditControl): takes the close box off a
' form's title bar.
Namespace RefEditControl
    Public NotInheritable Class DisableCloseButton
        Public Shared Sub Disable(form As Form)
            form.ControlBox = False
        End Sub
    End Class
End Namespace
