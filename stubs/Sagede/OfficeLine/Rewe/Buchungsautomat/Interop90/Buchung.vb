' Stand-in for the ERP host SDK's COM wrapper of a posting
' (Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung).
Namespace Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90

    Public Class Buchung
        Implements OLReweIBuchung90.Buchung

        Private ReadOnly _realObject As Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung

        Public Sub New(realObject As Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung
            Return _realObject
        End Function

        Public ReadOnly Property sKonto As String Implements OLReweIBuchung90.Buchung.sKonto
            Get
                Return _realObject.Konto
            End Get
        End Property

        Public ReadOnly Property cBetragEw As Decimal Implements OLReweIBuchung90.Buchung.cBetragEw
            Get
                Return _realObject.BetragEw
            End Get
        End Property

    End Class

End Namespace
