' Type-library interfaces of quavaVio that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace Global.quavaVio

Public Interface _EDI_RG990
    Sub Clear()
    Property ArtderRechnungsliste() As String
    Property Rechnungslistennummer() As String
    Property Rechnungslistendatum() As String
    Property AbkommenNummer() As String
    Property ILNdesLieferanten() As String
    Property ILNdesRechnungslistenEmpfaengers() As String
    Property ILNdesZahlungsempfaengers() As String
    Property ILNdesZahlungsleistenden() As String
    Property MwStSatz1() As Double
    Property MwStpflichtigerBetragMwStSatz1() As Double
    Property MwStBetragMwStSatz1() As Double
    Property RechnungslistenendbetragMwStSatz1() As Double
    Property MwStSatz2() As Double
    Property MwStpflichtigerBetragMwStSatz2() As Double
    Property MwStBetragMwStSatz2() As Double
    Property RechnungslistenendbetragMwStSatz2() As Double
    Property MwStSatz3() As Double
    Property MwStpflichtigerBetragMwStSatz3() As Double
    Property MwStBetragMwStSatz3() As Double
    Property RechnungslistenendbetragMwStSatz3() As Double
    Property gesamterZahlungsbetrag() As Double
    Property gesamterMwStBetrag() As Double
    Property gesamtersteuerpflichtigerBetrag() As Double
    Property Rechnungslistenendbetrag() As Double
    Property Waehrung() As String
    Property APILieferant() As String
    Property Faelligkeitsdatum() As String
    Property Konditionsdatum() As String
    Property Valutadatum() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG990
    Inherits _EDI_RG990
End Interface

End Namespace
