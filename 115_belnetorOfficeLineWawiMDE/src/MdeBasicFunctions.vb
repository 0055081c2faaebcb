' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBasicFunctions.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        Public Shared Function MDEPfad(man As Sagede.OfficeLine.Engine.Mandant) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function MDE_FUELLZEICHEN_TEXT(man As Sagede.OfficeLine.Engine.Mandant) As String
            Throw New NotImplementedException()
        End Function
        Public Property MDE_FUELLZEICHEN_MATCHCODE As String
        Public Shared Function PPSRueckmeldungstypBezeichnung(lTyp As MdeEnum.PPS_RUECK_TYPEN) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeProtokollAddRecord(man As Sagede.OfficeLine.Engine.Mandant, ByRef jobID As Integer, lProtokollTyp As MdeEnum.MDE_PROTOKOLL_TYPEN, machineID As String, mdeSessionID As Integer, mdeBelegId_long As Object, mdeBelegKennzeichen As String, mdeBelegArt As String, zielBelegkennzeichen As String, zielBelegart As String, belegID As Integer, belegnummer As String, belegdatum As Date, belegjahr As Short, empfaenger As String, matchcode As String, anzahl1 As Integer, anzahl2 As Integer, betrag As Decimal, betrag2 As Decimal, wkz As String, fehlerText As String) As Boolean
            If jobID = 0 Then jobID = MdeProtokoll.NeueJobID(man)
            MdeProtokoll.Schreiben(man, jobID, lProtokollTyp, machineID, mdeSessionID, mdeBelegId_long, mdeBelegKennzeichen, mdeBelegArt, zielBelegkennzeichen, zielBelegart,
                                   belegID, belegnummer, belegdatum, belegjahr, empfaenger, matchcode, anzahl1, anzahl2, betrag, betrag2, wkz, fehlerText)
            Return True
        End Function
        Public Shared Function FaGetVerursacherID(man As Sagede.OfficeLine.Engine.Mandant, faBelID As Integer, verursacherTyp As String) As Integer
            Throw New NotImplementedException()
        End Function
        Public Shared Function BelegartLagerbewegungsrichtung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Short
            Throw New NotImplementedException()
        End Function
        Public Shared Function KonvertMdeKonto(man As Sagede.OfficeLine.Engine.Mandant, empfaenger As String, konvertToKontoFormatMDE As Boolean) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function VorgangEkGetEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, vorID As Integer) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function VorgangVkGetEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, vorID As Integer) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeReplaceBezVersandeinheit(man As Sagede.OfficeLine.Engine.Mandant, expression As String) As String
            Throw New NotImplementedException()
        End Function
        ''' <summary>The article's picking bin (user field USER_PickplatzID of KHKArtikel, as the handhelds read it); 0 when none.</summary>
        Public Shared Function GetArtikelPickPlatzID(oMan As Sagede.OfficeLine.Engine.Mandant, sArtikel As String) As Integer
            Dim cmd = oMan.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT USER_PickplatzID FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @Artikel")
            cmd.AppendInParameter("Mandant", GetType(Short), oMan.Id)
            cmd.AppendInParameter("Artikel", GetType(String), sArtikel)
            Dim id = cmd.ExecuteScalar()
            Return If(id Is Nothing OrElse IsDBNull(id), 0, CInt(id))
        End Function
        Public Shared Function CheckDruckprozess(oMan As Sagede.OfficeLine.Engine.Mandant, lDruckprozess As Integer, nDrucktyp As Short, bAutoverarbeiten As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function CheckDruckprozesse(oMan As Sagede.OfficeLine.Engine.Mandant, bAutoverarbeiten As Boolean, oErrors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function DruckprozessOL(oMan As Sagede.OfficeLine.Engine.Mandant, sBelegkennzeichen As String, sFormularvariante As String, lErfassungsart As Sagede.OfficeLine.Wawi.Tools.Erfassungsart, bAutoverarbeiten As Boolean) As Integer
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
