''' <summary>
''' EDIFACT record EDI_RG120: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_RG120
    Inherits EdifactRecord

    ''' <summary>
    ''' Clear resets the text values to "" and the numeric values to 0, so a fresh or cleared record
    ''' holds no Nothing strings.
    ''' </summary>
    Public Property Waehrung As String
    Public Property MwStSatz As Double
    Public Property Zahlungsziel As String
    Public Property Valutadatum As String
    Public Property Faelligkeitsdatum As String
    Public Property Lieferbedingungen As String
    Public Property Valutatage As Integer
    Public Property SkontoDatum As String
    Public Property SkontoTage As Integer
    Public Property Konditionssperre As String
    Public Property Kennzeichensteuerbefreit As String
    Public Property Skontosatz As String
    Public Property Fehlernummer As Integer
    Public Property Fehlertext As String

    ''' <summary>
    ''' Calling Clear here gives each property its empty value from the start, instead of the type
    ''' default, which is Nothing for String.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets only the values of this record. UserProperties, held by EdifactRecord, is left
    ''' as it is.
    ''' </summary>
    Public Overrides Sub Clear()
        Waehrung = ""
        MwStSatz = 0
        Zahlungsziel = ""
        Valutadatum = ""
        Faelligkeitsdatum = ""
        Lieferbedingungen = ""
        Valutatage = 0
        SkontoDatum = ""
        SkontoTage = 0
        Konditionssperre = ""
        Kennzeichensteuerbefreit = ""
        Skontosatz = ""
        Fehlernummer = 0
        Fehlertext = ""
    End Sub

End Class
