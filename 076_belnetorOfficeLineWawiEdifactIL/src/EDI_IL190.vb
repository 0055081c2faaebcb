''' <summary>
''' EDIFACT record EDI_IL190: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL190
    Inherits EdifactRecord

    Public Property IL_Belegezaehler As Short
    Public Property IL_VERSION As String
    Public Property IL_HierarchieID As String
    Public Property IL_HierarchieStammID As String
    ''' <summary>
    ''' IL_AnzahlPackstuecke, IL_Mengebestellt, IL_MengeproVerpackung and
    ''' IL_AnzahlVerbraucherHandelseinheit are strings. Clear sets them to "" rather than 0, and
    ''' arithmetic on them must parse the text first.
    ''' </summary>
    Public Property IL_AnzahlPackstuecke As String
    Public Property IL_VerpackungsartBezeichnung As String
    Public Property IL_Mengebestellt As String
    Public Property IL_MengeproVerpackung As String
    Public Property IL_AnzahlVerbraucherHandelseinheit As String
    Public Property IL_Mengeneinheit As String
    ''' <summary>
    ''' IL_Mengenart is numeric (Short), unlike the quantities around it, so Clear sets it to 0.
    ''' </summary>
    Public Property IL_Mengenart As Short
    Public Property IL_Seriennummer As String
    Public Property IL_SSCCCode As String
    Public Property IL_Fehlernummer As Integer
    Public Property IL_Fehlertext As String

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Numeric fields go to 0 and all others to "". The inherited UserProperties stay untouched.
    ''' </summary>
    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_VERSION = ""
        IL_HierarchieID = ""
        IL_HierarchieStammID = ""
        IL_AnzahlPackstuecke = ""
        IL_VerpackungsartBezeichnung = ""
        IL_Mengebestellt = ""
        IL_MengeproVerpackung = ""
        IL_AnzahlVerbraucherHandelseinheit = ""
        IL_Mengeneinheit = ""
        IL_Mengenart = 0
        IL_Seriennummer = ""
        IL_SSCCCode = ""
        IL_Fehlernummer = 0
        IL_Fehlertext = ""
    End Sub

End Class
