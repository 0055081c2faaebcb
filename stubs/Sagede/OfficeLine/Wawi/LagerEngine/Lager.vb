' Stand-in for the ERP host SDK's stock engine objects (Sagede.OfficeLine.Wawi.LagerEngine): batch
' and serial number entries, stock positions (bin, quantity, batches, serial numbers) and a bin
' booking. They hold their values only.
Imports Sagede.OfficeLine.Shared

Namespace Sagede.OfficeLine.Wawi.LagerEngine

    Public Class ChargenEintrag
        Public Property Charge As String = ""
        Public Property Menge As Decimal
        Public Property BestandsId As Integer
    End Class

    Public Class ChargenEintragCollection
        Inherits List(Of ChargenEintrag)
    End Class

    Public Class SeriennummernEintrag
        Public Property Seriennummer As String = ""
        Public Property BestandsId As Integer
    End Class

    Public Class SeriennummernEintragCollection
        Inherits List(Of SeriennummernEintrag)
    End Class

    Public Class LagerPosition
        Public Property PlatzId As Integer
        Public Property Lagerkennung As String = ""
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        Public Property Chargen As New ChargenEintragCollection
        Public Property Seriennummern As New SeriennummernEintragCollection
    End Class

    Public Class LagerPositionCollection
        Inherits List(Of LagerPosition)
    End Class

    Public Class LagerplatzBuchung
        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            Me.Mandant = mandant
        End Sub
        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>The booking id; 0 until the host saved it.</summary>
        Public Property Handle As Integer
        Public Property Bewegungsart As String = ""
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungId As Integer
        Public Property Buchungsdatum As Date = Date.Today
        Public Property LagerPositionen As New LagerPositionCollection
        Public ReadOnly Property Errors As New ApplicationStateInfo
    End Class

End Namespace
