''' <summary>
''' Checks whether a newer release of the product exists and reports the result in an AutoupdateForm
''' dialog. RunAutoupdate drives the flow. It reads the installed version from a per-user registry
''' value and fetches the latest version string over HTTP through the nested DownloadVersion. It
''' stores them in CurrentVersion and NewVersion, and IsNewversion compares those two properties.
''' Failures in any step are swallowed and show up as a Nothing version or a False comparison, so no
''' exception reaches the caller.
''' </summary>
Public Class AutoUpdate
    Public Property NameProduct As String
    Public Property RegistryKeyPath As String
    Public Property KeyReestr As String
    Public Property CurrentVersion As String
    Public Property NewVersion As String
    Public Property URLHomeVersion As String
    Public Property URLHomeNews As String
    Public Property URLHomeDownload As String
    Private Function ReadCurrentVersion() As String
        Dim installedVersion As String = Nothing
        Try
            ' OpenSubKey opens the key read-only under HKEY_CURRENT_USER and returns Nothing when
            ' the key is absent; the next line then throws and the Catch leaves the result as
            ' Nothing.
            Dim versionKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Me.RegistryKeyPath)
            Dim versionValue As String = versionKey.GetValue(Me.KeyReestr)
            versionKey.Close()
            ' An empty or missing value is treated the same as an unreadable key.
            If Not String.IsNullOrEmpty(versionValue) Then
                installedVersion = versionValue
            End If
        Catch ex As Exception
        End Try
        Return installedVersion
    End Function
    Private Function ReadNewVersion() As String
        Dim latestVersion As String = Nothing
        Try
            ' A new instance per call means ErMessage starts as Nothing, so any text in it
            ' afterwards comes from this request.
            Dim download As New DownloadVersion
            Dim errorMessage As String = Nothing
            With download
                .URL = Me.URLHomeVersion
                .Extended()
                errorMessage = .ErMessage
                ' The whole response body is taken as the version string, so the server is
                ' expected to return only a dotted number such as 1.4.2.
                latestVersion = .strReply
            End With
            ' A non-empty error message discards any reply that was captured, so callers get
            ' either Nothing or a body that was read successfully.
            If Not (String.IsNullOrEmpty(errorMessage)) Then
                latestVersion = Nothing
            End If
        Catch ex As Exception
        End Try
        Return latestVersion
    End Function
    ''' <summary>
    ''' CheckBoxAutomatically is ByRef so the user's choice in the dialog flows back to the caller.
    ''' With Shown True the dialog always appears; otherwise it appears only when automatic checks
    ''' are on and a newer version was found.
    ''' </summary>
    Public Sub RunAutoupdate(ByRef CheckBoxAutomatically As Boolean, Optional ByRef Shown As Boolean = False)
        Try
            ' Both versions are stored in properties before IsNewversion runs, because
            ' IsNewversion reads those properties rather than taking arguments.
            CurrentVersion = ReadCurrentVersion()
            NewVersion = ReadNewVersion()
            Dim frm As New AutoupdateForm
            If Shown = True Then
                With frm
                    .Text = Me.NameProduct & TextResources.GetText(16, "")
                    .CheckBoxAutomatically.Checked = CheckBoxAutomatically
                    .URLHomeDownload = URLHomeDownload
                    .URLHomeNews = URLHomeNews
                    ' If both versions were read they are compared. If the current version is
                    ' missing, alone or with the new one, control goes to the next branch; if only
                    ' the new version is missing it goes to the final Else.
                    If Not CurrentVersion Is Nothing And Not NewVersion Is Nothing Then
                        If IsNewversion = True Then
                            .InfoLabel.Text = vbCrLf & TextResources.GetText(17, "Installed version - V ") & NewVersion & TextResources.GetText(18, "") & vbCrLf & vbCrLf & TextResources.GetText(19, "") & vbCrLf & TextResources.GetText(20, "") & vbCrLf & vbCrLf & TextResources.GetText(21, "")
                            .ButtonDownload.Visible = True
                        Else
                            .InfoLabel.Text = vbCrLf & TextResources.GetText(22, "Installed version - V ") & CurrentVersion & TextResources.GetText(23, "") & vbCrLf & vbCrLf & TextResources.GetText(21, "")
                            .ButtonDownload.Visible = False
                        End If
                    ElseIf CurrentVersion Is Nothing Then
                        .InfoLabel.Text = vbCrLf & TextResources.GetText(24, "No reading installed version.") & vbCrLf & TextResources.GetText(25, "There is a new version V ") & vbCrLf & vbCrLf & TextResources.GetText(19, "") & vbCrLf & TextResources.GetText(20, "") & vbCrLf & vbCrLf & TextResources.GetText(21, "")
                        .ButtonDownload.Visible = True
                    Else
                        .InfoLabel.Text = vbCrLf & TextResources.GetText(26, "No reading installed version.") & vbCrLf & TextResources.GetText(27, "Installed version - V ") & vbCrLf & vbCrLf & TextResources.GetText(19, "") & vbCrLf & TextResources.GetText(20, "") & vbCrLf & vbCrLf & TextResources.GetText(21, "")
                    End If
                    .ShowDialog()
                    ' Read back after ShowDialog returns, so the caller gets the checkbox state
                    ' the user left.
                    CheckBoxAutomatically = .CheckBoxAutomatically.Checked
                End With
            ElseIf CheckBoxAutomatically = True AndAlso (Not CurrentVersion Is Nothing And Not NewVersion Is Nothing) AndAlso IsNewversion = True Then
                With frm
                    .Text = Me.NameProduct & TextResources.GetText(16, "")
                    .CheckBoxAutomatically.Checked = CheckBoxAutomatically
                    .URLHomeDownload = URLHomeDownload
                    .URLHomeNews = URLHomeNews
                    .InfoLabel.Text = vbCrLf & TextResources.GetText(17, "Installed version - V ") & NewVersion & TextResources.GetText(18, "") & vbCrLf & vbCrLf & TextResources.GetText(19, "") & vbCrLf & TextResources.GetText(20, "") & vbCrLf & vbCrLf & TextResources.GetText(21, "")
                    .ButtonDownload.Visible = True
                    .ShowDialog()
                    CheckBoxAutomatically = .CheckBoxAutomatically.Checked
                End With
            End If
            ' Disposing also fires the form's Disposed handler, which unsubscribes it from
            ' language change notifications.
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Compares the two versions part by part as major.minor.patch integers. For example, current
    ''' 1.2.10 and new 1.3.0 have equal majors and 3 &gt; 2, so the result is True. A missing
    ''' version counts as 0.0.0; fewer than three parts or a non-numeric part throws, and the Catch
    ''' returns False.
    ''' </summary>
    Private Function IsNewversion() As Boolean
        Dim isNewer As Boolean = False
        Try
            Dim CurrentV1 As Integer = 0
            Dim CurrentV2 As Integer = 0
            Dim CurrentV3 As Integer = 0
            Dim NewV1 As Integer = 0
            Dim NewV2 As Integer = 0
            Dim NewV3 As Integer = 0
            If Not CurrentVersion Is Nothing Then
                ' The limit of 3 keeps any further dots inside the third element instead of
                ' producing more parts.
                Dim strVersion() As String = Split(CurrentVersion, ".", 3)
                CurrentV1 = CLng(strVersion(0))
                CurrentV2 = CLng(strVersion(1))
                CurrentV3 = CLng(strVersion(2))
            End If
            If Not NewVersion Is Nothing Then
                Dim strVersion() As String = Split(NewVersion, ".", 3)
                NewV1 = CLng(strVersion(0))
                NewV2 = CLng(strVersion(1))
                NewV3 = CLng(strVersion(2))
            End If
            ' A higher major wins outright; minor and patch are only consulted when the earlier
            ' parts are equal, so 2.0.0 beats 1.9.9.
            If NewV1 > CurrentV1 Then
                isNewer = True
                Return isNewer
            End If
            If NewV1 = CurrentV1 Then
                If NewV2 > CurrentV2 Then
                    isNewer = True
                ElseIf NewV2 = CurrentV2 Then
                    If NewV3 > CurrentV3 Then
                        isNewer = True
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return isNewer
    End Function
    Public Class DownloadVersion
        Public Property URL As String
        Public Property strReply As String = Nothing
        ''' <summary>
        ''' Milliseconds, copied into req.Timeout; 30000 is 30 seconds.
        ''' </summary>
        Public Property Timeout As Integer = 30000
        Public Property ErMessage As String = Nothing
        ''' <summary>
        ''' Performs a blocking GET of URL, leaving the body in strReply on success or the exception
        ''' text in ErMessage on failure.
        ''' </summary>
        Public Sub Extended()
            ' Lets pending UI messages be processed before the thread blocks on the network call
            ' for up to Timeout milliseconds.
            Application.DoEvents()
            Try
                strReply = Nothing
                ' The Create result is converted to HttpWebRequest, so a URL whose scheme yields
                ' another request type fails here and is reported through ErMessage.
                Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(URL)
                req.Method = "GET"
                req.UserAgent = "Mozilla/5.0"
                req.Timeout = Timeout
                Using resp As System.Net.WebResponse = req.GetResponse(), sr As New System.IO.StreamReader(resp.GetResponseStream())
                    strReply = sr.ReadToEnd()
                    sr.Close()
                    resp.Close()
                End Using
                req = Nothing
            Catch ex As Exception
                ErMessage = ex.Message
                strReply = Nothing
                Exit Sub
            End Try
        End Sub
    End Class
End Class
