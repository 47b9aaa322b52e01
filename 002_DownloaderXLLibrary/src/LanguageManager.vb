Namespace DownloaderXLLibrary
    Public NotInheritable Class LanguageManager
        ''' <summary>
        ''' Switches the interface language and tells the open windows, which re-read their
        ''' captions. Nothing (no language folder) leaves the language as it is.
        ''' </summary>
        Public Shared Sub ChangeInterfaceLangugae(ByVal culture As Globalization.CultureInfo)
            If culture Is Nothing Then Exit Sub
            Threading.Thread.CurrentThread.CurrentUICulture = culture
            MlRuntime.MlRuntime.RaiseLanguageChanged()
        End Sub
    End Class
End Namespace
