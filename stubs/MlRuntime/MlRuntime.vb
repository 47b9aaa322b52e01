' Stand-in for the vendor's localisation runtime (MlRuntime): only the language-changed
' notification that the forms attach to, and a way to raise it.
Namespace MlRuntime
    Public Class MlRuntime
        Public Shared Event LanguageChanged()

        Public Shared Sub RaiseLanguageChanged()
            RaiseEvent LanguageChanged()
        End Sub
    End Class
End Namespace
