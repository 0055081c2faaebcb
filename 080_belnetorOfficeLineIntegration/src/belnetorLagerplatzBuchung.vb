Namespace belnetor.OfficeLine.Integration

    ''' <summary>
    ''' A bin booking of the host that also carries the pallets (keys of abaPaletten) it moves.
    ''' </summary>
    Public Class belnetorLagerplatzBuchung
        Inherits Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung

        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            MyBase.New(mandant)
        End Sub

        Public Property Paletten As New List(Of Integer)

    End Class

End Namespace
