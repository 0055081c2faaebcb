' Stand-in for the ERP host SDK's signed-in session (Sagede.OfficeLine.Engine.Session).
Imports Sagede.Shared.Tools

Namespace Sagede.OfficeLine.Engine

    Public Class Session
        Implements IDisposable

        Private ReadOnly _credential As NamePasswordCredential

        Friend Sub New(database As String, token As ApplicationToken, credential As NamePasswordCredential)
            Me.Database = database
            Me.Token = token
            _credential = If(credential, New NamePasswordCredential(String.Empty, String.Empty))
        End Sub

        Public ReadOnly Property Database As String
        Public ReadOnly Property Token As ApplicationToken

        Public ReadOnly Property UserName As String
            Get
                Return _credential.UserName
            End Get
        End Property

        Friend Function ConnectionString() As String
            Return Sagede.OfficeLine.Data.HostDatabase.ConnectionString(Database, _credential.UserName, _credential.Password)
        End Function

        Friend Sub CheckConnection()
            Using c As New System.Data.SqlClient.SqlConnection(ConnectionString())
                c.Open()
            End Using
        End Sub

        ''' <summary>A company of this database, with its own connection.</summary>
        Public Function CreateMandant(id As Short) As Mandant
            Return New Mandant(Me, id)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
