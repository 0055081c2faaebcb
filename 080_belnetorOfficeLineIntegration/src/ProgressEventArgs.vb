' Own package belnetor.OfficeLine.Integration: progress of a long-running job; a handler may set Abort.
Namespace belnetor.OfficeLine.Integration

    Public Class ProgressEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The constructor does not set Abort, so it starts False. A handler sets it, and the code
        ''' raising the event must read it afterwards for the abort to take effect.
        ''' </summary>
        Public Sub New(process As Short, processes As Short, tick As Integer, ticks As Integer, currentStatus As String)
            Me.Process = process
            Me.Processes = processes
            Me.Tick = tick
            Me.Ticks = ticks
            Me.CurrentStatus = currentStatus
        End Sub

        Public Property Process As Short
        Public Property Processes As Short
        Public Property Tick As Integer
        Public Property Ticks As Integer
        Public Property CurrentStatus As String
        Public Property Abort As Boolean
    End Class

End Namespace
