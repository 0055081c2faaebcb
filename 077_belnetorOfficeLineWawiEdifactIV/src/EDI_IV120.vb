''' <summary>
''' EDIFACT record EDI_IV120: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IV120
    Inherits EdifactRecord

    ''' <summary>
    ''' Every property is a System.String except IV_Fehlernummer, an Int32. Unlike the IL records,
    ''' there is no Belegezaehler field here.
    ''' </summary>
    Public Property IV_VERSION As System.String
    Public Property IV_ADRCode As System.String
    Public Property IV_ILN As System.String
    Public Property IV_Name1 As System.String
    Public Property IV_Name2 As System.String
    Public Property IV_Name3 As System.String
    Public Property IV_Strasse1 As System.String
    Public Property IV_Strasse2 As System.String
    Public Property IV_Strasse3 As System.String
    Public Property IV_Plz As System.String
    Public Property IV_Ort As System.String
    Public Property IV_Region As System.String
    Public Property IV_Land As System.String
    Public Property IV_Abteilung As System.String
    Public Property IV_Bearbeiter As System.String
    Public Property IV_ZUS_PARTNER_ID As System.String
    Public Property IV_INTERNE_KD_ID As System.String
    Public Property IV_INTERNE_LF_ID As System.String
    Public Property IV_Fehlernummer As System.Int32
    Public Property IV_KTO As System.String
    Public Property IV_UIDNR As System.String
    Public Property IV_Fehlertext As System.String

    ''' <summary>
    ''' Runs Clear so each string starts as "" rather than Nothing before the converter assigns it.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Resets every declared field in declaration order. A field added to the class must be added
    ''' here too, or a reused record keeps its old value. UserProperties are not touched.
    ''' </summary>
    Public Overrides Sub Clear()
        IV_VERSION = ""
        IV_ADRCode = ""
        IV_ILN = ""
        IV_Name1 = ""
        IV_Name2 = ""
        IV_Name3 = ""
        IV_Strasse1 = ""
        IV_Strasse2 = ""
        IV_Strasse3 = ""
        IV_Plz = ""
        IV_Ort = ""
        IV_Region = ""
        IV_Land = ""
        IV_Abteilung = ""
        IV_Bearbeiter = ""
        IV_ZUS_PARTNER_ID = ""
        IV_INTERNE_KD_ID = ""
        IV_INTERNE_LF_ID = ""
        IV_Fehlernummer = 0
        IV_KTO = ""
        IV_UIDNR = ""
        IV_Fehlertext = ""
    End Sub

End Class
