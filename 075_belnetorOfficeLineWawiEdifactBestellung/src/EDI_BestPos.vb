''' <summary>
''' EDIFACT record EDI_BestPos: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_BestPos
    Inherits EdifactRecord

    ''' <summary>
    ''' BE_AuspraegungID and BE_Fehlernummer are Integer. BE_Mengenart, BE_UPosAnzeiger and
    ''' BE_UPosNummer are Short (-32768 to 32767). BE_PosNummer and BE_Preisbasis are strings, so no
    ''' numeric range or format applies to them.
    ''' </summary>
    Public Property BE_EAN As String
    Public Property BE_AuspraegungID As Integer
    Public Property BE_ArtikelnrLieferant As String
    Public Property BE_Artikelbezeichnung1 As String
    Public Property BE_Artikelbezeichnung2 As String
    Public Property BE_Mengeneinheit As String
    Public Property BE_Mengenart As Short
    ''' <summary>
    ''' BE_Menge and the price values are Double, so decimal quantities and prices are held only
    ''' approximately in binary floating point.
    ''' </summary>
    Public Property BE_Menge As Double
    Public Property BE_Preiseinheit As String
    Public Property BE_Preisbasis As String
    Public Property BE_Verpackung As String
    Public Property BE_Aktionsvariante As String
    Public Property BE_LiefDatArtikel As String
    Public Property BE_Memo As String
    Public Property BE_PosNummer As String
    Public Property BE_UPosAnzeiger As Short
    Public Property BE_UPosNummer As Short
    Public Property BE_UPC As String
    Public Property BE_ISBNNummer As String
    Public Property BE_NettopreisStueck As Double
    Public Property ABF_Einzelpreis As Double
    Public Property BE_Fehlernummer As Integer
    Public Property BE_FehlerText As String
    Public Property BE_ArtikelNummerKaeufer As String
    Public Property BE_PosMasseinheitEDIFACT As String
    Public Property BE_PosEANEDIFACT As String
    ''' <summary>
    ''' This value is a Double that Clear sets to 0. Dividing by it after a Clear yields Infinity or
    ''' NaN in Double arithmetic rather than raising an exception.
    ''' </summary>
    Public Property BE_PosUmrechnungEdifactMEBasisME As Double

    ''' <summary>
    ''' The constructor calls Clear, so a new position starts with "" in every string and 0 in every
    ''' number.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets each declared value, ABF_Einzelpreis included, and leaves the inherited
    ''' UserProperties intact. A property added above must also be reset here, or a reused position
    ''' keeps its previous value.
    ''' </summary>
    Public Overrides Sub Clear()
        BE_EAN = ""
        BE_AuspraegungID = 0
        BE_ArtikelnrLieferant = ""
        BE_Artikelbezeichnung1 = ""
        BE_Artikelbezeichnung2 = ""
        BE_Mengeneinheit = ""
        BE_Mengenart = 0
        BE_Menge = 0
        BE_Preiseinheit = ""
        BE_Preisbasis = ""
        BE_Verpackung = ""
        BE_Aktionsvariante = ""
        BE_LiefDatArtikel = ""
        BE_Memo = ""
        BE_PosNummer = ""
        BE_UPosAnzeiger = 0
        BE_UPosNummer = 0
        BE_UPC = ""
        BE_ISBNNummer = ""
        BE_NettopreisStueck = 0
        ABF_Einzelpreis = 0
        BE_Fehlernummer = 0
        BE_FehlerText = ""
        BE_ArtikelNummerKaeufer = ""
        BE_PosMasseinheitEDIFACT = ""
        BE_PosEANEDIFACT = ""
        BE_PosUmrechnungEdifactMEBasisME = 0
    End Sub

End Class
