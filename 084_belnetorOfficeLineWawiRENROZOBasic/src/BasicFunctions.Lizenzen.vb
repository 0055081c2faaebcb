' Own package belnetor.OfficeLine.Wawi.RENROZO.Basic: licence queries of the extensions (asked of the host),
' serial number existence and release-state names.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.RENROZO.Basic

    Partial Public Class BasicFunctions

        ''' <summary>
        ''' These four texts are the application names handed unchanged to the host's licence
        ''' queries (Mandant.IsLicensed and EditLicense), so a changed text asks about a different
        ''' licence.
        ''' </summary>
        Public Const APP_PALETTENVERWALTUNG As String = "Palettenverwaltung"
        Public Const APP_CHARGENVERWALTUNG As String = "Chargenverwaltung"
        Public Const APP_PALETTENETIKETTIERUNG As String = "Palettenetikettierung"
        Public Const APP_SERIENNUMMERNVERWALTUNG As String = "Seriennummernverwaltung"

        ''' <summary>
        ''' Asks the host only and never shows a dialog, so it suits checks that must stay silent.
        ''' </summary>
        Public Shared Function HatLizenz(man As Mandant, application As String) As Boolean
            Return man.IsLicensed(application)
        End Function

        ''' <summary>The licence; when there is none the host's licence dialog is offered, and its answer counts.</summary>
        Public Shared Function HatLizenzDlg(man As Mandant, application As String) As Boolean
            ' A licensed application returns at once, so the licence dialog appears only after
            ' this check has failed.
            If man.IsLicensed(application) Then Return True
            ' The dialog's own answer is the result; the ApplicationStateInfo passed in is new and
            ' its messages are never read, so the caller gets only True or False.
            Return man.EditLicense(application, New ApplicationStateInfo())
        End Function

        ''' <summary>
        ''' Each wrapper below pairs one application constant with either the silent check or the
        ''' dialog check.
        ''' </summary>
        Public Shared Function HatLizenzPalettenverwaltung(man As Mandant) As Boolean
            Return HatLizenz(man, APP_PALETTENVERWALTUNG)
        End Function

        Public Shared Function HatLizenzPalettenverwaltungDlg(man As Mandant) As Boolean
            Return HatLizenzDlg(man, APP_PALETTENVERWALTUNG)
        End Function

        Public Shared Function HatLizenzChargenverwaltung(man As Mandant) As Boolean
            Return HatLizenz(man, APP_CHARGENVERWALTUNG)
        End Function

        Public Shared Function HatLizenzChargenverwaltungDlg(man As Mandant) As Boolean
            Return HatLizenzDlg(man, APP_CHARGENVERWALTUNG)
        End Function

        Public Shared Function HatLizenzPalettenetikettierung(man As Mandant) As Boolean
            Return HatLizenz(man, APP_PALETTENETIKETTIERUNG)
        End Function

        Public Shared Function HatLizenzPalettenetikettierungDlg(man As Mandant) As Boolean
            Return HatLizenzDlg(man, APP_PALETTENETIKETTIERUNG)
        End Function

        Public Shared Function HatLizenzSeriennummernverwaltung(man As Mandant) As Boolean
            Return HatLizenz(man, APP_SERIENNUMMERNVERWALTUNG)
        End Function

        Public Shared Function HatLizenzSeriennummernverwaltungDlg(man As Mandant) As Boolean
            Return HatLizenzDlg(man, APP_SERIENNUMMERNVERWALTUNG)
        End Function

        ''' <summary>Whether the serial number of the article variant is kept (abaSeriennummern).</summary>
        Public Shared Function SeriennummerExist(man As Mandant, artikel As String, auspraegungId As Integer, seriennummer As String) As Boolean
            ' Counts matching rows instead of loading them, and all four keys (company, article,
            ' variant id, serial) must match; the values go in as parameters, not into the SQL
            ' text.
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT COUNT(*) FROM abaSeriennummern WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Seriennummer = @SN")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Art", GetType(String), artikel)
            cmd.AppendInParameter("Ausp", GetType(Integer), auspraegungId)
            cmd.AppendInParameter("SN", GetType(String), seriennummer)
            ' A count of one or more means the serial exists, and no matching row gives False.
            Return CInt(cmd.ExecuteScalar()) > 0
        End Function

        ''' <summary>The name of a release state (abaFREIGABE_STATUS 0 open, 1 released, 2 locked), or its first letter.</summary>
        Public Shared Function FreigabeStatusBezeichnung(man As Mandant, freigabeStatus As Integer, shortValue As Boolean) As String
            ' Choose is 1-based, so the state is shifted by one: 0 gives "Offen", 1 "Freigegeben"
            ' and 2 "Gesperrt"; any other value, negative or above 2, makes Choose return Nothing.
            Dim name = Choose(freigabeStatus + 1, "Offen", "Freigegeben", "Gesperrt")
            ' An unknown state gives "" rather than an error; the man argument plays no part in
            ' the lookup.
            If name Is Nothing Then Return ""
            ' With shortValue only the first letter is returned, so 1 gives "F" and 2 gives "G".
            Return If(shortValue, CStr(name).Substring(0, 1), CStr(name))
        End Function

    End Class

End Namespace
