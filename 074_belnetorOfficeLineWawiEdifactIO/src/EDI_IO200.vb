''' <summary>
''' EDIFACT record EDI_IO200: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IO200
    Inherits EdifactRecord

    ''' <summary>
    ''' Number widths differ within this record: IO_Belegezaehler and IO_Mengenart are Short (up to
    ''' 32767), whereas IO_Positionsnummer, IO_UposNummer, IO_Preisbasis, IO_Artikelvariante and
    ''' IO_Fehlernummer are Integer.
    ''' </summary>
    Public Property IO_Belegezaehler As Short
    Public Property IO_Positionsnummer As Integer
    Public Property IO_UposNummer As Integer
    Public Property IO_EAN As String
    Public Property IO_UPC As String
    Public Property IO_ArtikelnrKaeufer As String
    Public Property IO_ArtikelnrLieferant As String
    Public Property IO_Artikelbezeichnung1 As String
    Public Property IO_Artikelbezeichnung2 As String
    ''' <summary>
    ''' Quantity and prices are Double, so decimal prices are held only approximately in binary
    ''' floating point.
    ''' </summary>
    Public Property IO_Bestellmenge As Double
    Public Property IO_Mengeneinheit As String
    Public Property IO_Mengenart As Short
    Public Property IO_BruttoPreisPos As Double
    Public Property IO_NettoPreisPos As Double
    Public Property IO_NettoPreisStueck As Double
    Public Property IO_BruttoPreisStueck As Double
    Public Property IO_PreisEinheit As String
    Public Property IO_Preisbasis As Integer
    Public Property IO_Artikelvariante As Integer
    Public Property IO_Fehlernummer As Integer
    Public Property IO_Fehlertext As String

    ''' <summary>
    ''' The constructor calls Clear so that a new record starts with "" in every string and 0 in
    ''' every number.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets all declared values and leaves the inherited UserProperties as they are. A
    ''' newly added property needs a line here to be reset as well.
    ''' </summary>
    Public Overrides Sub Clear()
        IO_Belegezaehler = 0
        IO_Positionsnummer = 0
        IO_UposNummer = 0
        IO_EAN = ""
        IO_UPC = ""
        IO_ArtikelnrKaeufer = ""
        IO_ArtikelnrLieferant = ""
        IO_Artikelbezeichnung1 = ""
        IO_Artikelbezeichnung2 = ""
        IO_Bestellmenge = 0
        IO_Mengeneinheit = ""
        IO_Mengenart = 0
        IO_BruttoPreisPos = 0
        IO_NettoPreisPos = 0
        IO_NettoPreisStueck = 0
        IO_BruttoPreisStueck = 0
        IO_PreisEinheit = ""
        IO_Preisbasis = 0
        IO_Artikelvariante = 0
        IO_Fehlernummer = 0
        IO_Fehlertext = ""
    End Sub

End Class
