''' <summary>
''' EDIFACT record EDI_IL210: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL210
    Inherits EdifactRecord

    Public Property IL_Belegezaehler As Short
    Public Property IL_HierarchieID As String
    Public Property IL_HierarchieStammID As String
    Public Property IL_VERSION As String
    Public Property IL_Datum As String
    Public Property IL_ReferenzCode As String
    Public Property IL_Referenznummer As String
    Public Property IL_Fehlernummer As Integer
    Public Property IL_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_HierarchieID = ""
        IL_HierarchieStammID = ""
        IL_VERSION = ""
        IL_Datum = ""
        IL_ReferenzCode = ""
        IL_Referenznummer = ""
        IL_Fehlernummer = 0
        IL_Fehlertext = ""
    End Sub

End Class
