''' <summary>
''' EDIFACT record EDI_RG200: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG200
    Inherits EdifactRecord

    ''' <summary>
    ''' Positionsnummer and Unterpositionsnummer are Integer and start at 0 after Clear, so 0 also
    ''' stands for a value that was not set.
    ''' </summary>
    Public Property Positionsnummer As Integer
    Public Property Unterpositionsnummer As Integer
    ''' <summary>
    ''' The article identifiers and descriptions are held as text, and Clear turns each of them into
    ''' "".
    ''' </summary>
    Public Property EAN_Fakturiereinheit As String
    Public Property UPC_Fakturiereinheit As String
    Public Property ArtikelnummerdesKunden As String
    Public Property ArtikelnummerdesLieferanten As String
    Public Property ProduktWarengruppe As String
    Public Property Artikelbezeichnung1 As String
    Public Property Artikelbezeichnung2 As String
    Public Property Artikelgroesse As String
    Public Property Artikelfarbe As String
    Public Property Artikelsorte As String
    Public Property ArtikelHandelsklasse As String
    ''' <summary>
    ''' The quantities are Double, so fractional amounts such as 2.5 are held as given. Mengenart,
    ''' next to them, is a Short.
    ''' </summary>
    Public Property BerechneteMenge As Double
    Public Property Mengeneinheit As String
    Public Property Mengenart As Short
    Public Property gelieferteMenge As Double
    Public Property GratisMenge As Double
    Public Property MengejeGebinde As Double
    ''' <summary>
    ''' Waehrung is text, while the rate and the prices that follow are Double values that Clear
    ''' resets to 0.
    ''' </summary>
    Public Property Waehrung As String
    Public Property MWStSatzdesArtikels As Double
    Public Property NettoStueckpreis As Double
    Public Property BruttoStueckpreis As Double
    Public Property VerkaufspreisjeEinheit As Double
    Public Property AktionspreisjeEinheit As Double
    Public Property KatalogListenpreisjeEinheit As Double
    ''' <summary>
    ''' Preisbasis is an Integer, unlike the Double prices around it, so it can hold only whole
    ''' numbers.
    ''' </summary>
    Public Property Preisbasis As Integer
    Public Property NettoWarenwert As Double
    Public Property BruttoWarenwert As Double
    Public Property Verkaufswert As Double
    Public Property Schwundbetrag As Double
    Public Property SummeArtikelzuUndAbschlaege As Double
    Public Property GesamtsteuerbetragjePosition As Double
    ''' <summary>
    ''' The Kennzeichen fields are strings that reset to "", not Booleans. Their meaning depends on
    ''' the text written into them.
    ''' </summary>
    Public Property KennzeichenLeergut As String
    Public Property AnzahlVerpackungen As Integer
    Public Property KennzeichenGebinde As String
    Public Property KennzeichenFakturiereinheit As String
    Public Property NummerderAktionsvariante As String
    Public Property Zolltarifnummer As String
    Public Property SerienNummer As String
    Public Property ChargenNummer As String
    Public Property KHKArtikelnummer As String
    ''' <summary>
    ''' Fehlernummer and Fehlertext close the record, and Clear sets them to 0 and "".
    ''' </summary>
    Public Property Fehlernummer As Integer
    Public Property Fehlertext As String

    ''' <summary>
    ''' Calling Clear here means a new record starts with "" in each String property rather than
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets the 44 values declared above in the order they are declared. It does not touch
    ''' UserProperties from EdifactRecord, so user-defined fields survive a Clear.
    ''' </summary>
    Public Overrides Sub Clear()
        Positionsnummer = 0
        Unterpositionsnummer = 0
        EAN_Fakturiereinheit = ""
        UPC_Fakturiereinheit = ""
        ArtikelnummerdesKunden = ""
        ArtikelnummerdesLieferanten = ""
        ProduktWarengruppe = ""
        Artikelbezeichnung1 = ""
        Artikelbezeichnung2 = ""
        Artikelgroesse = ""
        Artikelfarbe = ""
        Artikelsorte = ""
        ArtikelHandelsklasse = ""
        BerechneteMenge = 0
        Mengeneinheit = ""
        Mengenart = 0
        gelieferteMenge = 0
        GratisMenge = 0
        MengejeGebinde = 0
        Waehrung = ""
        MWStSatzdesArtikels = 0
        NettoStueckpreis = 0
        BruttoStueckpreis = 0
        VerkaufspreisjeEinheit = 0
        AktionspreisjeEinheit = 0
        KatalogListenpreisjeEinheit = 0
        Preisbasis = 0
        NettoWarenwert = 0
        BruttoWarenwert = 0
        Verkaufswert = 0
        Schwundbetrag = 0
        SummeArtikelzuUndAbschlaege = 0
        GesamtsteuerbetragjePosition = 0
        KennzeichenLeergut = ""
        AnzahlVerpackungen = 0
        KennzeichenGebinde = ""
        KennzeichenFakturiereinheit = ""
        NummerderAktionsvariante = ""
        Zolltarifnummer = ""
        SerienNummer = ""
        ChargenNummer = ""
        KHKArtikelnummer = ""
        Fehlernummer = 0
        Fehlertext = ""
    End Sub

End Class
