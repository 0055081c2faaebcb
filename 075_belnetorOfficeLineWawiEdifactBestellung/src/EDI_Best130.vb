''' <summary>
''' EDIFACT record EDI_Best130: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_Best130
    Inherits EdifactRecord

    ''' <summary>
    ''' Every value except BE_Fehlernummer is a plain string with no checks on format or length.
    ''' </summary>
    Public Property BE_BEFOERDERNR As String
    Public Property BE_TRANSARTCODE As String
    Public Property BE_TRANSARTBEZ As String
    Public Property BE_TRANSMITTELCOD As String
    Public Property BE_TRANSMITTEL As String
    Public Property BE_FRACHTFUEHID As String
    Public Property BE_FRACHTFUEHNAME As String
    Public Property BE_LIEFERTRANSCO As String
    Public Property BE_LIEFTRANSBED1 As String
    Public Property BE_LIEFTRANSBED2 As String
    Public Property BE_LIEFERTRANSBZ As String
    Public Property BE_LIEFERORTID As String
    Public Property BE_LIEFERORT As String
    Public Property BE_Fehlernummer As Integer
    Public Property BE_FehlerText As String

    ''' <summary>
    ''' The constructor calls Clear, so a new record has "" in each string and 0 in BE_Fehlernummer.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets only the values declared here and keeps the inherited UserProperties. Add a
    ''' reset line for any new property.
    ''' </summary>
    Public Overrides Sub Clear()
        BE_BEFOERDERNR = ""
        BE_TRANSARTCODE = ""
        BE_TRANSARTBEZ = ""
        BE_TRANSMITTELCOD = ""
        BE_TRANSMITTEL = ""
        BE_FRACHTFUEHID = ""
        BE_FRACHTFUEHNAME = ""
        BE_LIEFERTRANSCO = ""
        BE_LIEFTRANSBED1 = ""
        BE_LIEFTRANSBED2 = ""
        BE_LIEFERTRANSBZ = ""
        BE_LIEFERORTID = ""
        BE_LIEFERORT = ""
        BE_Fehlernummer = 0
        BE_FehlerText = ""
    End Sub

End Class
