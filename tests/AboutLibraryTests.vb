Imports System.Net
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Both tests show real modal windows, which Dialogs answers by scanning the process-wide
''' Application.OpenForms, and RunCheck writes a shared HKCU key; tests running side by side would
''' see each other's windows and key, which is why the assembly turns parallelisation off.
''' </summary>
Public Class AboutLibraryTests
    <Fact>
    Public Sub AboutShowsTheGivenAssemblysTitleAndVersion()
        ' AssemblyInfo reads the title and version attributes of the AboutLibrary assembly, which
        ' are the values the form is expected to show from AssemblyInfoProgect.
        Dim info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(AboutLibrary.AutoUpdate).Assembly)
        Dim shown As String = Nothing
        ' The check gathers the texts of every modal window Dialogs sees, keeping the last one. If
        ' the form never opens modally, shown stays Nothing and both Contains assertions fail.
        Using d As New Dialogs(Sub(f) shown = Dialogs.AllText(f))
            Dim about As New AboutLibrary.AboutForm With {.AssemblyInfoProgect = info}
            about.ShowDialog()
        End Using
        Assert.Contains(info.Title, shown)
        Assert.Contains(info.Version.ToString(), shown)
    End Sub

    ''' <summary>Runs the check against an installed version in HKCU and a latest version served on 127.0.0.1.</summary>
    Private Function RunCheck(installed As String, latest As String) As (Download As Boolean, Info As String)
        ' The installed version goes under the value name later passed as KeyReestr at this same
        ' key path, so these names must match the properties set on the check below.
        Const keyPath As String = "Software\DownloaderXLTests\Update"
        Registry.CurrentUser.CreateSubKey(keyPath).SetValue("CheckDate", installed)
        ' Next's upper bound is exclusive, so the port is 20000 to 39999. If another process
        ' already holds the prefix, listener.Start throws.
        Dim port As Integer = New Random().Next(20000, 40000)
        Using listener As New HttpListener
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            ' Only one request is answered. Whatever path is asked for, the body is the bare
            ' latest-version string, for example "1.5.0".
            listener.BeginGetContext(Sub(ar)
                                         Dim ctx = listener.EndGetContext(ar)
                                         Dim body = Text.Encoding.UTF8.GetBytes(latest)
                                         ctx.Response.OutputStream.Write(body, 0, body.Length)
                                         ctx.Response.Close()
                                     End Sub, Nothing)
            Dim check As New AboutLibrary.AutoUpdate With {.URLHomeVersion = "http://127.0.0.1:" & port & "/ver.txt",
                .NameProduct = "DownloaderXLTests", .RegistryKeyPath = keyPath, .KeyReestr = "CheckDate"}
            Dim seen As (Download As Boolean, Info As String)
            ' Records whether the window's download button is visible and what its info label
            ' says; Assert.Single below then requires that the check opened exactly one modal
            ' window.
            Using d As New Dialogs(Sub(f) seen = (f.Controls("ButtonDownload").Visible, f.Controls("lblInfo").Text))
                check.RunAutoupdate(True, True)
                Assert.Single(d.Seen)
            End Using
            Return seen
        End Using
    End Function

    <Fact>
    Public Sub UpdateCheckOffersTheDownloadOnlyForANewerVersion()
        ' The served "1.5.0" is newer than the installed "1.4.9", so the download is offered. With
        ' equal versions the button stays hidden, yet the info label still names 1.4.9.
        Dim newer = RunCheck("1.4.9", "1.5.0")
        Assert.True(newer.Download)
        Assert.Contains("1.5.0", newer.Info)
        Dim same = RunCheck("1.4.9", "1.4.9")
        Assert.False(same.Download)
        Assert.Contains("1.4.9", same.Info)
    End Sub
End Class
