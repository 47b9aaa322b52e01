Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The program's hidden texts by number. They are stored encoded and are not decoded here, so
    ''' every lookup gives an empty string.
    ''' </summary>
    Friend NotInheritable Class StringTable
        Public Shared Function GetString(ByVal id As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
