''' <summary>
''' EDIFACT record EDI_RG130: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG130
    Inherits EdifactRecord

    Public Property TextCode As String
    Public Property Text1 As String
    Public Property Text2 As String
    Public Property Text3 As String
    Public Property Text4 As String
    Public Property Text5 As String
    Public Property Fehlernummer As Integer
    Public Property Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        TextCode = ""
        Text1 = ""
        Text2 = ""
        Text3 = ""
        Text4 = ""
        Text5 = ""
        Fehlernummer = 0
        Fehlertext = ""
    End Sub

End Class
