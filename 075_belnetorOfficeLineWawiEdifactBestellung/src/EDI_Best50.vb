''' <summary>
''' EDIFACT record EDI_Best50: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_Best50
    Inherits EdifactRecord

    Public Property BE_AbsenderBez As String
    Public Property BE_ErstellDatum As String
    Public Property BE_ErstellZeit As String
    Public Property BE_TestKZ As String
    Public Property BE_Passwort As String

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        BE_AbsenderBez = ""
        BE_ErstellDatum = ""
        BE_ErstellZeit = ""
        BE_TestKZ = ""
        BE_Passwort = ""
    End Sub

End Class
