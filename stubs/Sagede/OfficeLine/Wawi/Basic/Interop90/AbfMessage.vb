' Stand-in for the ERP host SDK's COM wrapper of a job's message channel
' (Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).
Namespace Sagede.OfficeLine.Wawi.Basic.Interop90

    Public Class AbfMessage
        Implements OLAbfIBasic90.AbfMessage

        Private ReadOnly _realObject As Message

        Public Sub New(realObject As Message)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Message
            Return _realObject
        End Function

    End Class

End Namespace
