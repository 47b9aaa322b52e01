''' <summary>
''' The About dialog: the title, version, copyright, company and description of the assembly
''' handed in as AssemblyInfoProgect.
''' </summary>
Public Class AboutForm
    Inherits Form

    ''' <summary>
    ''' Must be set before the form is shown, because the Load handler reads its members without
    ''' checking for Nothing.
    ''' </summary>
    Public Property AssemblyInfoProgect As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

    Friend WithEvents InfoLabel As New Label With {.Location = New Point(12, 12), .Size = New Size(360, 110)}
    Friend WithEvents ButtonOK As New Button With {.Location = New Point(262, 130), .Size = New Size(110, 25), .Text = "OK", .DialogResult = DialogResult.OK}

    Public Sub New()
        ClientSize = New Size(384, 167)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(InfoLabel)
        Controls.Add(ButtonOK)
        ' When the form is shown with ShowDialog, both Enter and the OK button close it with
        ' DialogResult.OK.
        AcceptButton = ButtonOK
    End Sub

    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        With AssemblyInfoProgect
            Text = .Title
            InfoLabel.Text = .Title & vbCrLf & "V " & .Version.ToString() & vbCrLf & .Copyright & vbCrLf & .CompanyName & vbCrLf & vbCrLf & .Description
        End With
    End Sub
End Class
