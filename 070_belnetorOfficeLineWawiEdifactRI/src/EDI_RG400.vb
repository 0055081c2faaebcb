''' <summary>
''' EDIFACT record EDI_RG400: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG400
    Inherits EdifactRecord

    ''' <summary>
    ''' AnzahlPositionen and Fehlernummer are the only Integer values here. The amounts are Double
    ''' and Waehrung is text.
    ''' </summary>
    Public Property AnzahlPositionen As Integer
    ''' <summary>
    ''' Three numbered groups follow, 1 to 3, each with the same six values: MwStSatz,
    ''' WarenbetragMwStSatz, BetragZuAbschlaegeMwStSatz, SteuerpflichtigerBetragMwStSatz, MwStBetrag
    ''' and GesamtverkaufswertMwStSatz. A group that nobody sets stays at 0 after Clear.
    ''' </summary>
    Public Property MwStSatz1 As Double
    Public Property WarenbetragMwStSatz1 As Double
    Public Property BetragZuAbschlaegeMwStSatz1 As Double
    Public Property SteuerpflichtigerBetragMwStSatz1 As Double
    Public Property MwStBetrag1 As Double
    Public Property GesamtverkaufswertMwStSatz1 As Double
    Public Property MwStSatz2 As Double
    Public Property WarenbetragMwStSatz2 As Double
    Public Property BetragZuAbschlaegeMwStSatz2 As Double
    Public Property SteuerpflichtigerBetragMwStSatz2 As Double
    Public Property MwStBetrag2 As Double
    Public Property GesamtverkaufswertMwStSatz2 As Double
    Public Property MwStSatz3 As Double
    Public Property WarenbetragMwStSatz3 As Double
    Public Property BetragZuAbschlaegeMwStSatz3 As Double
    Public Property SteuerpflichtigerBetragMwStSatz3 As Double
    Public Property MwStBetrag3 As Double
    Public Property GesamtverkaufswertMwStSatz3 As Double
    ''' <summary>
    ''' The totals below are separate from the numbered groups. This class does not add them up from
    ''' the groups, so whoever fills the record must keep them consistent.
    ''' </summary>
    Public Property Gesamtverkaufswert As Double
    Public Property gesamterMwStBetrag As Double
    ''' <summary>
    ''' GesamtbetragderZuAbschläge contains a non-ASCII letter, so code that reaches it by name
    ''' through late binding must spell it exactly this way.
    ''' </summary>
    Public Property GesamtbetragderZuAbschläge As Double
    Public Property gesamtersteuerpflichtigerBetrag As Double
    Public Property SkontofaehigerBetrag As Double
    Public Property Rechnungsendwert As Double
    Public Property gesamterLeergutbetrag As Double
    Public Property Waehrung As String
    Public Property Fehlernummer As Integer
    Public Property FehlerText As String

    ''' <summary>
    ''' Calling Clear in the constructor gives Waehrung and FehlerText "" instead of Nothing.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets all 29 values to 0 or "" and leaves UserProperties from EdifactRecord
    ''' untouched.
    ''' </summary>
    Public Overrides Sub Clear()
        AnzahlPositionen = 0
        MwStSatz1 = 0
        WarenbetragMwStSatz1 = 0
        BetragZuAbschlaegeMwStSatz1 = 0
        SteuerpflichtigerBetragMwStSatz1 = 0
        MwStBetrag1 = 0
        GesamtverkaufswertMwStSatz1 = 0
        MwStSatz2 = 0
        WarenbetragMwStSatz2 = 0
        BetragZuAbschlaegeMwStSatz2 = 0
        SteuerpflichtigerBetragMwStSatz2 = 0
        MwStBetrag2 = 0
        GesamtverkaufswertMwStSatz2 = 0
        MwStSatz3 = 0
        WarenbetragMwStSatz3 = 0
        BetragZuAbschlaegeMwStSatz3 = 0
        SteuerpflichtigerBetragMwStSatz3 = 0
        MwStBetrag3 = 0
        GesamtverkaufswertMwStSatz3 = 0
        Gesamtverkaufswert = 0
        gesamterMwStBetrag = 0
        GesamtbetragderZuAbschläge = 0
        gesamtersteuerpflichtigerBetrag = 0
        SkontofaehigerBetrag = 0
        Rechnungsendwert = 0
        gesamterLeergutbetrag = 0
        Waehrung = ""
        Fehlernummer = 0
        FehlerText = ""
    End Sub

End Class
