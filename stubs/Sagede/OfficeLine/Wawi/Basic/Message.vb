' Stand-in for the ERP host SDK's progress and message channel of a job
' (Sagede.OfficeLine.Wawi.Basic.Message): a progress meter written to the trace.
Namespace Sagede.OfficeLine.Wawi.Basic

    Public Class Message

        Public ReadOnly Property MeterText As String
        Public ReadOnly Property MeterMax As Integer
        Public ReadOnly Property MeterValue As Integer

        Public Sub DoMeterInit(text As String, max As Integer)
            _MeterText = text
            _MeterMax = max
            _MeterValue = 0
            Trace.WriteLine(text & " (0/" & max & ")")
        End Sub

        Public Sub DoMeterUpdate()
            _MeterValue += 1
            Trace.WriteLine(MeterText & " (" & MeterValue & "/" & MeterMax & ")")
        End Sub

        Public Sub DoMeterRemove()
            _MeterText = Nothing
        End Sub

    End Class

End Namespace
