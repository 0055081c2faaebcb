' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBasicFunctions.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        ''' <summary>The add-on's folder: "Shared" under the Root of the newest version key of the ERP; "" without key or value.</summary>
        Public Shared Function MDEPfad(man As Sagede.OfficeLine.Engine.Mandant) As String
            Dim olKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Sage\Office Line")
            If olKey Is Nothing Then Return ""
            Dim version As String = Nothing
            For Each s As String In olKey.GetSubKeyNames()
                ' Version names are compared as decimals, as 036 picks the current version.
                If version Is Nothing OrElse CDec(s) >= CDec(version) Then version = s
            Next
            If version Is Nothing Then Return ""
            Dim root = CStr(olKey.OpenSubKey(version).GetValue("Root"))
            Return If(String.IsNullOrEmpty(root), "", root & "\Shared")
        End Function
        Public Shared Function MDE_FUELLZEICHEN_TEXT(man As Sagede.OfficeLine.Engine.Mandant) As String
            Throw New NotImplementedException()
        End Function
        Public Property MDE_FUELLZEICHEN_MATCHCODE As String
        ''' <summary>Name of a production feedback type; "" for a value outside the enum.</summary>
        Public Shared Function PPSRueckmeldungstypBezeichnung(lTyp As MdeEnum.PPS_RUECK_TYPEN) As String
            Select Case lTyp
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_AP : Return "Arbeitsplatz"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_AR : Return "Mitarbeiter"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_KO : Return "Komponente"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_FF : Return "Fremdfertigung"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_SS : Return "Stillstand"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_FM : Return "Fertigmeldung"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_GFM : Return "Gesamtfertigmeldung"
                Case MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_GFM2 : Return "Gesamtfertigmeldung mit Unterbaugruppen"
            End Select
            Return ""
        End Function
        Public Shared Function MdeProtokollAddRecord(man As Sagede.OfficeLine.Engine.Mandant, ByRef jobID As Integer, lProtokollTyp As MdeEnum.MDE_PROTOKOLL_TYPEN, machineID As String, mdeSessionID As Integer, mdeBelegId_long As Object, mdeBelegKennzeichen As String, mdeBelegArt As String, zielBelegkennzeichen As String, zielBelegart As String, belegID As Integer, belegnummer As String, belegdatum As Date, belegjahr As Short, empfaenger As String, matchcode As String, anzahl1 As Integer, anzahl2 As Integer, betrag As Decimal, betrag2 As Decimal, wkz As String, fehlerText As String) As Boolean
            If jobID = 0 Then jobID = MdeProtokoll.NeueJobID(man)
            MdeProtokoll.Schreiben(man, jobID, lProtokollTyp, machineID, mdeSessionID, mdeBelegId_long, mdeBelegKennzeichen, mdeBelegArt, zielBelegkennzeichen, zielBelegart,
                                   belegID, belegnummer, belegdatum, belegjahr, empfaenger, matchcode, anzahl1, anzahl2, betrag, betrag2, wkz, fehlerText)
            Return True
        End Function
        ''' <summary>The originator of the production order when it is of the type (e.g. the sales line for "VK"); 0 otherwise.</summary>
        Public Shared Function FaGetVerursacherID(man As Sagede.OfficeLine.Engine.Mandant, faBelID As Integer, verursacherTyp As String) As Integer
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT VerursacherID FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @FaBelID AND VerursacherTyp = @Typ")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), faBelID)
            cmd.AppendInParameter("Typ", GetType(String), If(verursacherTyp, ""))
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(cmd.ExecuteScalar())
        End Function
        ''' <summary>How documents of the MDE type move stock (abaMDEBelegarten.Bestandswirkung): 1 in, -1 out, 0 neither or unknown type.</summary>
        Public Shared Function BelegartLagerbewegungsrichtung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Short
            Dim art = MdeBelegarten.Laden(man, belegkennzeichen)
            Return If(art Is Nothing, 0S, art.BestandsWirkung)
        End Function
        ''' <summary>
        ''' The account with the identifier of its kind exchanged: konvertToKontoFormatMDE turns the company's identifiers
        ''' (MDE_KONTOART_IDENT_*_OL) into the MDE ones (D/K), else the MDE ones back; an account beginning with neither stays.
        ''' </summary>
        Public Shared Function KonvertMdeKonto(man As Sagede.OfficeLine.Engine.Mandant, empfaenger As String, konvertToKontoFormatMDE As Boolean) As String
            empfaenger = If(empfaenger, "")
            For Each paar In {({CStr(MdeEnum.MDE_KONTOART_IDENT_DEBITOR_OL(man)), MdeEnum.MDE_KONTOART_IDENT_DEBITOR_MDE}), ({CStr(MdeEnum.MDE_KONTOART_IDENT_KREDITOR_OL(man)), MdeEnum.MDE_KONTOART_IDENT_KREDITOR_MDE})}
                Dim von = paar(If(konvertToKontoFormatMDE, 0, 1)), nach = paar(If(konvertToKontoFormatMDE, 1, 0))
                If von <> "" AndAlso empfaenger.StartsWith(von, StringComparison.Ordinal) Then Return nach & empfaenger.Substring(von.Length)
            Next
            Return empfaenger
        End Function
        ''' <summary>The account of the purchase transaction; "" when there is none.</summary>
        Public Shared Function VorgangEkGetEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, vorID As Integer) As String
            Return VorgangEmpfaenger(man, "KHKEKVorgaenge", vorID)
        End Function
        ''' <summary>The account of the sales transaction; "" when there is none.</summary>
        Public Shared Function VorgangVkGetEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, vorID As Integer) As String
            Return VorgangEmpfaenger(man, "KHKVKVorgaenge", vorID)
        End Function
        Private Shared Function VorgangEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, tabelle As String, vorID As Integer) As String
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT A0Empfaenger FROM " & tabelle & " WHERE Mandant = @Mandant AND VorID = @VorID")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("VorID", GetType(Integer), vorID)
            Return Sagede.Core.Tools.ConversionHelper.ToString(cmd.ExecuteScalar())
        End Function
        ''' <summary>
        ''' The expression with the company's names (properties 250203712, 250203713, 250203716 and 250203717 of KHKMandanten,
        ''' year 0) put in for $Versandeinheit$, $Versandeinheiten$, $Mischpalette$ and $Mischpaletten$, as the handhelds do it:
        ''' without a name for $Versandeinheit$ the expression stays as it is, the others fall back to their German words.
        ''' </summary>
        Public Shared Function MdeReplaceBezVersandeinheit(man As Sagede.OfficeLine.Engine.Mandant, expression As String) As String
            Dim eigenschaft = Function(id As Integer, standard As String) As String
                                  Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Wert FROM KHKMandanten WHERE Mandant = @Mandant AND Eigenschaft = @Eigenschaft AND Jahr = 0")
                                  cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
                                  cmd.AppendInParameter("Eigenschaft", GetType(Integer), id)
                                  Dim wert = Sagede.Core.Tools.ConversionHelper.ToString(cmd.ExecuteScalar())
                                  Return If(wert = "", standard, wert)
                              End Function
            Dim versandeinheit = eigenschaft(250203712, "")
            If versandeinheit = "" OrElse expression Is Nothing Then Return expression
            Return expression.Replace("$Versandeinheit$", versandeinheit).Replace("$Versandeinheiten$", eigenschaft(250203713, "Versandeinheiten")) _
                .Replace("$Mischpalette$", eigenschaft(250203716, "Mischpalette")).Replace("$Mischpaletten$", eigenschaft(250203717, "Mischpaletten"))
        End Function
        ''' <summary>The article's picking bin (user field USER_PickplatzID of KHKArtikel, as the handhelds read it); 0 when none.</summary>
        Public Shared Function GetArtikelPickPlatzID(oMan As Sagede.OfficeLine.Engine.Mandant, sArtikel As String) As Integer
            Dim cmd = oMan.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT USER_PickplatzID FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @Artikel")
            cmd.AppendInParameter("Mandant", GetType(Short), oMan.Id)
            cmd.AppendInParameter("Artikel", GetType(String), sArtikel)
            Dim id = cmd.ExecuteScalar()
            Return If(id Is Nothing OrElse IsDBNull(id), 0, CInt(id))
        End Function
        ''' <summary>
        ''' True when the host defines the print process with the print type. bAutoverarbeiten (called from the automatic
        ''' processing) changes nothing here: the engine shows no messages either way.
        ''' </summary>
        Public Shared Function CheckDruckprozess(oMan As Sagede.OfficeLine.Engine.Mandant, lDruckprozess As Integer, nDrucktyp As Short, bAutoverarbeiten As Boolean) As Boolean
            Return lDruckprozess <> 0 AndAlso Sagede.OfficeLine.Wawi.Tools.Vorgangsbedruckung.Existiert(oMan, lDruckprozess, nDrucktyp)
        End Function
        ''' <summary>
        ''' True when every ERP document kind that open MDE documents build and print (abaMdeBelege.ZielbelegDrucken) has a
        ''' print process of the host; each kind without one is reported.
        ''' </summary>
        Public Shared Function CheckDruckprozesse(oMan As Sagede.OfficeLine.Engine.Mandant, bAutoverarbeiten As Boolean, oErrors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Boolean
            Dim cmd = oMan.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT DISTINCT b.BelegKennzeichen, ISNULL(a.IstEKBeleg, 0) AS IstEKBeleg FROM abaMdeBelege b LEFT JOIN abaMDEBelegarten a ON a.Kennzeichen = b.MdeBelegKennzeichen" &
                                                                              " WHERE b.Mandant = @Mandant AND b.IstVerarbeitet = 0 AND b.IstSollBeleg = 0 AND ISNULL(b.ZielbelegDrucken, 0) <> 0")
            cmd.AppendInParameter("Mandant", GetType(Short), oMan.Id)
            Dim arten As New List(Of Tuple(Of String, Boolean))
            Using r = cmd.ExecuteReader()
                While r.Read()
                    arten.Add(Tuple.Create(MdeBeleg.Text(r, "BelegKennzeichen"), r.GetInt16("IstEKBeleg") <> 0))
                End While
            End Using
            Dim ok = True
            For Each art In arten
                If DruckprozessOL(oMan, art.Item1, "", If(art.Item2, Sagede.OfficeLine.Wawi.Tools.Erfassungsart.Einkauf, Sagede.OfficeLine.Wawi.Tools.Erfassungsart.Verkauf), bAutoverarbeiten) <> 0 Then Continue For
                oErrors.AppendError(60, "Für die Belegart " & art.Item1 & " ist kein Druckprozess eingetragen")
                ok = False
            Next
            Return ok
        End Function
        ''' <summary>
        ''' The host's print process for documents of the ERP kind (purchase from Erfassungsart.Einkauf on); 0 when none.
        ''' sFormularvariante is not used.
        ''' </summary>
        Public Shared Function DruckprozessOL(oMan As Sagede.OfficeLine.Engine.Mandant, sBelegkennzeichen As String, sFormularvariante As String, lErfassungsart As Sagede.OfficeLine.Wawi.Tools.Erfassungsart, bAutoverarbeiten As Boolean) As Integer
            Dim art = If(lErfassungsart >= Sagede.OfficeLine.Wawi.Tools.Erfassungsart.Einkauf, OLAbfITool90.AbfErfassungsart.olEinkauf, OLAbfITool90.AbfErfassungsart.olVerkauf)
            Return Sagede.OfficeLine.Wawi.Tools.Vorgangsbedruckung.DruckprozessID(oMan, art, sBelegkennzeichen)
        End Function
        ''' <summary>The print process for the ERP kind (the MDE type's standard kind when none is given); nTypBelegkennzeichen 1 sales, 2 purchase.</summary>
        Public Shared Function DruckprozessOL(oMan As Sagede.OfficeLine.Engine.Mandant, sMdeBelegKennzeichen As String, sBelegkennzeichen As String, nTypBelegkennzeichen As Short, sFormularvariante As String) As Integer
            If String.IsNullOrEmpty(sBelegkennzeichen) Then sBelegkennzeichen = If(MdeBelegarten.Laden(oMan, sMdeBelegKennzeichen)?.StandardBelegartKennzeichen, "")
            Return DruckprozessOL(oMan, sBelegkennzeichen, sFormularvariante, If(nTypBelegkennzeichen = 2, Sagede.OfficeLine.Wawi.Tools.Erfassungsart.Einkauf, Sagede.OfficeLine.Wawi.Tools.Erfassungsart.Verkauf), False)
        End Function

    End Class

End Namespace
