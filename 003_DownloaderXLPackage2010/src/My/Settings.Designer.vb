Namespace My
    ''' <summary>
    ''' The ribbon's own settings: the interface language and its position in the language list.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("en-US")>
        Public Property Language() As Global.System.Globalization.CultureInfo
            Get
                Return CType(Me("Language"), Global.System.Globalization.CultureInfo)
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                Me("Language") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property LanguageIndex() As Integer
            Get
                Return CType(Me("LanguageIndex"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("LanguageIndex") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.DownloaderXLPackage2010.My.MySettings
            Get
                Return Global.DownloaderXLPackage2010.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
