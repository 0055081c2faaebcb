''' <summary>
''' EDIFACT record EDI_ZA200: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_ZA200
    Inherits EdifactRecord

    ''' <summary>
    ''' ZA_Belegezaehler is a Short, so it can only hold values from -32768 to 32767. Clear sets it
    ''' to 0.
    ''' </summary>
    Public Property ZA_Belegezaehler As Short
    ''' <summary>
    ''' Here the error state comes first in the record, and each of its names carries the ZA_
    ''' prefix, unlike Fehlernummer in the RI records. Code that reads it by name must use these
    ''' names.
    ''' </summary>
    Public Property ZA_Fehlernummer As Integer
    Public Property ZA_Fehlertext As String
    Public Property ZA_DOKTYP As String
    Public Property ZA_DOKNAME As String
    Public Property ZA_DOKNR As String
    ''' <summary>
    ''' Five numbered groups follow, 1 to 5, each with the same six values: ZA_KZBETRAG, ZA_BETRAG,
    ''' ZA_KZDATUM, ZA_DOKDATUM, ZA_REFERENZCODE and ZA_REFERENZNR. Only ZA_BETRAG is a Double; the
    ''' rest are text.
    ''' </summary>
    Public Property ZA_KZBETRAG1 As String
    Public Property ZA_BETRAG1 As Double
    Public Property ZA_KZDATUM1 As String
    ''' <summary>
    ''' The dates are kept as text, so nothing is parsed here and a date that was never set reads
    ''' "".
    ''' </summary>
    Public Property ZA_DOKDATUM1 As String
    Public Property ZA_REFERENZCODE1 As String
    Public Property ZA_REFERENZNR1 As String
    Public Property ZA_KZBETRAG2 As String
    Public Property ZA_BETRAG2 As Double
    Public Property ZA_KZDATUM2 As String
    Public Property ZA_DOKDATUM2 As String
    Public Property ZA_REFERENZCODE2 As String
    Public Property ZA_REFERENZNR2 As String
    Public Property ZA_KZBETRAG3 As String
    Public Property ZA_BETRAG3 As Double
    Public Property ZA_KZDATUM3 As String
    Public Property ZA_DOKDATUM3 As String
    Public Property ZA_REFERENZCODE3 As String
    Public Property ZA_REFERENZNR3 As String
    Public Property ZA_KZBETRAG4 As String
    Public Property ZA_BETRAG4 As Double
    Public Property ZA_KZDATUM4 As String
    Public Property ZA_DOKDATUM4 As String
    Public Property ZA_REFERENZCODE4 As String
    Public Property ZA_REFERENZNR4 As String
    Public Property ZA_KZBETRAG5 As String
    Public Property ZA_BETRAG5 As Double
    Public Property ZA_KZDATUM5 As String
    Public Property ZA_DOKDATUM5 As String
    Public Property ZA_REFERENZCODE5 As String
    Public Property ZA_REFERENZNR5 As String
    ''' <summary>
    ''' ZA_Memo is the last value and, like the other strings, resets to "".
    ''' </summary>
    Public Property ZA_Memo As String

    ''' <summary>
    ''' Clear in the constructor replaces the Nothing default of each String property with "".
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets all 37 values, for example ZA_BETRAG3 to 0 and ZA_REFERENZNR3 to "".
    ''' UserProperties from EdifactRecord is kept.
    ''' </summary>
    Public Overrides Sub Clear()
        ZA_Belegezaehler = 0
        ZA_Fehlernummer = 0
        ZA_Fehlertext = ""
        ZA_DOKTYP = ""
        ZA_DOKNAME = ""
        ZA_DOKNR = ""
        ZA_KZBETRAG1 = ""
        ZA_BETRAG1 = 0
        ZA_KZDATUM1 = ""
        ZA_DOKDATUM1 = ""
        ZA_REFERENZCODE1 = ""
        ZA_REFERENZNR1 = ""
        ZA_KZBETRAG2 = ""
        ZA_BETRAG2 = 0
        ZA_KZDATUM2 = ""
        ZA_DOKDATUM2 = ""
        ZA_REFERENZCODE2 = ""
        ZA_REFERENZNR2 = ""
        ZA_KZBETRAG3 = ""
        ZA_BETRAG3 = 0
        ZA_KZDATUM3 = ""
        ZA_DOKDATUM3 = ""
        ZA_REFERENZCODE3 = ""
        ZA_REFERENZNR3 = ""
        ZA_KZBETRAG4 = ""
        ZA_BETRAG4 = 0
        ZA_KZDATUM4 = ""
        ZA_DOKDATUM4 = ""
        ZA_REFERENZCODE4 = ""
        ZA_REFERENZNR4 = ""
        ZA_KZBETRAG5 = ""
        ZA_BETRAG5 = 0
        ZA_KZDATUM5 = ""
        ZA_DOKDATUM5 = ""
        ZA_REFERENZCODE5 = ""
        ZA_REFERENZNR5 = ""
        ZA_Memo = ""
    End Sub

End Class
