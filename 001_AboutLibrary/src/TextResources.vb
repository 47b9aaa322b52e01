''' <summary>
''' The library's texts by number, in the current UI language, from its own resources; the
''' caller's default where a text is missing.
''' </summary>
Friend Module TextResources
    Friend Function GetText(ByVal id As Integer, ByVal defaultText As String) As String
        Dim text As String = Resources.ResourceManager.GetString(id.ToString(), Globalization.CultureInfo.CurrentUICulture)
        Return If(text, defaultText)
    End Function
End Module
