''' <summary>
''' EDIFACT record EDI_IL240: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL240
    Inherits EdifactRecord

    Public Property IL_Belegezaehler As Short
    Public Property IL_VERSION As String
    ''' <summary>
    ''' IL_Liefertermin is held as a string, not a Date. Clear sets it to "", and no date format is
    ''' checked when it is assigned.
    ''' </summary>
    Public Property IL_Liefertermin As String
    Public Property IL_LieferanschriftName1 As String
    Public Property IL_LieferanschriftName2 As String
    Public Property IL_LieferanschriftName3 As String
    Public Property IL_LieferanschriftStrasse1 As String
    Public Property IL_LieferanschriftStrasse2 As String
    Public Property IL_LieferanschriftStrasse3 As String
    Public Property IL_LieferanschriftOrt As String
    Public Property IL_LieferanschriftPlz As String
    Public Property IL_LieferanschriftLand As String
    Public Property IL_Fehlernummer As Integer
    Public Property IL_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Resets every name, street and place field. Writing a shorter address into a reused record
    ''' therefore leaves no stale IL_LieferanschriftName3 or IL_LieferanschriftStrasse3 from the
    ''' previous one.
    ''' </summary>
    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_VERSION = ""
        IL_Liefertermin = ""
        IL_LieferanschriftName1 = ""
        IL_LieferanschriftName2 = ""
        IL_LieferanschriftName3 = ""
        IL_LieferanschriftStrasse1 = ""
        IL_LieferanschriftStrasse2 = ""
        IL_LieferanschriftStrasse3 = ""
        IL_LieferanschriftOrt = ""
        IL_LieferanschriftPlz = ""
        IL_LieferanschriftLand = ""
        IL_Fehlernummer = 0
        IL_Fehlertext = ""
    End Sub

End Class
