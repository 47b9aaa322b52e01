''' <summary>
''' Dialog that AutoUpdate fills with version information; its Download and News buttons open the
''' URLs AutoUpdate assigns. It subscribes to MlRuntime.LanguageChanged in the constructor and
''' unsubscribes when disposed, so captions are refreshed only while it lives.
''' </summary>
Public Class AutoupdateForm

    Public Property URLHomeNews As String
    Public Property URLHomeDownload As String

    ''' <summary>
    ''' Re-reads every caption from TextResources; this also resets InfoLabel to a generic text,
    ''' replacing any message AutoUpdate wrote there.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = TextResources.GetText(8, "AutoupdateForm")
        Me.ButtonCancel.Text = TextResources.GetText(11, "")
        Me.ButtonDownload.Text = TextResources.GetText(10, "")
        Me.ButtonNews.Text = TextResources.GetText(14, "")
        Me.CheckBoxAutomatically.Text = TextResources.GetText(12, "")
        Me.InfoLabel.Text = TextResources.GetText(9, "")
        Me.NoneLabel.Text = TextResources.GetText(13, "")
    End Sub
    Private Sub AutoupdateForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub
    Public Sub New()
        InitializeComponent()
        ' The shared event holds a reference to this form until the Disposed handler removes it.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
    Private Sub ButtonDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDownload.Click
        System.Diagnostics.Process.Start(URLHomeDownload)
    End Sub
    Private Sub ButtonNews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNews.Click
        System.Diagnostics.Process.Start(URLHomeNews)
    End Sub

End Class
