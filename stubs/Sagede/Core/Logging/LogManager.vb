' Stand-in for the ERP host SDK's logging (Sagede.Core.Logging): loggers by name that write to
' System.Diagnostics.Trace.
Namespace Sagede.Core.Logging

    Public Interface ILogger
        Sub Verbose(message As String)
        Sub [Error](message As String)
        Sub LogError(message As String)
        ''' <summary>Logs the time since start (ticks).</summary>
        Sub LogTime(measurement As String, start As Long)
    End Interface

    Public NotInheritable Class LogManager

        Public Shared Function GetLogger(category As String, name As String) As ILogger
            Return New TraceLogger(category & "." & name)
        End Function

        Private Class TraceLogger
            Implements ILogger

            Private ReadOnly _name As String

            Public Sub New(name As String)
                _name = name
            End Sub

            Private Sub Write(level As String, message As String)
                Trace.WriteLine(String.Format("{0:u} {1} {2}: {3}", DateTime.Now, level, _name, message))
            End Sub

            Public Sub Verbose(message As String) Implements ILogger.Verbose
                Write("VERBOSE", message)
            End Sub

            Public Sub [Error](message As String) Implements ILogger.Error
                Write("ERROR", message)
            End Sub

            Public Sub LogError(message As String) Implements ILogger.LogError
                Write("ERROR", message)
            End Sub

            Public Sub LogTime(measurement As String, start As Long) Implements ILogger.LogTime
                Write("TIME", measurement & TimeSpan.FromTicks(DateTime.Now.Ticks - start).TotalMilliseconds.ToString() & " ms")
            End Sub
        End Class

    End Class

End Namespace
