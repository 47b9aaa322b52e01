Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The library's texts by number, in the current UI language, from LocalizedResources; the
    ''' caller's default where a text is missing.
    ''' </summary>
    Public NotInheritable Class TextBuilder
        Public Shared Function GetText(ByVal id As Integer, ByVal defaultText As String) As String
            Dim text As String = LocalizedResources.ResourceManager.GetString(id.ToString(), Globalization.CultureInfo.CurrentUICulture)
            Return If(text, defaultText)
        End Function
    End Class
End Namespace
