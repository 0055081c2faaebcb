''' <summary>
''' EDIFACT record EDI_RG990: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG990
    Inherits EdifactRecord

    ''' <summary>
    ''' The identifiers, such as Rechnungslistennummer, and the four ILN values are held as text and
    ''' reset to "" by Clear.
    ''' </summary>
    Public Property ArtderRechnungsliste As String
    Public Property Rechnungslistennummer As String
    Public Property Rechnungslistendatum As String
    Public Property AbkommenNummer As String
    Public Property ILNdesLieferanten As String
    Public Property ILNdesRechnungslistenEmpfaengers As String
    Public Property ILNdesZahlungsempfaengers As String
    Public Property ILNdesZahlungsleistenden As String
    ''' <summary>
    ''' Three numbered groups follow, 1 to 3. Each holds MwStSatz, MwStpflichtigerBetragMwStSatz,
    ''' MwStBetragMwStSatz and RechnungslistenendbetragMwStSatz as Double values, and after Clear
    ''' each reads 0.
    ''' </summary>
    Public Property MwStSatz1 As Double
    Public Property MwStpflichtigerBetragMwStSatz1 As Double
    Public Property MwStBetragMwStSatz1 As Double
    Public Property RechnungslistenendbetragMwStSatz1 As Double
    Public Property MwStSatz2 As Double
    Public Property MwStpflichtigerBetragMwStSatz2 As Double
    Public Property MwStBetragMwStSatz2 As Double
    Public Property RechnungslistenendbetragMwStSatz2 As Double
    Public Property MwStSatz3 As Double
    Public Property MwStpflichtigerBetragMwStSatz3 As Double
    Public Property MwStBetragMwStSatz3 As Double
    Public Property RechnungslistenendbetragMwStSatz3 As Double
    ''' <summary>
    ''' The totals are separate Double properties that the class does not derive from the three
    ''' groups. For example, gesamterMwStBetrag equals MwStBetragMwStSatz1 + MwStBetragMwStSatz2 +
    ''' MwStBetragMwStSatz3 only if whoever fills the record keeps it so.
    ''' </summary>
    Public Property gesamterZahlungsbetrag As Double
    Public Property gesamterMwStBetrag As Double
    Public Property gesamtersteuerpflichtigerBetrag As Double
    Public Property Rechnungslistenendbetrag As Double
    Public Property Waehrung As String
    Public Property APILieferant As String
    ''' <summary>
    ''' The dates are strings, so an empty date is "" after Clear, and this class does no date
    ''' parsing or format check.
    ''' </summary>
    Public Property Faelligkeitsdatum As String
    Public Property Konditionsdatum As String
    Public Property Valutadatum As String
    ''' <summary>
    ''' Fehlernummer and FehlerText hold the error state, which Clear sets to 0 and "".
    ''' </summary>
    Public Property Fehlernummer As Integer
    Public Property FehlerText As String

    ''' <summary>
    ''' Calling Clear here gives each String property "" rather than its Nothing default.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets the 31 values declared above. UserProperties from EdifactRecord is left
    ''' untouched, so the user-defined fields stay.
    ''' </summary>
    Public Overrides Sub Clear()
        ArtderRechnungsliste = ""
        Rechnungslistennummer = ""
        Rechnungslistendatum = ""
        AbkommenNummer = ""
        ILNdesLieferanten = ""
        ILNdesRechnungslistenEmpfaengers = ""
        ILNdesZahlungsempfaengers = ""
        ILNdesZahlungsleistenden = ""
        MwStSatz1 = 0
        MwStpflichtigerBetragMwStSatz1 = 0
        MwStBetragMwStSatz1 = 0
        RechnungslistenendbetragMwStSatz1 = 0
        MwStSatz2 = 0
        MwStpflichtigerBetragMwStSatz2 = 0
        MwStBetragMwStSatz2 = 0
        RechnungslistenendbetragMwStSatz2 = 0
        MwStSatz3 = 0
        MwStpflichtigerBetragMwStSatz3 = 0
        MwStBetragMwStSatz3 = 0
        RechnungslistenendbetragMwStSatz3 = 0
        gesamterZahlungsbetrag = 0
        gesamterMwStBetrag = 0
        gesamtersteuerpflichtigerBetrag = 0
        Rechnungslistenendbetrag = 0
        Waehrung = ""
        APILieferant = ""
        Faelligkeitsdatum = ""
        Konditionsdatum = ""
        Valutadatum = ""
        Fehlernummer = 0
        FehlerText = ""
    End Sub

End Class
