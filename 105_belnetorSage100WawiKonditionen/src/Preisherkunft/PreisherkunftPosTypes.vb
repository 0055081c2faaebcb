Namespace belnetor.Sage100.Wawi.Konditionen.Preisherkunft

    ''' <summary>Row types of the price origin grid.</summary>
    Public Enum PreisherkunftPosTypes As Short
        Keine = 0
        GruppenKopf = 1
        Preis = 2
        Rabatt = 3
        Kondition = 4
        Ergebnis = 5
        Einkaufspreis = 6
        BedarfsdeckerEinkauf = 7
        Rohertrag = 8
        BelegErgebnis = 9
        BelegRabatt = 10
        BelegStaffelrabatt = 11
    End Enum

    ''' <summary>Where a row's value comes from.</summary>
    Public Enum PreisherkunftArt
        Keine = 0
        Beleg = 1
        Kondition = 2
        Manuell = 3
    End Enum

End Namespace
