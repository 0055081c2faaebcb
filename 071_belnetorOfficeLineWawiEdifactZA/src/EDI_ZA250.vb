''' <summary>
''' EDIFACT record EDI_ZA250: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_ZA250
    Inherits EdifactRecord

    Public Property ZA_Belegezaehler As Short
    Public Property ZA_Fehlernummer As Integer
    Public Property ZA_Fehlertext As String
    Public Property ZA_Grund As String
    Public Property ZA_BETRAG As Double

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        ZA_Belegezaehler = 0
        ZA_Fehlernummer = 0
        ZA_Fehlertext = ""
        ZA_Grund = ""
        ZA_BETRAG = 0
    End Sub

End Class
