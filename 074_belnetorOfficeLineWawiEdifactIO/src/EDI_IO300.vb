''' <summary>
''' EDIFACT record EDI_IO300: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IO300
    Inherits EdifactRecord

    Public Property IO_Belegezaehler As Short
    Public Property IO_GESAMTMENGE As Double
    Public Property IO_GESAMTBETRAG As Double
    Public Property IO_ANZAHLPOS As Integer
    Public Property IO_Fehlernummer As Integer
    Public Property IO_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IO_Belegezaehler = 0
        IO_GESAMTMENGE = 0
        IO_GESAMTBETRAG = 0
        IO_ANZAHLPOS = 0
        IO_Fehlernummer = 0
        IO_Fehlertext = ""
    End Sub

End Class
