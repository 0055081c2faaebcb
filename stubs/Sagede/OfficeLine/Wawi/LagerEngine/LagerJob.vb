' Stand-in for the ERP host's stock engine: a stock job (the id that groups bin bookings), the stock
' functions object and the list of bin bookings.
Namespace Sagede.OfficeLine.Wawi.LagerEngine

    Public Class LagerJob
        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            Me.Mandant = mandant
        End Sub
        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public Property JobId As Integer
    End Class

    Public Class LagerFunctions
        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            Me.Mandant = mandant
        End Sub
        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
    End Class

    Public Class LagerplatzBuchungCollection
        Inherits List(Of LagerplatzBuchung)
    End Class

End Namespace
