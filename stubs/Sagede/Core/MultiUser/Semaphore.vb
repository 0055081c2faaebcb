' Stand-in for the ERP host SDK's multi-user semaphores (Sagede.Core.MultiUser): named locks held
' until Dispose, shared by all companies of the process.
Namespace Sagede.Core.MultiUser

    Public Enum SemaphoreLockMode
        ''' <summary>Fail at once when the name is held.</summary>
        Instant = 0
        ''' <summary>Wait until the name is free.</summary>
        Wait = 1
    End Enum

    Public Class Semaphore
        Implements IDisposable

        Private Shared ReadOnly _held As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private _released As Boolean

        Private Sub New(name As String, info As String, failed As Boolean)
            Me.Name = name
            Me.Info = info
            Me.Failed = failed
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Info As String
        ''' <summary>True when the semaphore could not be taken.</summary>
        Public ReadOnly Property Failed As Boolean

        Friend Shared Function Acquire(name As String, info As String, mode As SemaphoreLockMode) As Semaphore
            SyncLock _held
                While _held.Contains(name)
                    If mode = SemaphoreLockMode.Instant Then Return New Semaphore(name, info, True)
                    Threading.Monitor.Wait(_held)
                End While
                _held.Add(name)
                Return New Semaphore(name, info, False)
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Failed OrElse _released Then Return
            SyncLock _held
                _held.Remove(Name)
                _released = True
                Threading.Monitor.PulseAll(_held)
            End SyncLock
        End Sub

    End Class

End Namespace
