Namespace belnetor.Sage100.Wawi.Zusatzkosten.Entities

    ''' <summary>How a cost is spread over the lines it belongs to (column abaZkArten.Umlageverfahren).</summary>
    Public Enum Umlageverfahren
        Wert = 0
        Menge = 1
        Gewicht = 2
    End Enum

    ''' <summary>Where the unit price of a cost comes from (column abaZkArten.Preisfindung).</summary>
    Public Enum Preisfindung
        Betrag = 0
        Prozent = 1
        Preisliste = 2
    End Enum

    ''' <summary>Whether a cost type is entered on the document or on its lines (column abaZkArten.Zuordnungsart).</summary>
    Public Enum Zuordnungsart
        Beleg = 0
        Position = 1
    End Enum

    ''' <summary>The value of a cost the user changed; the calculator derives the others from it.</summary>
    Public Enum ZusatzkostenAenderung
        Betrag = 0
        Prozentsatz = 1
        GesamtBetrag = 2
        Preiseinheit = 3
    End Enum

    ''' <summary>How the host saved or deleted a document.</summary>
    Public Enum SaveMode
        Neu = 0
        Aendern = 1
        Loeschen = 2
    End Enum

    ''' <summary>The licensed applications of the package.</summary>
    Public Enum SecurityApp
        Zusatzkosten = 0
        ZusatzkostenMitPreiskalkulation = 1
        ZusatzkostenMitBelegzuordnung = 2
        Chargenkosten = 3
    End Enum

End Namespace
