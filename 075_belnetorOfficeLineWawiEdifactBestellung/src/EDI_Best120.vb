''' <summary>
''' EDIFACT record EDI_Best120: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_Best120
    Inherits EdifactRecord

    ''' <summary>
    ''' All values except BE_AdressNummer and BE_Fehlernummer are strings, including texts and the
    ''' Memo. Nothing here limits their length or checks their content.
    ''' </summary>
    Public Property BE_ADRCode As String
    Public Property BE_ILN As String
    Public Property BE_Name1 As String
    Public Property BE_Name2 As String
    Public Property BE_Name3 As String
    Public Property BE_Strasse1 As String
    Public Property BE_Strasse2 As String
    Public Property BE_Strasse3 As String
    Public Property BE_Plz As String
    Public Property BE_Ort As String
    Public Property BE_Region As String
    Public Property BE_Land As String
    Public Property BE_Abteilung As String
    Public Property BE_Bearbeiter As String
    Public Property BE_API As String
    Public Property BE_KauferNR As String
    Public Property BE_RGempfNR As String
    Public Property BE_WarenempfNR As String
    Public Property BE_Lieferwoche As String
    Public Property BE_Kopftext As String
    Public Property BE_Fusstext As String
    Public Property BE_Memo As String
    Public Property BE_Referenzzeichen As String
    Public Property BE_LiefNR As String
    ''' <summary>
    ''' BE_AdressNummer and BE_Fehlernummer are the only Integer values in this record. Clear sets
    ''' both to 0, so a cleared record cannot be told apart from one set to 0 by the host.
    ''' </summary>
    Public Property BE_AdressNummer As Integer
    Public Property BE_Fehlernummer As Integer
    Public Property BE_FehlerText As String
    Public Property BE_Telefon As String
    Public Property BE_EMAIL As String

    ''' <summary>
    ''' Running Clear in the constructor gives each string "" rather than Nothing. Callers can then
    ''' test for an empty value with a plain comparison against "".
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets only the values declared in this class. The inherited UserProperties
    ''' collection, with its user-defined field values, is untouched. Any property added above needs
    ''' a matching reset line here.
    ''' </summary>
    Public Overrides Sub Clear()
        BE_ADRCode = ""
        BE_ILN = ""
        BE_Name1 = ""
        BE_Name2 = ""
        BE_Name3 = ""
        BE_Strasse1 = ""
        BE_Strasse2 = ""
        BE_Strasse3 = ""
        BE_Plz = ""
        BE_Ort = ""
        BE_Region = ""
        BE_Land = ""
        BE_Abteilung = ""
        BE_Bearbeiter = ""
        BE_API = ""
        BE_KauferNR = ""
        BE_RGempfNR = ""
        BE_WarenempfNR = ""
        BE_Lieferwoche = ""
        BE_Kopftext = ""
        BE_Fusstext = ""
        BE_Memo = ""
        BE_Referenzzeichen = ""
        BE_LiefNR = ""
        BE_AdressNummer = 0
        BE_Fehlernummer = 0
        BE_FehlerText = ""
        BE_Telefon = ""
        BE_EMAIL = ""
    End Sub

End Class
