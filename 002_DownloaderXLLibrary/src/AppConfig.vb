Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The library's settings under the names its forms use; both give the one shared instance.
    ''' </summary>
    Friend NotInheritable Class AppConfig
        Public Shared ReadOnly Property MySettingsXLFactory As My.MySettings
            Get
                Return My.MySettings.Default
            End Get
        End Property

        Public Shared Function hf() As My.MySettings
            Return MySettingsXLFactory
        End Function
    End Class
End Namespace
