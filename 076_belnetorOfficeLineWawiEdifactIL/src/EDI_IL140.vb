''' <summary>
''' EDIFACT record EDI_IL140: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL140
    Inherits EdifactRecord

    Public Property IL_Belegezaehler As Short
    Public Property IL_VERSION As [String]
    Public Property IL_Transportart As [String]
    Public Property IL_Frachtfuehrer As [String]
    Public Property IL_Fehlernummer As Integer
    Public Property IL_Fehlertext As [String]

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_VERSION = ""
        IL_Transportart = ""
        IL_Frachtfuehrer = ""
        IL_Fehlernummer = 0
        IL_Fehlertext = ""
    End Sub

End Class
