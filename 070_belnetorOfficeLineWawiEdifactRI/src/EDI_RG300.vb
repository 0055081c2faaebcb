''' <summary>
''' EDIFACT record EDI_RG300: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG300
    Inherits EdifactRecord

    Public Property Gesamtmenge As Double
    Public Property GesamtbetragBrutto As Double
    Public Property GesamtbetragNetto As Double
    Public Property AnzahlPositionen As Integer
    Public Property Fehlernummer As Integer
    Public Property FehlerText As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        Gesamtmenge = 0
        GesamtbetragBrutto = 0
        GesamtbetragNetto = 0
        AnzahlPositionen = 0
        Fehlernummer = 0
        FehlerText = ""
    End Sub

End Class
