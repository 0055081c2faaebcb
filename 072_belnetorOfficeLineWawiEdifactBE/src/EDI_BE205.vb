''' <summary>
''' EDIFACT record EDI_BE205: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_BE205
    Inherits EdifactRecord

    ''' <summary>
    ''' Dates and times (DATUM, ZEIT and the DATUM_ and ZEITRAUM_ values) are plain strings, so
    ''' nothing here checks their format or range. POS_NR is the only numeric value apart from
    ''' Fehlernummer.
    ''' </summary>
    Public Property POS_NR As Short
    Public Property DAT_QUALIFIER As String
    Public Property DATUM As String
    Public Property ZEIT As String
    Public Property REF_CODE As String
    Public Property REF_NUMMER As String
    Public Property BESCHREIBUNG As String
    Public Property DAT_TYP_FORMAT As String
    Public Property ZEITRAUM_TAG As String
    Public Property ZEITRAUM_STD As String
    Public Property DATUM_KW_KW As String
    Public Property DATUM_KW As String
    Public Property DATUM_MO As String
    Public Property Fehlernummer As Integer
    Public Property FehlerText As String

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear sets the two numbers to 0 and every string to "", and keeps the inherited
    ''' UserProperties.
    ''' </summary>
    Public Overrides Sub Clear()
        POS_NR = 0
        DAT_QUALIFIER = ""
        DATUM = ""
        ZEIT = ""
        REF_CODE = ""
        REF_NUMMER = ""
        BESCHREIBUNG = ""
        DAT_TYP_FORMAT = ""
        ZEITRAUM_TAG = ""
        ZEITRAUM_STD = ""
        DATUM_KW_KW = ""
        DATUM_KW = ""
        DATUM_MO = ""
        Fehlernummer = 0
        FehlerText = ""
    End Sub

End Class
