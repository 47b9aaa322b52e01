Namespace My.Resources
    ''' <summary>
    ''' The ribbon's button images.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DownloaderXLPackage2010.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Reg() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Reg"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewVersion() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewVersion"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ico859() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ico859"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property help() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("help"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
