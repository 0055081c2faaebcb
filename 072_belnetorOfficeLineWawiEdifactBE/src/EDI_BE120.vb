''' <summary>
''' EDIFACT record EDI_BE120: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_BE120
    Inherits EdifactRecord

    ''' <summary>
    ''' Each value is an auto-implemented property, so the host and the converter read and write it
    ''' directly, with no checks on length, format or content. Because New runs Clear, no string
    ''' here ever starts out as Nothing.
    ''' </summary>
    Public Property ADR_CODE As String
    Public Property ILN As String
    Public Property DUNS_CODE As String
    Public Property INTERNE_KD_ID As String
    Public Property INTERNE_LF_ID As String
    Public Property UID_NUMMER As String
    Public Property NAME_1 As String
    Public Property NAME_2 As String
    Public Property NAME_3 As String
    Public Property STR_1 As String
    Public Property STR_2 As String
    Public Property STR_3 As String
    Public Property ORT As String
    Public Property REGION As String
    Public Property PLZ As String
    Public Property LAND As String
    Public Property ABTEILUNG As String
    Public Property BEARBEITER As String
    Public Property BEAR_TELEFON As String
    Public Property BEAR_FAX As String
    Public Property BEAR_EMAIL As String
    Public Property BEAR_X400 As String
    Public Property ZUS_PARTNER_ID As String
    Public Property ABLADESTELLE As String
    Public Property WERK As String
    Public Property KONTO_NR As String
    Public Property BLZ As String
    Public Property BEARB_FUNKTION As String
    Public Property BEARB_TELEX As String
    Public Property BANK_NAME As String
    Public Property BANK_ORT As String
    Public Property KONTOINHABER As String
    Public Property PARTY_QUALIF As String
    Public Property FISKAL_NUMMER As String
    Public Property KHKKonto As String
    ''' <summary>
    ''' Fehlernummer is the only numeric value in this record. Clear sets it to 0 and FehlerText to
    ''' an empty string, so a cleared record carries neither.
    ''' </summary>
    Public Property Fehlernummer As Integer
    Public Property FehlerText As String

    ''' <summary>
    ''' Calling Clear from the constructor gives a fresh record "" for every string and 0 for
    ''' Fehlernummer instead of Nothing. Callers can then compare or concatenate values at once,
    ''' without null checks.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Only the values declared in this class are reset. The UserProperties collection inherited
    ''' from EdifactRecord is left untouched, so user-defined field values survive a Clear. A new
    ''' property needs its own reset line here, or a reused record keeps the previous value.
    ''' </summary>
    Public Overrides Sub Clear()
        ADR_CODE = ""
        ILN = ""
        DUNS_CODE = ""
        INTERNE_KD_ID = ""
        INTERNE_LF_ID = ""
        UID_NUMMER = ""
        NAME_1 = ""
        NAME_2 = ""
        NAME_3 = ""
        STR_1 = ""
        STR_2 = ""
        STR_3 = ""
        ORT = ""
        REGION = ""
        PLZ = ""
        LAND = ""
        ABTEILUNG = ""
        BEARBEITER = ""
        BEAR_TELEFON = ""
        BEAR_FAX = ""
        BEAR_EMAIL = ""
        BEAR_X400 = ""
        ZUS_PARTNER_ID = ""
        ABLADESTELLE = ""
        WERK = ""
        KONTO_NR = ""
        BLZ = ""
        BEARB_FUNKTION = ""
        BEARB_TELEX = ""
        BANK_NAME = ""
        BANK_ORT = ""
        KONTOINHABER = ""
        PARTY_QUALIF = ""
        FISKAL_NUMMER = ""
        KHKKonto = ""
        Fehlernummer = 0
        FehlerText = ""
    End Sub

End Class
