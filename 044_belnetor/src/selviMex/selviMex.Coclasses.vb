' Type-library interfaces of selviMex that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace selviMex

''' <summary>
''' BE115_REFDATUM holds the reference date as text next to its own code field, so any date parsing
''' happens outside these interfaces.
''' </summary>
Public Interface _EDI_Best115
    Sub Clear()
    Property BE115_Belegezaehler() As Short
    Property BE115_ReferenzCode() As String
    Property BE115_Referenznummer() As String
    Property BE115_Beschreibung() As String
    Property BE115_REFDATCODE() As String
    Property BE115_REFDATUM() As String
    Property BE115_Fehlernummer() As Integer
    Property BE115_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_Best115
    Inherits _EDI_Best115
End Interface

''' <summary>
''' Unlike the other collection interfaces here, this one has no Add, so new items cannot enter
''' through it.
''' </summary>
Public Interface _EDI_Best115col
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_Best115
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_Best115col
    Inherits _EDI_Best115col
End Interface

''' <summary>
''' Address record with name, street, region, contact, text and memo fields. All are Strings except
''' the Integer BE_AdressNr and BE_Fehlernummer.
''' </summary>
Public Interface _EDI_Best120
    Sub Clear()
    Property BE_ADRCode() As String
    Property BE_ILN() As String
    Property BE_Name1() As String
    Property BE_Name2() As String
    Property BE_Name3() As String
    Property BE_Strasse1() As String
    Property BE_Strasse2() As String
    Property BE_Strasse3() As String
    Property BE_Plz() As String
    Property BE_Ort() As String
    Property BE_Region() As String
    Property BE_Land() As String
    Property BE_Abteilung() As String
    Property BE_Bearbeiter() As String
    Property BE_API() As String
    Property BE_KauferNR() As String
    Property BE_RGempfNR() As String
    Property BE_WarenempfNR() As String
    Property BE_Lieferwoche() As String
    Property BE_Kopftext() As String
    Property BE_Fusstext() As String
    Property BE_Memo() As String
    Property BE_Referenzzeichen() As String
    Property BE_LiefNR() As String
    Property BE_AdressNr() As Integer
    Property BE_Fehlernummer() As Integer
    Property BE_FehlerText() As String
    Property BE_Telefon() As String
    Property BE_EMAIL() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_Best120
    Inherits _EDI_Best120
End Interface

''' <summary>
''' VB names are case-insensitive, so _EDI_BEST120col is the same interface as _EDI_Best120col; the
''' coclass interface adds vntUniversal.
''' </summary>
Public Interface EDI_Best120col
    Inherits _EDI_BEST120col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
End Interface

''' <summary>
''' Adds UserDefinedProperty to the coclass interface on top of _EDI_Best130.
''' </summary>
Public Interface EDI_Best130
    Inherits _EDI_Best130
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_Best130col
    Inherits _EDI_BEST130col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
End Interface

''' <summary>
''' The coclass interfaces of Best190, its list and Best290 add nothing to their default interfaces.
''' </summary>
Public Interface EDI_Best190
    Inherits _EDI_Best190
End Interface

Public Interface EDI_Best190Col
    Inherits _EDI_Best190Col
End Interface

Public Interface EDI_Best290
    Inherits _EDI_Best290
End Interface

''' <summary>
''' List of the Best290 records that the EDI_Best290 wrapper represents; it adds vntUniversal.
''' </summary>
Public Interface EDI_Best290col
    Inherits _EDI_Best290Col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
End Interface

''' <summary>
''' Creation date and time are Strings, so their format is set by whatever fills them.
''' </summary>
Public Interface _EDI_Best50
    Sub Clear()
    Property BE_AbsenderBez() As String
    Property BE_ErstellDatum() As String
    Property BE_ErstellZeit() As String
    Property BE_TestKZ() As String
    Property BE_Passwort() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_Best50
    Inherits _EDI_Best50
End Interface

''' <summary>
''' Position record. Quantities and prices are Double; BE_PosNr is a String, while BE_UPosAnzeiger
''' and BE_UPosNr are Short.
''' </summary>
Public Interface _EDI_BestPos
    Sub Clear()
    Property BE_EAN() As String
    Property BE_AuspraegungID() As Integer
    Property BE_ArtikelnrLieferant() As String
    Property BE_Artikelbezeichnung1() As String
    Property BE_Artikelbezeichnung2() As String
    Property BE_Mengeneinheit() As String
    Property BE_Mengenart() As Short
    Property BE_Menge() As Double
    Property BE_Preiseinheit() As String
    Property BE_Preisbasis() As String
    Property BE_Verpackung() As String
    Property BE_Aktionsvariante() As String
    Property BE_LiefDatArtikel() As String
    Property BE_Memo() As String
    Property BE_PosNr() As String
    Property BE_UPosAnzeiger() As Short
    Property BE_UPosNr() As Short
    Property BE_UPC() As String
    Property BE_ISBNNr() As String
    Property BE_NettopreisStueck() As Double
    Property ABF_Einzelpreis() As Double
    Property BE_Fehlernummer() As Integer
    Property BE_FehlerText() As String
    Property BE_ArtikelNrKaeufer() As String
    Property BE_PosMasseinheitEDIFACT() As String
    Property BE_PosEANEDIFACT() As String
    ''' <summary>
    ''' The conversion factor between the EDIFACT unit and the base unit is a Double, so it carries
    ''' floating-point rounding into any quantity it is applied to.
    ''' </summary>
    Property BE_PosUmrechnungEdifactMEBasisME() As Double
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_BestPos
    Inherits _EDI_BestPos
End Interface

''' <summary>
''' Has only five members and does not inherit IEnumerable, so a caller must walk it with Count and
''' Item.
''' </summary>
Public Interface _EDI_BestPosCol
    Sub Add(ByRef IVx As selviMex.EDI_BestPos)
    Sub Remove(ByVal Index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_BestPos
End Interface

Public Interface EDI_BestPosCol
    Inherits _EDI_BestPosCol
End Interface

''' <summary>
''' Position text: five text lines plus the String BE_PosNr, typed like the position record's own
''' number.
''' </summary>
Public Interface _EDI_BestPosText
    Sub Clear()
    Property BE_Text1() As String
    Property BE_Text2() As String
    Property BE_Text3() As String
    Property BE_Text4() As String
    Property BE_Text5() As String
    Property BE_PosNr() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_BestPosText
    Inherits _EDI_BestPosText
End Interface

''' <summary>
''' Same five-member shape as _EDI_BestPosCol, with no vntUniversal or NewEnum.
''' </summary>
Public Interface _EDI_BestPosTextCol
    Sub Add(ByRef IVx As selviMex.EDI_BestPosText)
    Sub Remove(ByVal Index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_BestPosText
End Interface

Public Interface EDI_BestPosTextCol
    Inherits _EDI_BestPosTextCol
End Interface

End Namespace
