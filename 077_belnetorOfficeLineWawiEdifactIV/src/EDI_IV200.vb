''' <summary>
''' EDIFACT record EDI_IV200: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IV200
    Inherits EdifactRecord

    Public Property IV_VERSION As System.String
    ''' <summary>
    ''' IV_Pos_Nummer is an Int32, while the three IV_U_POS fields after it are strings. Their
    ''' values are kept as text and not checked as numbers.
    ''' </summary>
    Public Property IV_Pos_Nummer As System.Int32
    Public Property IV_U_POS_ANZEIGER As System.String
    Public Property IV_U_POS_NR As System.String
    Public Property IV_U_POS_ZUORDNUNG As System.String
    Public Property IV_EAN_NR As System.String
    Public Property IV_UPC_NR As System.String
    Public Property IV_BY_ARTIKEL_NR As System.String
    Public Property IV_SU_ARTIKEL_NR As System.String
    Public Property IV_ISBN_NR As System.String
    Public Property IV_Artikelbezeichnung1 As System.String
    Public Property IV_Artikelbezeichnung2 As System.String
    ''' <summary>
    ''' IV_MENGE_BESTELL, IV_MENGE_GRATIS and IV_MENGE_GELIEF are Double, while IV_MENGE_QUALIF is
    ''' text and IV_MENGEN_ART is an Int16.
    ''' </summary>
    Public Property IV_MENGE_BESTELL As System.Double
    Public Property IV_MENGEN_EINHEIT As System.String
    Public Property IV_MENGEN_ART As System.Int16
    Public Property IV_MENGE_GRATIS As System.Double
    Public Property IV_MENGE_GELIEF As System.Double
    Public Property IV_MENGE_QUALIF As System.String
    Public Property IV_Fehlernummer As System.Int32
    Public Property IV_Fehlertext As System.String

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Sets the strings to "" and sets the three Double quantities, the Int16 and both Int32 fields
    ''' to 0.
    ''' </summary>
    Public Overrides Sub Clear()
        IV_VERSION = ""
        IV_Pos_Nummer = 0
        IV_U_POS_ANZEIGER = ""
        IV_U_POS_NR = ""
        IV_U_POS_ZUORDNUNG = ""
        IV_EAN_NR = ""
        IV_UPC_NR = ""
        IV_BY_ARTIKEL_NR = ""
        IV_SU_ARTIKEL_NR = ""
        IV_ISBN_NR = ""
        IV_Artikelbezeichnung1 = ""
        IV_Artikelbezeichnung2 = ""
        IV_MENGE_BESTELL = 0
        IV_MENGEN_EINHEIT = ""
        IV_MENGEN_ART = 0
        IV_MENGE_GRATIS = 0
        IV_MENGE_GELIEF = 0
        IV_MENGE_QUALIF = ""
        IV_Fehlernummer = 0
        IV_Fehlertext = ""
    End Sub

    ''' <summary>
    ''' Clear_pos does nothing besides calling Clear, so both leave the record in the same state and
    ''' callers may use either name.
    ''' </summary>
    Public Sub Clear_pos()
        Clear()
    End Sub

End Class
