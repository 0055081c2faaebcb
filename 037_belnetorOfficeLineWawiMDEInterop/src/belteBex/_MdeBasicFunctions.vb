Imports belnetor.OfficeLine.Wawi.MDE.Interop
Imports obvetorObjektIMDE90
Imports System.Runtime.InteropServices


Namespace Global.belteBex
'Deklaration des Interfaces für MdeBasicFunctions
<ComImport()>
<ComVisible(True)>
<Guid("1B16158A-E7BF-4026-A8DA-94EBB8D74BF0")>
Public Interface _MdeBasicFunctions

#Region "Erstellungs-Methoden, die nach gssMDE_... mit ByRef Parametern aufgerufen werden müssen"

	''' <summary>
	''' Edit license for this module
	''' </summary>
	''' <param name="oMan">The mandanten object</param>
	<ComVisible(True)>
	<DispId(1610809354)>
	Sub LicenseEdit(oMan As OLSysIInterop90.Mandant, lSecurityApp As SECURITY_APPS, oErrors As OLSysIInterop90.ErrorCollection)

	''' <summary>
	''' Prüft ob die Lizenz gültig ist.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809355)>
	Function bLicValid(oMan As OLSysIInterop90.Mandant, lSecurityApp As SECURITY_APPS, <MarshalAs(UnmanagedType.IDispatch)> oAddIn As Object, bSilentValidation As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean

	''' <summary>
	''' Prüft die Lizenz ob das AddIn verwendet werden kann (Überprüfung durch Sagde).
	''' </summary>
	''' <param name="oMan">The mandanten object</param>
	''' <param name="sLibrary">Name der DLL das aufgerufen wird</param>
	<ComVisible(True)>
	<DispId(1610809356)>
	Function gbAddInExist(oMan As OLSysIInterop90.Mandant, sLibrary As String) As Boolean

	''' <summary>
	''' Hat Lizenz für Chargenverwaltung
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809357)>
	Function gbHatChargenverwaltung() As Boolean

	''' <summary>
	''' Hat Lizenz für Palettenverwaltung
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809358)>
	Function gbHatPalettenverwaltung() As Boolean

	''' <summary>
	''' Prüfen, ob Lizenz für die Palettenverwaltung vorhanden ist
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809359)>
	Function gbHatPalettenLizenz(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean


	''' <summary>
	''' Because the interface is ComImport, members are laid out in declaration order, so moving,
	''' inserting or removing one breaks callers bound to that order. Late-bound callers find
	''' members by DispId, so keep every value unchanged. Returns an IDispatch, which callers can
	''' only use late-bound.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809360)>
	Function goPosGetPaletten(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As <MarshalAs(UnmanagedType.IDispatch)> Object


	''' <summary>
	''' Same contract as goPosGetPaletten, but starts from a storage-place booking instead of a
	''' document position.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809361)>
	Function goLagerPlatzBuchungGetPaletten(oMan As OLSysIInterop90.Mandant, oLagerPlatzBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As <MarshalAs(UnmanagedType.IDispatch)> Object

	''' <summary>
	''' Pfad der MDE Programme in der Registry aus LOL2000 auslesen
	''' </summary>
	''' <param name="oMan">The mandanten object</param>
	''' <returns>Das Verzeichnis der MDE Programme als String</returns>
	''' <remarks>Klasse mdePubValues_clsAddIn</remarks>	
	<ComVisible(True)>
	<DispId(1610809362)>
	Function gsMDEPfad(oMan As OLSysIInterop90.Mandant) As String

	''' <summary>
	''' Prüfen, ob Id's für die Vorgangsbedruckung eingetragen sind
	''' </summary>
	''' <param name="oMan">The mandanten object</param>
	''' <param name="bAutoVerarbeiten">Wird gbCheckDruckprozess aus gbMdeAutomatischeVerarbeitung aufgerufen TRUE, sonst FALSE</param>
	''' <returns>Wenn IDs für die Vorgangsbedruckung vorhanden sind TRUE, sonst FALSE</returns>
	<ComVisible(True)>
	<DispId(1610809363)>
	Function gbCheckDruckprozesse(oMan As OLSysIInterop90.Mandant, bAutoVerarbeiten As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean

	''' <param name="oMan">The mandanten object</param>
	''' <param name="bAutoVerarbeiten">Logische Variable, welche angibt ob der Prozess automatisiert ist (TRUE) oder nicht (FALSE)</param>
	''' <returns>Wenn IDs für die Vorgangsbedruckung vorhanden sind TRUE, sonst FALSE</returns>
	<ComVisible(True)>
	<DispId(1610809364)>
	Function gbCheckDruckprozess(oMan As OLSysIInterop90.Mandant, lDruckprozess As Integer, nDrucktyp As Short, bAutoVerarbeiten As Boolean) As Boolean

	''' <summary>
	''' Findet zu gegebenem Belegkennung + Belegart
	''' Die ID der Druck-Prozessdefinition in den WaWi-globalen Grundeinstellungen (in LOL2000)
	''' </summary>
	''' <param name="oMan">The mandanten object</param>
	''' <param name="sBelegkennzeichen">Beleg-Kennzeichen, wie es in MDE definiert ist</param>
	''' <param name="sFormularvariante">Identifizierer des Formulars (zur Zeit nicht genutzt)</param>
	''' <param name="lErfassungsart">EK/VK (Doch mittlerweile interessiert MDE die Erfassungsart...?)</param>
	''' <returns>ID der entsprechenden Dokumentenvariante</returns>
	<ComVisible(True)>
	<DispId(1610809365)>
	Function glDruckprozessOL(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String, sFormularvariante As String, lErfassungsart As OLAbfITool90.AbfErfassungsart, bAutoVerarbeiten As Boolean) As Integer

	''' <summary>
	''' Findet zu gegebenem MDE-Beleg-Kennzeichen (+ BelegType: 1 = VK, 2 = EK)
	''' Die ID der Druck-Prozessdefinition in den WaWi-globalen Grundeinstellungen (in LOL2000)
	''' </summary>
	''' <returns>ID der entsprechenden Dokumentenvariante</returns>
	<ComVisible(True)>
	<DispId(1610809366)>
	Function glDruckprozessOLFromMdeBelegart(oMan As OLSysIInterop90.Mandant, sMdeBelegKennzeichen As String, sBelegkennzeichen As String, nTypBelegkennzeichen As Short, sFormularvariante As String) As Integer

#End Region

#Region "Datenfelder, Properties"

	''' <summary>
	''' Fuellzeichen
	''' </summary>
	<DispId(1745027080)>
	ReadOnly Property MDE_FUELLZEICHEN_MATCHCODE As String

#End Region

#Region "MDE-Belegziel & Quelle Kennzeichen und Lagerbewegungsart"

	''' <summary>
	''' A parameterised read-only property, which COM callers read with arguments like a function.
	''' These property DispIds sit in their own range, apart from the method DispIds.
	''' </summary>
	<ComVisible(True)>
	<DispId(1745027079)>
	ReadOnly Property gbAbfBelegartEK(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String) As Boolean

	<ComVisible(True)>
	<DispId(1745027078)>
	ReadOnly Property gbAbfBelegartVK(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String) As Boolean

	''' <summary>
	''' Checks a movement code given as sKennzeichen, which need not be a document code.
	''' </summary>
	<ComVisible(True)>
	<DispId(1745027077)>
	ReadOnly Property gbOLLagerbewegungsart(oMan As OLSysIInterop90.Mandant, sKennzeichen As String) As Boolean

	<ComVisible(True)>
	<DispId(1745027076)>
	ReadOnly Property gsAbfBelegartBezeichnung(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String) As String

#Region "PPS Rückmeldungen"

	''' <summary>
	''' Maps a feedback enum value to its code; glPPSRueckmeldungsTyp maps the code back again.
	''' </summary>
	<ComVisible(True)>
	<DispId(1745027075)>
	ReadOnly Property gsPPSRueckmeldungstypKennzeichen(lTyp As PPS_RUECK_TYPEN) As String

	<ComVisible(True)>
	<DispId(1745027074)>
	ReadOnly Property gsPPSRueckmeldungstypBezeichnung(lTyp As PPS_RUECK_TYPEN) As String

	''' <summary>
	''' The reverse of gsPPSRueckmeldungstypKennzeichen, going from code string to enum value.
	''' </summary>
	<ComVisible(True)>
	<DispId(1745027073)>
	ReadOnly Property glPPSRueckmeldungsTyp(sKennzeichen As String) As PPS_RUECK_TYPEN

#End Region

#End Region

#Region "MDE-Protokoll"

	''' <summary>
	''' lJobID is ByRef, so the caller must pass a variable, and the implementation can write a job
	''' ID back into it. The amounts are sent as COM CURRENCY, which holds four decimal places
	''' within about ±922 trillion. A fifth decimal place does not survive the call.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809367)>
	Function gbMdeProtokollAddRecord(oMan As OLSysIInterop90.Mandant, ByRef lJobID As Integer, lProtokollTyp As MDE_PROTOKOLL_TYPEN, sMachineID As String, lMdeSessionID As Integer, sMdeBelegID As String, sMdeBelegKennzeichen As String, sMdeBelegart As String, sZielBelegkennzeichen As String, sZielBelegart As String, Optional ByVal lBelegID As Integer = 0, Optional ByVal sBelegnummer As String = "", Optional ByVal dtBelegdatum As Date = #1/1/1900#, Optional ByVal nBelegjahr As Short = 0, Optional ByVal sEmpfaenger As String = "", Optional ByVal sMatchcode As String = "", Optional ByVal lAnzahl1 As Integer = 0, Optional ByVal lAnzahl2 As Integer = 0, <MarshalAs(UnmanagedType.Currency)> Optional ByVal cBetrag As Decimal = 0.0000D, <MarshalAs(UnmanagedType.Currency)> Optional ByVal cBetrag2 As Decimal = 0.0000D, Optional ByVal sWkz As String = "", Optional ByVal sFehlerText As String = "") As Boolean

	''' <summary>
	''' sVerursacherTyp narrows which causer ID is looked up for the document in lFaBelID.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809368)>
	Function glFaGetVerursacherID(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer, sVerursacherTyp As String) As Integer

	<ComVisible(True)>
	<DispId(1610809369)>
	Function gnBelegartLagerbewegungsrichtung(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String) As Short

	''' <summary>
	''' bKonvertToKtoFormatMDE chooses the direction of the account conversion.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809370)>
	Function gsKonvertMdeKonto(oMan As OLSysIInterop90.Mandant, sEmpfaenger As String, bKonvertToKtoFormatMDE As Boolean) As String

	''' <summary>
	''' The purchase-side lookup; gsVorgangVkGetEmpfaenger is the sales-side counterpart for the
	''' same lVorID.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809371)>
	Function gsVorgangEkGetEmpfaenger(oMan As OLSysIInterop90.Mandant, lVorID As Integer) As String

	<ComVisible(True)>
	<DispId(1610809372)>
	Function gsVorgangVkGetEmpfaenger(oMan As OLSysIInterop90.Mandant, lVorID As Integer) As String

	''' <summary>
	''' Reports its outcome as a Boolean. gFileDelete below returns nothing, so callers get no
	''' result from that call.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809373)>
	Function gbFileCopy(oMan As OLSysIInterop90.Mandant, sFilename As String, sDestination As String) As Boolean

	<ComVisible(True)>
	<DispId(1610809374)>
	Sub gFileDelete(oMan As OLSysIInterop90.Mandant, sFilename As String)

	''' <summary>
	''' Takes a whole document object; gbBelegartMitPalettenErfassung2 answers the same question
	''' from the document code alone.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809375)>
	Function gbBelegartMitPalettenErfassung(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) As Boolean

	<ComVisible(True)>
	<DispId(1610809376)>
	Function gbBelegartMitPalettenErfassung2(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String) As Boolean

#End Region

	''' <summary>
	''' Aufruf Mde-Basic-Funktion mde_clsWawiTools_gbReadMDEFileInTable
	''' </summary>
	''' <param name="oMan">The mandanten object</param>
	''' <param name="lSessionID">SessionID of the data</param>
	''' <param name="sMdeBelegart">Belegart of the data</param>
	''' <param name="sFilename">Path and filename of the file</param>
	''' <param name="oAddIn">Adress to the calling class</param>
	''' <param name="oErrors">Errorcollection</param>
	''' <returns>True if file is read successfully into table</returns>
	<ComVisible(True)>
	<DispId(1610809377)>
	Function gbReadMdeFileInTable(oMan As OLSysIInterop90.Mandant, lSessionID As Integer, sMdeBelegart As String,
								sFilename As String, <MarshalAs(UnmanagedType.IDispatch)> oAddIn As Object, oErrors As OLSysIInterop90.ErrorCollection) As Boolean

#Region "Versandeinheiten"

	''' <summary>
	''' An Object return with no MarshalAs travels as a VARIANT, so callers must convert the result
	''' themselves.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809378)>
	Function gbTransporteinheitExist(oMan As OLSysIInterop90.Mandant, sNTE As String) As Object

	<ComVisible(True)>
	<DispId(1610809379)>
	Function gbTransporteinheitSchliessen(oMan As OLSysIInterop90.Mandant, sNTE As String, oErrors As OLSysIInterop90.ErrorCollection) As Boolean

	''' <summary>
	''' sNTE names the unit; lZiellagerplatzID is the ID of the target storage place.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809380)>
	Function gbTransporteinheitErstellen(oMan As OLSysIInterop90.Mandant, sNTE As String, lZiellagerplatzID As Integer, sKennzeichen As String, sFahrer As String, oErrors As OLSysIInterop90.ErrorCollection) As Boolean

	''' <summary>
	''' sFehlerString is ByRef, so the implementation can return a message along with the Boolean.
	''' bRaiseErr is passed through as the caller's choice.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809381)>
	Function gbOverFieldSize(oMan As OLSysIInterop90.Mandant, sTable As String, sField As String, sValue As String, ByRef sFehlerString As String, bRaiseErr As Boolean) As Boolean

#End Region

#Region "Sollbelege"

	''' <summary>
	''' The last two parameters are optional for COM callers only and carry no default value, unlike
	''' the Optional parameters in gbMdeProtokollAddRecord.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809382)>
	Function gbMdeSollbelegExist(oMan As OLSysIInterop90.Mandant, lReferenzBelId As Integer, sReferenzTyp As String, bSammelbeleg As Boolean, bStatusAll As Boolean,
								<[Optional]> ByVal sMdeBelegart As String, <[Optional]> ByVal sFilterClause As String) As Boolean

	''' <summary>
	''' Here sMdeBelegart and sFilterClause are required, so callers must pass both even when the
	''' document-level check lets them be left out.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809383)>
	Function gbMdeSollbelegPosExist(oMan As OLSysIInterop90.Mandant, lReferenzBelPosId As Integer, lReferenzBelPosStId As Integer, sReferenzTyp As String, bStatusAll As Boolean,
								ByVal sMdeBelegart As String, ByVal sFilterClause As String) As Boolean

	''' <summary>
	''' Also returned as a VARIANT rather than a typed Integer.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809384)>
	Function glGetOLZielbelegID(oMan As OLSysIInterop90.Mandant, sMdeBelegart As String, lReferenzBelId As Integer) As Object

#End Region

	''' <summary>
	''' The property is read-only, so writes go through gSetDatumAutomatischeVerarbeitung, keyed by
	''' the same sVerursacher.
	''' </summary>
	<ComVisible(True)>
	<DispId(1745027072)>
	ReadOnly Property gdtGetDatumAutomatischeVerarbeitung(oMan As OLSysIInterop90.Mandant, sVerursacher As String) As Date

	<ComVisible(True)>
	<DispId(1610809385)>
	Sub gSetDatumAutomatischeVerarbeitung(oMan As OLSysIInterop90.Mandant, sVerursacher As String, dtDatum As Date)

	<ComVisible(True)>
	<DispId(1610809386)>
	Function gsMdeReplaceBezVersandeinheit(oMan As OLSysIInterop90.Mandant, sExpression As String) As String

	''' <summary>
	''' Failures can be reported through oErrors as well as through the Boolean result.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809387)>
	Function bTryCommitTrans(oMan As OLSysIInterop90.Mandant, oErrors As OLSysIInterop90.ErrorCollection) As Boolean

#Region "Funktionen zur Steuerung der TAN-Nummern"

	''' <summary>
	''' Looks up the pick-place ID for the item given in sArtikel.
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809388)>
	Function glGetArtikelPickPlatzID(oMan As OLSysIInterop90.Mandant, sArtikel As String) As Integer

	''' <summary>
	''' Aufruf Mde-Basic-Funktion mde_EngineAdo_gbFieldExist
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809389)>
	Function gbFieldExist(oMan As OLSysIInterop90.Mandant, sFieldname As String, sTablename As String) As Boolean

	''' <summary>
	''' Aufruf Mde-Basic-Funktion eskapadAddIn_clsData_GetBelnetorTan
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809390)>
	Function glGetBelnetorTan(oMan As OLSysIInterop90.Mandant, sKey As String, Optional ByVal nIncrement As Short = 1) As Integer


	''' <summary>
	''' Aufruf Mde-Basic-Funktion mde_DbUtils_BeginTrans
	'''           Methode erstellt ein Serverseitigen Dotnet Transaction Scope
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809391)>
	Sub BeginDotNetTransaction(oMan As OLSysIInterop90.Mandant)

	''' <summary>
	''' Aufruf Mde-Basic-Funktion mde_DbUtils_CommitTrans
	'''           Methode bestätigt die erfolgreiche serverseitige Vollendung eines Dotnet TransactionScope
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809392)>
	Sub CommitDotNetTransaction(oMan As OLSysIInterop90.Mandant)

	''' <summary>
	''' Aufruf Mde-Basic-Funktion mde_DbUtils_RollbackTrans
	'''           Methode bestätigt das serverseitige scheitern eines Dotnet TransactionScope
	''' </summary>
	<ComVisible(True)>
	<DispId(1610809393)>
	Sub RollbackDotNetTransaction(oMan As OLSysIInterop90.Mandant)

#End Region

End Interface
End Namespace
