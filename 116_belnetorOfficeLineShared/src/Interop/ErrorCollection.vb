' COM wrapper of the host's error list for the own facades (same shape as the host's Interop90 wrapper).
Namespace belnetor.OfficeLine.Shared.Interop

    Public Class ErrorCollection
        Inherits Sagede.OfficeLine.Interop90.ErrorCollection

        Public Sub New(realObject As Sagede.OfficeLine.Shared.ApplicationStateInfo)
            MyBase.New(realObject)
        End Sub

    End Class

End Namespace
