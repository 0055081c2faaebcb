''' <summary>
''' EDIFACT record EDI_IV225: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IV225
    Inherits EdifactRecord

    Public Property IV_VERSION As System.String
    Public Property IV_MENGEN_QUALI As System.String
    Public Property IV_MENGE As System.String
    Public Property IV_ME As System.String
    Public Property IV_EAN_NR As System.String
    Public Property IV_Pos_Nummer As System.Int32
    Public Property IV_Fehlernummer As System.Int32
    Public Property IV_Fehlertext As System.String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IV_VERSION = ""
        IV_MENGEN_QUALI = ""
        IV_MENGE = ""
        IV_ME = ""
        IV_EAN_NR = ""
        IV_Pos_Nummer = 0
        IV_Fehlernummer = 0
        IV_Fehlertext = ""
    End Sub

End Class
