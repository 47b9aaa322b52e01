Option Strict On
Option Explicit On

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module LocalizedResources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("LocalizedResources", GetType(LocalizedResources).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend ReadOnly Property RemoveIcon() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("RemoveIcon", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property ClearIcon() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("ClearIcon", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property MoveUpIcon() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("MoveUpIcon", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property item3() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("item3", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property item5() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("item5", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property item2() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("item2", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property BrowseIcon() As System.Drawing.Bitmap
        Get
            Return CType(ResourceManager.GetObject("BrowseIcon", resourceCulture), System.Drawing.Bitmap)
        End Get
    End Property
End Module
