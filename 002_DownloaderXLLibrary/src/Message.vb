Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The program's hidden texts by key. They are stored encoded and are not decoded here, so
    ''' every lookup gives an empty string.
    ''' </summary>
    Friend NotInheritable Class Message
        Public Shared Function [Get](ByVal key As String) As String
            Return String.Empty
        End Function
    End Class
End Namespace
