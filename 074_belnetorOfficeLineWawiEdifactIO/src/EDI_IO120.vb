''' <summary>
''' EDIFACT record EDI_IO120: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IO120
    Inherits EdifactRecord

    ''' <summary>
    ''' Every value carries the IO_ prefix and is an auto-implemented property with no checks.
    ''' IO_Belegezaehler is a Short (-32768 to 32767), while IO_Fehlernummer is an Integer.
    ''' </summary>
    Public Property IO_Belegezaehler As Short
    Public Property IO_Adresscode As String
    Public Property IO_ILN As String
    Public Property IO_Name1 As String
    Public Property IO_Name2 As String
    Public Property IO_Name3 As String
    Public Property IO_Strasse1 As String
    Public Property IO_Strasse2 As String
    Public Property IO_Strasse3 As String
    Public Property IO_Ort As String
    Public Property IO_Plz As String
    Public Property IO_Land As String
    Public Property IO_Bearbeiter As String
    Public Property IO_BerabeiterTel As String
    Public Property IO_BearbeiterFax As String
    Public Property IO_BearbeiterEmail As String
    Public Property IO_Abteilung As String
    Public Property IO_KaeuferNR As String
    Public Property IO_RGempfNR As String
    Public Property IO_LiefNR As String
    Public Property IO_WarenempfNR As String
    Public Property IO_Referenzzeichen As String
    Public Property IO_LieferantenNR As String
    Public Property IO_Fehlernummer As Integer
    Public Property IO_Fehlertext As String

    ''' <summary>
    ''' Clear runs in the constructor, so a new record holds "" in each string and 0 in both numbers
    ''' instead of Nothing.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Clear resets only the IO_ values declared here. The inherited UserProperties keep their
    ''' contents. Any property added to the class needs its reset here too, or a reused record
    ''' carries the old value forward.
    ''' </summary>
    Public Overrides Sub Clear()
        IO_Belegezaehler = 0
        IO_Adresscode = ""
        IO_ILN = ""
        IO_Name1 = ""
        IO_Name2 = ""
        IO_Name3 = ""
        IO_Strasse1 = ""
        IO_Strasse2 = ""
        IO_Strasse3 = ""
        IO_Ort = ""
        IO_Plz = ""
        IO_Land = ""
        IO_Bearbeiter = ""
        IO_BerabeiterTel = ""
        IO_BearbeiterFax = ""
        IO_BearbeiterEmail = ""
        IO_Abteilung = ""
        IO_KaeuferNR = ""
        IO_RGempfNR = ""
        IO_LiefNR = ""
        IO_WarenempfNR = ""
        IO_Referenzzeichen = ""
        IO_LieferantenNR = ""
        IO_Fehlernummer = 0
        IO_Fehlertext = ""
    End Sub

End Class
