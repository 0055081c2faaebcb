''' <summary>
''' EDIFACT record EDI_IO220: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IO220
    Inherits EdifactRecord

    Public Property IO_Belegezaehler As Short
    Public Property IO_LIEFERDATARTIKEL As String
    Public Property IO_Positionsnummer As Integer
    Public Property IO_Fehlernummer As Integer
    Public Property IO_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IO_Belegezaehler = 0
        IO_LIEFERDATARTIKEL = ""
        IO_Positionsnummer = 0
        IO_Fehlernummer = 0
        IO_Fehlertext = ""
    End Sub

End Class
