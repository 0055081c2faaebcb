' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBasicFunctions.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Declares no members, so implementing it requires nothing.
    ''' </summary>
    Public Interface __MdeBasicFunctions
    End Interface

    ''' <summary>
    ''' Flat set of helper calls. Most take the Mandant as their first argument; the exceptions are
    ''' gbHatChargenverwaltung, gbHatPalettenverwaltung and the three PPS return-type members.
    ''' </summary>
    Public Interface MdeBasicFunctions
        Function gbAddInExist(oMan As OLSysIInterop90.Mandant, sLibrary As String) As Boolean
        Function gbHatChargenverwaltung() As Boolean
        Function gbHatPalettenverwaltung() As Boolean
        ''' <summary>
        ''' silentValidation is passed alongside the Mandant, so the same licence check can run with
        ''' or without user-facing output, depending on the implementation.
        ''' </summary>
        Function gbHatPalettenLizenz(man As OLSysIInterop90.Mandant, silentValidation As Boolean) As Boolean
        Function goPosGetPaletten(man As OLSysIInterop90.Mandant, pos As OLAbfIBeleg90.AbfBelegPosition) As Object
        Function goLagerPlatzBuchungGetPaletten(man As OLSysIInterop90.Mandant, lagerPlatzBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As Object
        Function gsMDEPfad(man As OLSysIInterop90.Mandant) As String
        ReadOnly Property MDE_FUELLZEICHEN_TEXT(man As OLSysIInterop90.Mandant) As String
        ReadOnly Property gbAbfBelegartEK(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Boolean
        ReadOnly Property gbAbfBelegartVK(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Boolean
        ReadOnly Property gbOLLagerbewegungsart(man As OLSysIInterop90.Mandant, kennzeichen As String) As Boolean
        ReadOnly Property gsAbfBelegartBezeichnung(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As String
        ''' <summary>
        ''' These three PPS members need no Mandant. The first two map a PPS_RUECK_TYPEN value to a
        ''' code or a label, and glPPSRueckmeldungsTyp maps a code back to the enum.
        ''' </summary>
        ReadOnly Property gsPPSRueckmeldungstypKennzeichen(lTyp As belteBex.PPS_RUECK_TYPEN) As String
        ReadOnly Property gsPPSRueckmeldungstypBezeichnung(lTyp As belteBex.PPS_RUECK_TYPEN) As String
        ReadOnly Property glPPSRueckmeldungsTyp(kennzeichen As String) As belteBex.PPS_RUECK_TYPEN
        ''' <summary>
        ''' A read-only property with parameters; its counterpart for writing is the separate method
        ''' gSetDatumAutomatischeVerarbeitung.
        ''' </summary>
        ReadOnly Property gdtGetDatumAutomatischeVerarbeitung(man As OLSysIInterop90.Mandant, verursacher As String) As Date
        ''' <summary>
        ''' Ten arguments are required and twelve are optional, defaulting to 0, an empty string or
        ''' a fixed date constant. VB compiles these defaults into each call site, so changing one
        ''' needs every caller rebuilt. jobID is ByRef, so the implementation can write a value back
        ''' into the caller's variable.
        ''' </summary>
        Function gbMdeProtokollAddRecord(man As OLSysIInterop90.Mandant, ByRef jobID As Integer, lProtokollTyp As belteBex.MDE_PROTOKOLL_TYPEN, machineID As String, mdeSessionID As Integer, mdeBelegID As String, mdeBelegKennzeichen As String, mdeBelegArt As String, zielBelegkennzeichen As String, zielBelegart As String, Optional belegID As Integer = 0, Optional belegnummer As String = "", Optional belegdatum As Date = #01/01/1900#, Optional belegjahr As Int16 = 0, Optional empfaenger As String = "", Optional matchcode As String = "", Optional anzahl1 As Integer = 0, Optional anzahl2 As Integer = 0, Optional betrag As Decimal = 0, Optional betrag2 As Decimal = 0, Optional wkz As String = "", Optional fehlerText As String = "") As Boolean
        Function glFaGetVerursacherID(man As OLSysIInterop90.Mandant, faBelID As Integer, verursacherTyp As String) As Integer
        Function gnBelegartLagerbewegungsrichtung(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Short
        Function gsKonvertMdeKonto(man As OLSysIInterop90.Mandant, empfaenger As String, konvertToKontoFormatMDE As Boolean) As String
        Function gsVorgangEkGetEmpfaenger(man As OLSysIInterop90.Mandant, vorID As Integer) As String
        Function gsVorgangVkGetEmpfaenger(man As OLSysIInterop90.Mandant, vorID As Integer) As String
        Function gbFileCopy(man As OLSysIInterop90.Mandant, filename As String, destination As String) As Boolean
        Sub gFileDelete(man As OLSysIInterop90.Mandant, filename As String)
        Function gbBelegartMitPalettenErfassung(man As OLSysIInterop90.Mandant, beleg As OLAbfIBeleg90.AbfBeleg) As Boolean
        Function gbBelegartMitPalettenErfassung2(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Boolean
        ''' <summary>
        ''' Progress and problems are reported through the supplied ErrorCollection, and the Boolean
        ''' gives the overall result.
        ''' </summary>
        Function gbReadMdeFileInTable(man As OLSysIInterop90.Mandant, sessionID As Integer, mdeBelegArt As String, filename As String, addIn As Object, errors As OLSysIInterop90.ErrorCollection) As Boolean
        Function gbTransporteinheitExist(man As OLSysIInterop90.Mandant, nte As String) As Object
        Function gbTransporteinheitSchliessen(man As OLSysIInterop90.Mandant, nte As String, errors As OLSysIInterop90.ErrorCollection) As Boolean
        Function gbTransporteinheitErstellen(man As OLSysIInterop90.Mandant, nte As String, ziellagerplatzID As Integer, kennzeichen As String, fahrer As String, errors As OLSysIInterop90.ErrorCollection) As Boolean
        ''' <summary>
        ''' fehlerString is ByRef, so a message can be returned in the caller's variable; raiseErr
        ''' is passed in to choose how a failure is reported.
        ''' </summary>
        Function gbOverFieldSize(man As OLSysIInterop90.Mandant, table As String, field As String, value As String, ByRef fehlerString As String, raiseErr As Boolean) As Boolean
        ''' <summary>
        ''' The last two arguments default to Nothing, and like all optional defaults that value is
        ''' fixed in the caller at compile time.
        ''' </summary>
        Function gbMdeSollbelegExist(oMan As OLSysIInterop90.Mandant, lReferenzBelId As Integer, sReferenzTyp As String, bSammelbeleg As Boolean, bStatusAll As Boolean, Optional sMdeBelegArt As String = Nothing, Optional sFilterClause As String = Nothing) As Boolean
        Function gbMdeSollbelegPosExist(oMan As OLSysIInterop90.Mandant, lReferenzBelPosId As Integer, lReferenzBelPosStId As Integer, sReferenzTyp As String, bStatusAll As Boolean, sMdeBelegArt As String, sFilterClause As String) As Boolean
        Function glGetOLZielbelegID(man As OLSysIInterop90.Mandant, mdeBelegArt As String, referenzBelId As Integer) As Object
        Sub gSetDatumAutomatischeVerarbeitung(man As OLSysIInterop90.Mandant, verursacher As String, datum As Date)
        Function gsMdeReplaceBezVersandeinheit(man As OLSysIInterop90.Mandant, expression As String) As String
        ''' <summary>
        ''' Reports its outcome both as a Boolean and through the ErrorCollection the caller passes
        ''' in.
        ''' </summary>
        Function bTryCommitTrans(man As OLSysIInterop90.Mandant, errors As OLSysIInterop90.ErrorCollection) As Boolean
        Sub LicenseEdit(oMan As OLSysIInterop90.Mandant, lSecurityApp As belteBex.SECURITY_APPS, oErrors As OLSysIInterop90.ErrorCollection)
        ''' <summary>
        ''' oAddIn is typed Object, so any add-in object can be passed without a compile-time type
        ''' check.
        ''' </summary>
        Function bLicValid(oMan As OLSysIInterop90.Mandant, lSecurityApp As belteBex.SECURITY_APPS, oAddIn As Object, bSilentValidation As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function gbFieldExist(oMan As OLSysIInterop90.Mandant, sFieldname As String, sTablename As String) As Boolean
        Function glGetArtikelPickPlatzID(oMan As OLSysIInterop90.Mandant, sArtikel As String) As Integer
        ''' <summary>
        ''' nIncrement defaults to 1, so a caller that omits it gets the default step built into its
        ''' own compiled call.
        ''' </summary>
        Function glGetBelnetorTan(oMan As OLSysIInterop90.Mandant, sKey As String, Optional nIncrement As Short = 1) As Integer
        Function gbCheckDruckprozess(oMan As OLSysIInterop90.Mandant, lDruckprozess As Integer, nDrucktyp As Short, bAutoverarbeiten As Boolean) As Boolean
        Function gbCheckDruckprozesse(oMan As OLSysIInterop90.Mandant, bAutoverarbeiten As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        ''' <summary>
        ''' lErfassungsart uses the Office Line enum AbfErfassungsart, not a belteBex enum.
        ''' </summary>
        Function glDruckprozessOL(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String, sFormularvariante As String, lErfassungsart As OLAbfITool90.AbfErfassungsart, bAutoverarbeiten As Boolean) As Integer
        Function glDruckprozessOLFromMdeBelegart(oMan As OLSysIInterop90.Mandant, sMdeBelegKennzeichen As String, sBelegkennzeichen As String, nTypBelegkennzeichen As Short, sFormularvariante As String) As Integer
        ''' <summary>
        ''' None of the three transaction members returns a transaction object, so callers pair
        ''' Begin with Commit or Rollback on the same Mandant.
        ''' </summary>
        Sub BeginDotNetTransaction(oMan As OLSysIInterop90.Mandant)
        Sub CommitDotNetTransaction(oMan As OLSysIInterop90.Mandant)
        Sub RollbackDotNetTransaction(oMan As OLSysIInterop90.Mandant)
    End Interface

End Namespace
