''' <summary>
''' EDIFACT record EDI_IL145: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL145
    Inherits EdifactRecord

    Public Property IL_Belegezaehler As Short
    Public Property IL_VERSION As [String]
    Public Property IL_TextCode As [String]
    Public Property IL_Text1 As [String]
    Public Property IL_Text2 As [String]
    Public Property IL_Text3 As [String]
    Public Property IL_Text4 As [String]
    Public Property IL_Text5 As [String]
    Public Property IL_Fehlernummer As Integer
    Public Property IL_Fehlertext As [String]

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_VERSION = ""
        IL_TextCode = ""
        IL_Text1 = ""
        IL_Text2 = ""
        IL_Text3 = ""
        IL_Text4 = ""
        IL_Text5 = ""
        IL_Fehlernummer = 0
        IL_Fehlertext = ""
    End Sub

End Class
