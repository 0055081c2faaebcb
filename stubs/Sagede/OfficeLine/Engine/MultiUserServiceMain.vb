' Stand-in for the ERP host SDK's multi-user service of a company
' (Sagede.OfficeLine.Engine.MultiUserServiceMain): the connection number and named semaphores.
Imports Sagede.Core.MultiUser

Namespace Sagede.OfficeLine.Engine

    Public Class MultiUserServiceMain

        Private Shared _lastConnectionId As Integer

        Friend Sub New()
            ConnectionId = Threading.Interlocked.Increment(_lastConnectionId)
        End Sub

        ''' <summary>A number that tells this company object's connection from the others of the process.</summary>
        Public ReadOnly Property ConnectionId As Integer

        ''' <summary>
        ''' Takes the named semaphore. Failed is True when another holder has it (mode Instant does
        ''' not wait). Dispose releases it.
        ''' </summary>
        Public Function AquireSemaphore(name As String, info As String, mode As SemaphoreLockMode) As Semaphore
            Return Semaphore.Acquire(name, info, mode)
        End Function

    End Class

End Namespace
