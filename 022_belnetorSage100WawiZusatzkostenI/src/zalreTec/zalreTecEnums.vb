' Own COM type library zalreTec: its enums. The values are those of belnetor.Sage100.Wawi.Zusatzkosten.Entities.
Imports E = belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace Global.zalreTec

    ''' <summary>
    ''' Each member takes its value from the member of the same name in the Entities enum. An
    ''' integer that crosses COM therefore converts to the entity value with a plain cast. Changing
    ''' a value here without changing the entity breaks that match.
    ''' </summary>
    Public Enum ZusatzkostenUmlageverfahren
        Wert = E.Umlageverfahren.Wert
        Menge = E.Umlageverfahren.Menge
        Gewicht = E.Umlageverfahren.Gewicht
    End Enum

    Public Enum ZusatzkostenPreisfindung
        Betrag = E.Preisfindung.Betrag
        Prozent = E.Preisfindung.Prozent
        Preisliste = E.Preisfindung.Preisliste
    End Enum

    Public Enum ZusatzkostenZuordnungsarten
        Beleg = E.Zuordnungsart.Beleg
        Position = E.Zuordnungsart.Position
    End Enum

    ''' <summary>
    ''' Every member is read straight from the entity enum, so a new member there has no counterpart
    ''' here until one is added.
    ''' </summary>
    Public Enum ZusatzkostenAenderung
        Betrag = E.ZusatzkostenAenderung.Betrag
        Prozentsatz = E.ZusatzkostenAenderung.Prozentsatz
        GesamtBetrag = E.ZusatzkostenAenderung.GesamtBetrag
        Preiseinheit = E.ZusatzkostenAenderung.Preiseinheit
    End Enum

    Public Enum SaveMode
        Neu = E.SaveMode.Neu
        Aendern = E.SaveMode.Aendern
        Loeschen = E.SaveMode.Loeschen
    End Enum

    ''' <summary>
    ''' The member names differ from the entity names, but the values still match one to one with
    ''' E.SecurityApp.
    ''' </summary>
    Public Enum SECURITY_APPS
        SECURITY_APP_ZUSATZKOSTEN = E.SecurityApp.Zusatzkosten
        SECURITY_APP_ZUSATZKOSTEN_PREISKALKULATION = E.SecurityApp.ZusatzkostenMitPreiskalkulation
        SECURITY_APP_ZUSATZKOSTEN_BELEGZUORDNUNG = E.SecurityApp.ZusatzkostenMitBelegzuordnung
        SECURITY_APP_CHARGENKOSTEN = E.SecurityApp.Chargenkosten
    End Enum

End Namespace
