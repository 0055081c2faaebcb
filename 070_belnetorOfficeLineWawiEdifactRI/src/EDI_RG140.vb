''' <summary>
''' EDIFACT record EDI_RG140: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG140
    Inherits EdifactRecord

    ''' <summary>
    ''' Mengenart is a Short while the other counters here are Integer, so values outside -32768 to
    ''' 32767 don't fit in it.
    ''' </summary>
    Public Property Key As String
    Public Property Code As String
    Public Property Kalkulatiosstufe As Integer
    Public Property Prozentsatz As Double
    Public Property Betrag As Double
    Public Property Beschreibung As String
    Public Property Menge As Double
    Public Property Mengeneinheit As String
    Public Property Mengenart As Short
    Public Property Basisbetrag As Double
    Public Property ediRate As Double
    Public Property MengeneinheitRate As String
    Public Property MwStSatz As Double
    Public Property Konditionsart As String
    Public Property Fehlernummer As Integer
    Public Property Fehlertext As String

    ''' <summary>
    ''' Running Clear from the constructor replaces the Nothing default of each String property with
    ''' "".
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' After Clear, Prozentsatz, Betrag and Menge are 0 and Key and Code are "". A real zero amount
    ''' therefore looks the same as one that was never set.
    ''' </summary>
    Public Overrides Sub Clear()
        Key = ""
        Code = ""
        Kalkulatiosstufe = 0
        Prozentsatz = 0
        Betrag = 0
        Beschreibung = ""
        Menge = 0
        Mengeneinheit = ""
        Mengenart = 0
        Basisbetrag = 0
        ediRate = 0
        MengeneinheitRate = ""
        MwStSatz = 0
        Konditionsart = ""
        Fehlernummer = 0
        Fehlertext = ""
    End Sub

End Class
