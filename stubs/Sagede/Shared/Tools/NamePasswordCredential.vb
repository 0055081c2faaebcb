' Stand-in for the ERP host SDK's sign-in credential (Sagede.Shared.Tools.NamePasswordCredential).
Namespace Sagede.Shared.Tools

    Public Class NamePasswordCredential
        Public Sub New(userName As String, password As String)
            Me.UserName = userName
            Me.Password = password
        End Sub
        Public ReadOnly Property UserName As String
        Public ReadOnly Property Password As String
    End Class

End Namespace
