''' <summary>
''' EDIFACT record EDI_IL200: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL200
    Inherits EdifactRecord

    Public Property IL_Belegezaehler As Short
    Public Property IL_HierarchieID As String
    Public Property IL_HierarchieStammID As String
    Public Property IL_VERSION As String
    ''' <summary>
    ''' There are two separate Integer position numbers. Clear sets both to 0, so a record not yet
    ''' filled shows 0 in each.
    ''' </summary>
    Public Property IL_Positionsnummer As Integer
    Public Property IL_PosNummerAuftrag As Integer
    Public Property IL_EAN As String
    Public Property IL_UPC As String
    Public Property IL_ArtikelnummerKunde As String
    Public Property IL_ArtikelnummerLieferant As String
    Public Property IL_Artikelbezeichnung1 As String
    Public Property IL_Artikelbezeichnung2 As String
    ''' <summary>
    ''' IL_Menge and IL_Verkaufspreis are Double, a binary floating type, so decimal amounts such as
    ''' 0.1 are stored only approximately. IL_MengeJeGebinde below is text instead.
    ''' </summary>
    Public Property IL_Menge As Double
    Public Property IL_Mengeneinheit As String
    Public Property IL_Mengenart As Short
    Public Property IL_MengeJeGebinde As String
    Public Property IL_Verkaufspreis As Double
    Public Property IL_Artikelvarinate As Integer
    Public Property IL_Fehlernummer As Integer
    Public Property IL_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clears the hierarchy fields first, in declaration order. Every string ends as "" and every
    ''' number as 0, so a reused record carries nothing from its previous use apart from
    ''' UserProperties.
    ''' </summary>
    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_HierarchieID = ""
        IL_HierarchieStammID = ""
        IL_VERSION = ""
        IL_Positionsnummer = 0
        IL_PosNummerAuftrag = 0
        IL_EAN = ""
        IL_UPC = ""
        IL_ArtikelnummerKunde = ""
        IL_ArtikelnummerLieferant = ""
        IL_Artikelbezeichnung1 = ""
        IL_Artikelbezeichnung2 = ""
        IL_Menge = 0
        IL_Mengeneinheit = ""
        IL_Mengenart = 0
        IL_MengeJeGebinde = ""
        IL_Verkaufspreis = 0
        IL_Artikelvarinate = 0
        IL_Fehlernummer = 0
        IL_Fehlertext = ""
    End Sub

End Class
