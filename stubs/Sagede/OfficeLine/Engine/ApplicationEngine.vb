' Stand-in for the ERP host SDK's entry point (Sagede.OfficeLine.Engine.ApplicationEngine): signs
' in to a database of the SQL Server stand-in and hands out a Session.
Imports Sagede.Shared.Tools

Namespace Sagede.OfficeLine.Engine

    Public Enum ApplicationToken
        Abf = 0
    End Enum

    <Flags()>
    Public Enum SessionBehavior
        None = 0
        CheckDatabaseIntegrity = 1
    End Enum

    Public NotInheritable Class ApplicationEngine

        ''' <summary>
        ''' Opens a session on the database. The sign-in is checked by opening one connection
        ''' (server from the setting, see Sagede.OfficeLine.Data.HostDatabase).
        ''' </summary>
        Public Shared Function CreateSession(database As String, token As ApplicationToken, parent As Object, credential As NamePasswordCredential, behavior As SessionBehavior) As Session
            Dim session As New Session(database, token, credential)
            session.CheckConnection()
            Return session
        End Function

    End Class

End Namespace
