' Stand-in for the ERP host SDK's accounting posting (Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung):
' one posting of the posting entry with its accounts, amount, date and text. The values are held; the
' host's posting run is not part of the stand-in.
Namespace Sagede.OfficeLine.Rewe.Buchungsautomat

    Public Class Buchung

        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            Me.Mandant = mandant
            Buchungsdatum = Date.Today
        End Sub

        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>The account posted (for a supplier invoice the creditor).</summary>
        Public Property Konto As String = ""
        Public Property Gegenkonto As String = ""
        Public Property BetragEw As Decimal
        Public Property Buchungsdatum As Date
        Public Property Buchungstext As String = ""

    End Class

End Namespace
