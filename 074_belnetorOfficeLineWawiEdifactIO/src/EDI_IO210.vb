''' <summary>
''' EDIFACT record EDI_IO210: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IO210
    Inherits EdifactRecord

    Public Property IO_Belegezaehler As Short
    Public Property IO_Textcode As String
    Public Property IO_Text1 As String
    Public Property IO_Text2 As String
    Public Property IO_Text3 As String
    Public Property IO_Text4 As String
    Public Property IO_Text5 As String
    Public Property IO_Positionsnummer As Integer
    Public Property IO_Fehlernummer As Integer
    Public Property IO_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IO_Belegezaehler = 0
        IO_Textcode = ""
        IO_Text1 = ""
        IO_Text2 = ""
        IO_Text3 = ""
        IO_Text4 = ""
        IO_Text5 = ""
        IO_Positionsnummer = 0
        IO_Fehlernummer = 0
        IO_Fehlertext = ""
    End Sub

End Class
