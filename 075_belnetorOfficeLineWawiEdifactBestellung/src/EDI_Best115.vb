''' <summary>
''' EDIFACT record EDI_Best115: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_Best115
    Inherits EdifactRecord

    Public Property BE115_Belegezaehler As Short
    Public Property BE115_ReferenzCode As String
    Public Property BE115_Referenznummer As String
    Public Property BE115_Beschreibung As String
    Public Property BE115_REFDATCODE As String
    Public Property BE115_REFDATUM As String
    Public Property BE115_Fehlernummer As Integer
    Public Property BE115_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        BE115_Belegezaehler = 0
        BE115_ReferenzCode = ""
        BE115_Referenznummer = ""
        BE115_Beschreibung = ""
        BE115_REFDATCODE = ""
        BE115_REFDATUM = ""
        BE115_Fehlernummer = 0
        BE115_Fehlertext = ""
    End Sub

End Class
