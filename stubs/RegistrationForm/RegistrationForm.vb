' Stand-in for the vendor's licence dialogs (RegistrationForm.RegistrationForm and
' RegistrationInfoForm). Registering always fails: no key is ever accepted.
Namespace RegistrationForm
    Public MustInherit Class RegistrationFormBase
        Inherits Form
        Public Property GroupNameProduct As String
        Public Property GroupProduct As Long
        Public Property secredIDstring As String
        Public Property TextErrorField As String
        Public Property TextRegistrationError As String
        Public Property TextRegistrationSuccessfull As String
        Public Property TextTitleProject As String
        Protected ReadOnly CloseButton As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel}

        Protected Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(360, 150)
            CancelButton = CloseButton
        End Sub

        Protected Function AddControl(Of T As Control)(control As T, x As Integer, y As Integer, width As Integer) As T
            control.SetBounds(x, y, width, control.Height)
            Controls.Add(control)
            Return control
        End Function

        Protected Overrides Sub OnLoad(e As EventArgs)
            Text = TextTitleProject
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class RegistrationForm
        Inherits RegistrationFormBase
        Private ReadOnly _name As TextBox = AddControl(New TextBox, 80, 12, 268)
        Private ReadOnly _email As TextBox = AddControl(New TextBox, 80, 42, 268)
        Private ReadOnly _key As TextBox = AddControl(New TextBox, 80, 72, 268)
        Private ReadOnly _register As Button = AddControl(New Button With {.Text = "Register"}, 192, 110, 75)

        Public Sub New()
            AddControl(New Label With {.Text = "Name:"}, 12, 15, 66)
            AddControl(New Label With {.Text = "E-mail:"}, 12, 45, 66)
            AddControl(New Label With {.Text = "Key:"}, 12, 75, 66)
            AddControl(CloseButton, 273, 110, 75)
            AcceptButton = _register
            AddHandler _register.Click, AddressOf Register
        End Sub

        Private Sub Register(sender As Object, e As EventArgs)
            Dim anyEmpty = {_name, _email, _key}.Any(Function(box) box.Text.Trim() = "")
            MsgBox(If(anyEmpty, TextErrorField, TextRegistrationError), MsgBoxStyle.Exclamation, TextTitleProject)
        End Sub
    End Class

    Public Class RegistrationInfoForm
        Inherits RegistrationFormBase
        Public Property TextRegisteredTo As String
        Public Property TextEmail As String
        Public Property TextIncludedModules As String
        Private ReadOnly _labels As Label() = {AddControl(New Label, 12, 12, 336), AddControl(New Label, 12, 42, 336), AddControl(New Label, 12, 72, 336)}

        Public Sub New()
            AddControl(CloseButton, 273, 110, 75)
            AcceptButton = CloseButton
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            _labels(0).Text = TextRegisteredTo
            _labels(1).Text = TextEmail
            _labels(2).Text = TextIncludedModules
            MyBase.OnLoad(e)
        End Sub
    End Class
End Namespace
