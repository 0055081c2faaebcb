' Stand-in for the ERP host SDK's message-box request of merchandise engines
' (Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs): a handler answers it by setting Result.
Namespace Sagede.OfficeLine.Wawi.Basic

    Public Class MessageBoxEventArgs
        Inherits EventArgs
        Public Sub New(messageNumber As Integer, data As Object)
            Me.MessageNumber = messageNumber
            Me.Data = data
        End Sub
        Public Property MessageNumber As Integer
        Public Property Data As Object
        Public Property Result As Short
    End Class

End Namespace
