' Own package belnetor.OfficeLine.Integration: what caused a pallet movement (stored as a number in the pallet tables).
Namespace belnetor.OfficeLine.Integration

    Public Enum TrackingEventType As Short
        Unbekannt = 0
        Senderbeleg = 1
        Lagerbuchung = 2
        GeplanteRueckmeldung = 3
        Inventur = 4
        Vergleich = 5
        PalettenPreisaenderungsauftrag = 6
        Etikettierung = 7
    End Enum

End Namespace
