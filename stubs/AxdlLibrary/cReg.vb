' Stand-in for the vendor library's licence check (EncryptData.cReg): it always refuses, as a licence server stand-in
' must: not registered, a trial with no days left, no options, no name. Its callers name the namespace EncryptData from
' the root (DownloaderXLManager.vb, with no AxdlLibrary import; C# "using EncryptData;").
Namespace Global.EncryptData
    Public Class cReg
        Public Sub New(groupNameProduct As String, secretId As String)
        End Sub

        Public Property GroupProduct As Long

        Public Function IsRegistered() As Boolean
            Return False
        End Function

        Public ReadOnly Property IsTrial As Boolean = True
        Public ReadOnly Property RestDays As Integer = 0
        Public ReadOnly Property AllowedOptions As Integer = 0
        Public ReadOnly Property RegisteredName As String = ""
        Public ReadOnly Property RegisteredEmail As String = ""

        Public Function ShowRegistrationInformationGroupProduct() As String
            Return ""
        End Function
    End Class
End Namespace
