''' <summary>
''' EDIFACT record EDI_BE200: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_BE200
    Inherits EdifactRecord

    ''' <summary>
    ''' POS_NR, U_POS_NR, MENGEN_ART and POS_NR_AUFTRAG are Short, so they only hold -32768 to
    ''' 32767. A value such as 40000 from the host cannot be stored in them, while the Integer
    ''' Fehlernummer can take it.
    ''' </summary>
    Public Property POS_NR As Short
    Public Property U_POS_ANZEIGER As String
    Public Property U_POS_NR As Short
    Public Property U_POS_ZUORDNUNG As String
    Public Property EAN_NR As String
    Public Property UPC_NR As String
    Public Property BY_ARTIKEL_NR As String
    Public Property SU_ARTIKEL_NR As String
    Public Property ISBN_NR As String
    Public Property ARTIKEL_BEZ_1 As String
    Public Property ARTIKEL_BEZ_2 As String
    ''' <summary>
    ''' The quantities here and the amounts further down are Double, a binary floating-point type. A
    ''' decimal such as 0.1 is held only approximately, so a sum of several amounts can differ from
    ''' the exact decimal total in its last digits.
    ''' </summary>
    Public Property MENGE_BESTELL As Double
    Public Property MENGE_GRATIS As Double
    Public Property MENGEN_EINHEIT As String
    Public Property MENGEN_ART As Short
    Public Property LAGERFAEHIGKEIT As String
    Public Property ART_BEZ_TYP As String
    Public Property ART_EIGENSCH As String
    Public Property MENGE_QUALIF As String
    Public Property HANDLUNGSAUF As String
    Public Property POS_NR_AUFTRAG As Short
    Public Property EINHEIT_TYP As String
    Public Property STRUKTUR As String
    Public Property MENGE_GELIEF As Double
    Public Property LERRGUT As String
    Public Property POS_NETTO_BETR As Double
    Public Property POS_BRUTTO_BETR As Double
    Public Property POS_ZU_AB_GES As Double
    Public Property POS_STEUER_BETR As Double
    Public Property PFANDARTIKEL As String
    Public Property KHKArtikelnummer As String
    Public Property Fehlernummer As Integer
    Public Property FehlerText As String

    ''' <summary>
    ''' Running Clear here makes a new record start with "" in every string and 0 in every number,
    ''' the same state a reused record reaches after Clear.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets the Short, Double and Integer values to 0 and the strings to "". It leaves the
    ''' inherited UserProperties as they are. Every property added to the class needs a matching
    ''' line here so that no value leaks into the next use.
    ''' </summary>
    Public Overrides Sub Clear()
        POS_NR = 0
        U_POS_ANZEIGER = ""
        U_POS_NR = 0
        U_POS_ZUORDNUNG = ""
        EAN_NR = ""
        UPC_NR = ""
        BY_ARTIKEL_NR = ""
        SU_ARTIKEL_NR = ""
        ISBN_NR = ""
        ARTIKEL_BEZ_1 = ""
        ARTIKEL_BEZ_2 = ""
        MENGE_BESTELL = 0
        MENGE_GRATIS = 0
        MENGEN_EINHEIT = ""
        MENGEN_ART = 0
        LAGERFAEHIGKEIT = ""
        ART_BEZ_TYP = ""
        ART_EIGENSCH = ""
        MENGE_QUALIF = ""
        HANDLUNGSAUF = ""
        POS_NR_AUFTRAG = 0
        EINHEIT_TYP = ""
        STRUKTUR = ""
        MENGE_GELIEF = 0
        LERRGUT = ""
        POS_NETTO_BETR = 0
        POS_BRUTTO_BETR = 0
        POS_ZU_AB_GES = 0
        POS_STEUER_BETR = 0
        PFANDARTIKEL = ""
        KHKArtikelnummer = ""
        Fehlernummer = 0
        FehlerText = ""
    End Sub

End Class
