' Stand-in for the ERP host SDK's progress events of long tasks
' (Sagede.OfficeLine.Engine.TaskMeterInitEventArgs, TaskMeterUpdateEventArgs, TaskStatusSetEventArgs).
Namespace Sagede.OfficeLine.Engine

    Public Class TaskMeterInitEventArgs
        Inherits EventArgs
        Public Sub New(message As String, maxSteps As Integer)
            Me.Message = message
            Me.MaxSteps = maxSteps
        End Sub
        Public ReadOnly Property Message As String
        Public ReadOnly Property MaxSteps As Integer
    End Class

    Public Class TaskMeterUpdateEventArgs
        Inherits EventArgs
        Public Sub New(stepCount As Integer)
            Me.StepCount = stepCount
        End Sub
        Public ReadOnly Property StepCount As Integer
    End Class

    Public Class TaskStatusSetEventArgs
        Inherits EventArgs
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public ReadOnly Property Message As String
    End Class

End Namespace
