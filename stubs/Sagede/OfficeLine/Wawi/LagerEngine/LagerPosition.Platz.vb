' Stand-in for the ERP host SDK's stock position (Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition):
' the bin by its handle.
Namespace Sagede.OfficeLine.Wawi.LagerEngine

    Partial Public Class LagerPosition
        Public Property PlatzHandle As Integer
    End Class

End Namespace
