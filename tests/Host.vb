Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Win32

''' <summary>
''' Starts the add-in the way the program does, through the Excel host, in the chosen edition and
''' with fresh settings, and clicks the ribbon's buttons by name.
''' </summary>
Public Class Host
    Implements IDisposable

    Public ReadOnly Window As ExcelHost.HostWindow

    Public Sub New(free As Boolean)
        ' Written under the very name the ribbon opens: Mono keeps "...\" and "..." apart.
        Registry.CurrentUser.CreateSubKey("Software\BRAREREL\DownloaderXLPro\").SetValue("FreeProgram", If(free, "1", "0"))
        DownloaderXLLibrary.My.MySettings.Default.Reset()
        DownloaderXLLibrary.DownloaderXLManager.FreeProgram = False
        Window = New ExcelHost.HostWindow()
    End Sub

    Public ReadOnly Property Excel As Microsoft.Office.Interop.Excel.ApplicationClass
        Get
            Return Window.Excel
        End Get
    End Property

    Public Function Control(name As String) As RibbonComponent
        Dim groups = Window.Ribbon.Tabs.SelectMany(Function(t) t.Groups)
        Return groups.Cast(Of RibbonComponent)().Concat(groups.SelectMany(Function(g) All(g.Items))).Single(Function(c) c.Name = name)
    End Function

    Private Shared Function All(items As IEnumerable(Of RibbonControl)) As IEnumerable(Of RibbonControl)
        Return items.SelectMany(Function(c) If(TypeOf c Is RibbonMenu, All(DirectCast(c, RibbonMenu).Items), {c}))
    End Function

    Public Sub Click(name As String)
        DirectCast(Control(name), RibbonButton).PerformClick()
    End Sub

    ''' <summary>The modeless windows the add-in left open.</summary>
    Public Shared Function OpenWindows() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is ExcelHost.HostWindow).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In OpenWindows()
            f.Close()
        Next
        Window.Dispose()
    End Sub
End Class
