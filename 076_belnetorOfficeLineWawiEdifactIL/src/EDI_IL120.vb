''' <summary>
''' EDIFACT record EDI_IL120: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IL120
    Inherits EdifactRecord

    ''' <summary>
    ''' IL_Belegezaehler is a Short, so a count above 32767 cannot be stored. It and IL_Fehlernummer
    ''' are the only numeric fields, and Clear sets both to 0.
    ''' </summary>
    Public Property IL_Belegezaehler As Short
    ''' <summary>
    ''' [String] is the escaped type name and is the same type as String.
    ''' </summary>
    Public Property IL_VERSION As [String]
    Public Property IL_Adresscode As [String]
    Public Property IL_ILN As [String]
    Public Property IL_Name1 As [String]
    Public Property IL_Name2 As [String]
    Public Property IL_Name3 As [String]
    Public Property IL_Strasse1 As [String]
    Public Property IL_Strasse2 As [String]
    Public Property IL_Strasse3 As [String]
    Public Property IL_Ort As [String]
    Public Property IL_Plz As [String]
    Public Property IL_Land As [String]
    Public Property IL_UmsatzsteuerID As [String]
    Public Property IL_Steuernummer As [String]
    Public Property IL_InterneID As [String]
    Public Property IL_ExterneID As [String]
    Public Property IL_Abteilung As [String]
    Public Property IL_Bearbeiter As [String]
    Public Property IL_Telefon As [String]
    Public Property IL_Fehlernummer As Integer
    Public Property IL_KTO As [String]
    Public Property IL_Fehlertext As [String]
    Public Property IL_BerabeiterTel As [String]
    Public Property IL_BearbeiterFax As [String]
    Public Property IL_BearbeiterEmail As [String]

    ''' <summary>
    ''' Calling Clear here gives a new record "" in each string field. A reader that runs before the
    ''' converter fills a field therefore gets an empty string instead of Nothing.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Resets every declared property in declaration order. A property added to the class must also
    ''' be reset here, or a reused record keeps its old value. The inherited UserProperties are left
    ''' as they are.
    ''' </summary>
    Public Overrides Sub Clear()
        IL_Belegezaehler = 0
        IL_VERSION = ""
        IL_Adresscode = ""
        IL_ILN = ""
        IL_Name1 = ""
        IL_Name2 = ""
        IL_Name3 = ""
        IL_Strasse1 = ""
        IL_Strasse2 = ""
        IL_Strasse3 = ""
        IL_Ort = ""
        IL_Plz = ""
        IL_Land = ""
        IL_UmsatzsteuerID = ""
        IL_Steuernummer = ""
        IL_InterneID = ""
        IL_ExterneID = ""
        IL_Abteilung = ""
        IL_Bearbeiter = ""
        IL_Telefon = ""
        IL_Fehlernummer = 0
        IL_KTO = ""
        IL_Fehlertext = ""
        IL_BerabeiterTel = ""
        IL_BearbeiterFax = ""
        IL_BearbeiterEmail = ""
    End Sub

End Class
