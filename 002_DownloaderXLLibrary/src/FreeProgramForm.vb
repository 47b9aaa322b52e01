Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The free edition's notice: the message the manager puts in its label, and a button that
    ''' closes it.
    ''' </summary>
    Public Class FreeProgramForm
        Inherits Form

        ''' <summary>
        ''' Docked to fill, the label takes whatever space the bottom-docked button leaves, and its
        ''' text is set by whoever gets it through GetLabelWarningMessage.
        ''' </summary>
        Private ReadOnly LabelWarningMessage As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .TextAlign = ContentAlignment.MiddleCenter}
        Private ReadOnly ButtonClose As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

        Public Sub New()
            Text = DownloaderXLManager.TitleProject
            ClientSize = New Size(400, 180)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ' Enter and Esc both press the one button, so either key closes the form with
            ' DialogResult.OK.
            AcceptButton = ButtonClose
            CancelButton = ButtonClose
            Controls.Add(LabelWarningMessage)
            Controls.Add(ButtonClose)
        End Sub

        ''' <summary>
        ''' Returns the label itself, so a caller changes the shown text in place.
        ''' </summary>
        Public Function GetLabelWarningMessage() As Label
            Return LabelWarningMessage
        End Function
    End Class
End Namespace
