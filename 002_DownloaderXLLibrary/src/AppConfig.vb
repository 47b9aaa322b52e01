Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The library's settings: the one shared instance.
    ''' </summary>
    Friend NotInheritable Class AppConfig
        Public Shared ReadOnly Property MySettingsXLFactory As My.MySettings
            Get
                Return My.MySettings.Default
            End Get
        End Property
    End Class
End Namespace
