''' <summary>
''' EDIFACT record EDI_ZA300: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_ZA300
    Inherits EdifactRecord

    Public Property ZA_Belegezaehler As Short
    Public Property ZA_VERSION As String
    Public Property ZA_Fehlernummer As Integer
    Public Property ZA_Fehlertext As String
    Public Property ZA_Zahlbetrag As Double
    Public Property ZA_UeberwBetrag As Double
    Public Property ZA_BerichtBetrag As Double

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        ZA_Belegezaehler = 0
        ZA_VERSION = ""
        ZA_Fehlernummer = 0
        ZA_Fehlertext = ""
        ZA_Zahlbetrag = 0
        ZA_UeberwBetrag = 0
        ZA_BerichtBetrag = 0
    End Sub

End Class
