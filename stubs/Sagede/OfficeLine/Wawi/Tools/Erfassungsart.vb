' Stand-in for the ERP host SDK's document kinds and line kinds (Sagede.OfficeLine.Wawi.Tools:
' Erfassungsart, Positionstyp, Stuecklistentyp).
Namespace Sagede.OfficeLine.Wawi.Tools

    ''' <summary>The kind of document entry. Purchase kinds start at 100.</summary>
    Public Enum Erfassungsart
        Verkauf = 0
        VerkaufAuftrag = 1
        Ausgangsrechnung = 2
        AuftragEingang = 3
        Einkauf = 100
        EinkaufBestellung = 101
        Bestellung = 102
    End Enum

    Public Enum Positionstyp
        Artikel = 0
        Text = 1
    End Enum

    Public Enum Stuecklistentyp
        Keine = 0
        Stuecklistenartikel = 1
        Sonderstuecklistenartikel = 2
    End Enum

End Namespace
