''' <summary>
''' EDIFACT record EDI_BestPosText: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_BestPosText
    Inherits EdifactRecord

    Public Property BE_Text1 As String
    Public Property BE_Text2 As String
    Public Property BE_Text3 As String
    Public Property BE_Text4 As String
    Public Property BE_Text5 As String
    Public Property BE_PosNummer As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        BE_Text1 = ""
        BE_Text2 = ""
        BE_Text3 = ""
        BE_Text4 = ""
        BE_Text5 = ""
        BE_PosNummer = ""
    End Sub

End Class
