' Exposes a set of warehouse and mobile data entry (MDE) helper functions to COM callers by
' delegating to MDE.MdeBasicFunctions, LicenseProvider and Integration.BasicFunctions. Each member
' turns its COM interop arguments (Mandant, ErrorCollection, AbfBeleg and the like) into the
' matching .NET wrapper with CType, takes the engine object from it with GetRealObject, passes
' string arguments through HandleString, and forwards the call. Most members call shared engine
' members, while some call the instance held in _realObject, which one of the two constructors
' sets. A COM argument that is not the expected wrapper type makes the CType throw
' InvalidCastException before any engine code runs. The three DotNetTransaction methods work on
' the database connection of the given Mandant, so a Begin needs a later Commit or Rollback on the
' same Mandant.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.MDE
Imports Sagede.OfficeLine.Wawi.Tools
Imports Sagede.Core.Tools.COMInteropHelper

''' <summary>
''' COM callers see only the members of belteBex._MdeBasicFunctions because
''' ClassInterfaceType.None hides the class interface. Members without an Implements clause can
''' be reached from .NET only. Existing callers bind to the ProgId and Guid, so changing either
''' one means re-registering and breaks callers already bound to the old values.
''' </summary>
<ProgId("belteBex.MdeBasicFunctions")>
<ComDefaultInterface(GetType(belteBex._MdeBasicFunctions))>
<Guid("650d50f1-278d-4d60-ba81-977a5c3cf5bb")>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdeBasicFunctions
    Implements belteBex.MdeBasicFunctions

    ''' <summary>
    ''' Engine instance that serves the members calling instance methods, such as gbAddInExist, the
    ''' Belegart lookups, the DatumAutomatischeVerarbeitung pair and gFileDelete. Members that call
    ''' shared engine members never read it.
    ''' </summary>
    Private WithEvents _realObject As MDE.MdeBasicFunctions

    ''' <summary>
    ''' COM activation through the ProgId needs a public parameterless constructor, so this one
    ''' creates its own engine instance.
    ''' </summary>
    Public Sub New()
        _realObject = New MDE.MdeBasicFunctions()
    End Sub

    ''' <summary>
    ''' Wraps an engine instance the .NET caller already holds. The argument is stored without a
    ''' check, so passing Nothing makes the first instance-based member fail with
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal realObject As MDE.MdeBasicFunctions)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Has no Implements clause, so only .NET code can reach it. It lets .NET code get the engine
    ''' object back, in the same way this class itself calls GetRealObject on the other interop
    ''' wrappers.
    ''' </summary>
    Public Function GetRealObject() As MDE.MdeBasicFunctions
        Return _realObject
    End Function

    ''' <summary>
    ''' The Mandant is unwrapped to its engine object, and the add-in check runs on the held
    ''' instance, not on a shared member.
    ''' </summary>
    Public Function gbAddInExist(oMan As OLSysIInterop90.Mandant, sLibrary As String) As Boolean Implements belteBex.MdeBasicFunctions.gbAddInExist

        HandleString(sLibrary)
        Return _realObject.AddInExist(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sLibrary)

    End Function

    ''' <summary>
    ''' Returns the same HatRENROZO result as gbHatPalettenverwaltung, so the two COM members always
    ''' agree.
    ''' </summary>
    Public Overloads Function gbHatChargenverwaltung() As Boolean Implements belteBex.MdeBasicFunctions.gbHatChargenverwaltung

        Return MDE.MdeBasicFunctions.HatRENROZO()

    End Function

    ''' <summary>
    ''' Calls the same shared check as gbHatChargenverwaltung, so the two results always match.
    ''' </summary>
    Public Overloads Function gbHatPalettenverwaltung() As Boolean Implements belteBex.MdeBasicFunctions.gbHatPalettenverwaltung

        Return MDE.MdeBasicFunctions.HatRENROZO()

    End Function

    ''' <summary>
    ''' silentValidation is passed through unchanged to the shared license check for the pallet
    ''' feature.
    ''' </summary>
    Public Overloads Function gbHatPalettenLizenz(man As OLSysIInterop90.Mandant, silentValidation As Boolean) As Boolean Implements belteBex.MdeBasicFunctions.gbHatPalettenLizenz

        Return MDE.MdeBasicFunctions.HatPalettenLizenz(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, silentValidation)

    End Function

    ''' <summary>
    ''' The position must be the BelegEngine AbfBelegPosition wrapper, or the cast throws. The
    ''' result is declared As Object, so COM callers receive a Variant.
    ''' </summary>
    Public Overloads Function goPosGetPaletten(man As OLSysIInterop90.Mandant, pos As OLAbfIBeleg90.AbfBelegPosition) As Object Implements belteBex.MdeBasicFunctions.goPosGetPaletten

        Return MDE.MdeBasicFunctions.PosGetPaletten(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(pos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)

    End Function

    Public Overloads Function goLagerPlatzBuchungGetPaletten(man As OLSysIInterop90.Mandant, lagerPlatzBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As Object Implements belteBex.MdeBasicFunctions.goLagerPlatzBuchungGetPaletten

        ' Two casts happen here. The COM object must be the .NET AbfLagerplatzBuchung wrapper,
        ' and the object it wraps must be an Integration.belnetorLagerplatzBuchung. If either
        ' check fails, the call throws InvalidCastException.
        Return MDE.MdeBasicFunctions.LagerPlatzBuchungGetPaletten(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(CType(lagerPlatzBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject, Integration.belnetorLagerplatzBuchung))

    End Function

    ''' <summary>
    ''' Reads the MDE path for the given Mandant through a shared engine member. No state is kept
    ''' between calls.
    ''' </summary>
    Public Overloads Function gsMDEPfad(man As OLSysIInterop90.Mandant) As String Implements belteBex.MdeBasicFunctions.gsMDEPfad

        Return MDE.MdeBasicFunctions.MDEPfad(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)

    End Function

    ''' <summary>
    ''' A parameterized read-only property, which COM exposes as a property that takes the Mandant
    ''' as an argument. It reads a shared engine member.
    ''' </summary>
    Public ReadOnly Property MDE_FUELLZEICHEN_TEXT(man As OLSysIInterop90.Mandant) As String Implements belteBex.MdeBasicFunctions.MDE_FUELLZEICHEN_TEXT

        Get
            Return MDE.MdeBasicFunctions.MDE_FUELLZEICHEN_TEXT(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
        End Get

    End Property

    ''' <summary>
    ''' Has no Implements clause and does not appear on the COM interface, so only .NET callers can
    ''' read it. It comes from the held instance, not from a shared member.
    ''' </summary>
    Public ReadOnly Property MDE_FUELLZEICHEN_MATCHCODE As String

        Get
            Return _realObject.MDE_FUELLZEICHEN_MATCHCODE
        End Get

    End Property


    ''' <summary>
    ''' Together with gbAbfBelegartVK, it checks a Belegkennzeichen against the Mandant through the
    ''' held instance. Unlike most members, it does not pass belegkennzeichen through HandleString
    ''' first.
    ''' </summary>
    Public ReadOnly Property gbAbfBelegartEK(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Boolean Implements belteBex.MdeBasicFunctions.gbAbfBelegartEK

        Get
            Return _realObject.AbfBelegartEK(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
        End Get

    End Property


    Public ReadOnly Property gbAbfBelegartVK(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Boolean Implements belteBex.MdeBasicFunctions.gbAbfBelegartVK

        Get
            Return _realObject.AbfBelegartVK(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
        End Get

    End Property

    ''' <summary>
    ''' Same pattern as the Belegart properties: the Mandant is unwrapped and the instance answers
    ''' for the given kennzeichen.
    ''' </summary>
    Public ReadOnly Property gbOLLagerbewegungsart(man As OLSysIInterop90.Mandant, kennzeichen As String) As Boolean Implements belteBex.MdeBasicFunctions.gbOLLagerbewegungsart

        Get
            Return _realObject.OLLagerbewegungsart(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, kennzeichen)
        End Get

    End Property


    ''' <summary>
    ''' Returns the description for a Belegkennzeichen from the held instance. The string goes to
    ''' the engine without HandleString.
    ''' </summary>
    Public ReadOnly Property gsAbfBelegartBezeichnung(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As String Implements belteBex.MdeBasicFunctions.gsAbfBelegartBezeichnung

        Get
            Return _realObject.AbfBelegartBezeichnung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
        End Get

    End Property


    ''' <summary>
    ''' Needs no Mandant. The belteBex enum value goes straight to the shared engine member, which
    ''' returns the matching Kennzeichen.
    ''' </summary>
    Public ReadOnly Property gsPPSRueckmeldungstypKennzeichen(lTyp As belteBex.PPS_RUECK_TYPEN) As String Implements belteBex.MdeBasicFunctions.gsPPSRueckmeldungstypKennzeichen

        Get
            Return MDE.MdeBasicFunctions.PPSRueckmeldungstypKennzeichen(lTyp)
        End Get

    End Property


    ''' <summary>
    ''' Same mapping as gsPPSRueckmeldungstypKennzeichen, but it returns the description text for
    ''' the enum value.
    ''' </summary>
    Public ReadOnly Property gsPPSRueckmeldungstypBezeichnung(lTyp As belteBex.PPS_RUECK_TYPEN) As String Implements belteBex.MdeBasicFunctions.gsPPSRueckmeldungstypBezeichnung

        Get
            Return MDE.MdeBasicFunctions.PPSRueckmeldungstypBezeichnung(lTyp)
        End Get

    End Property


    ''' <summary>
    ''' Works the reverse way from the two properties above: it maps a Kennzeichen string back to
    ''' the belteBex enum through a shared engine member of the same name.
    ''' </summary>
    Public ReadOnly Property glPPSRueckmeldungsTyp(kennzeichen As String) As belteBex.PPS_RUECK_TYPEN Implements belteBex.MdeBasicFunctions.glPPSRueckmeldungsTyp

        Get
            Return MDE.MdeBasicFunctions.glPPSRueckmeldungsTyp(kennzeichen)
        End Get

    End Property

    ''' <summary>
    ''' Reads the value that gSetDatumAutomatischeVerarbeitung stores. Both go through the held
    ''' instance and are keyed by verursacher.
    ''' </summary>
    Public ReadOnly Property gdtGetDatumAutomatischeVerarbeitung(man As OLSysIInterop90.Mandant, verursacher As String) As Date Implements belteBex.MdeBasicFunctions.gdtGetDatumAutomatischeVerarbeitung

        Get
            Return _realObject.GetDatumAutomatischeVerarbeitung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, verursacher)
        End Get

    End Property


    ''' <summary>
    ''' Wraps the shared protocol writer. Every string argument, including the optional ones, goes
    ''' through HandleString before use, and mdeBelegID arrives from COM as a string although the
    ''' engine takes a Long.
    ''' </summary>
    Public Function gbMdeProtokollAddRecord(man As OLSysIInterop90.Mandant, ByRef jobID As Integer, lProtokollTyp As belteBex.MDE_PROTOKOLL_TYPEN, machineID As String, mdeSessionID As Integer, mdeBelegID As String, mdeBelegKennzeichen As String, mdeBelegArt As String, zielBelegkennzeichen As String, zielBelegart As String, Optional belegID As Integer = 0, Optional belegnummer As String = "", Optional belegdatum As Date = #01/01/1900#, Optional belegjahr As Int16 = 0, Optional empfaenger As String = "", Optional matchcode As String = "", Optional anzahl1 As Integer = 0, Optional anzahl2 As Integer = 0, Optional betrag As Decimal = 0, Optional betrag2 As Decimal = 0, Optional wkz As String = "", Optional fehlerText As String = "") As Boolean Implements belteBex.MdeBasicFunctions.gbMdeProtokollAddRecord

        HandleString(machineID)
        HandleString(mdeBelegKennzeichen)
        HandleString(mdeBelegArt)
        HandleString(zielBelegkennzeichen)
        HandleString(zielBelegart)
        HandleString(belegnummer)
        HandleString(empfaenger)
        HandleString(matchcode)
        HandleString(wkz)
        HandleString(fehlerText)

        ' mdeBelegID gets HandleString first so that the parse below sees the processed value.
        HandleString(mdeBelegID)
        Dim mdeBelegId_long As Long
        ' Long.TryParse uses NumberStyles.Integer, so "42" and " 42 " both give 42 and "-5" gives
        ' -5, while "12a", "4.2" or an empty string fail. A failure throws ArgumentException whose
        ' message is the parameter name, and in that case nothing is written.
        If Not Long.TryParse(mdeBelegID, mdeBelegId_long) Then
            Throw New ArgumentException("mdeBelegID")
        End If

        ' The parsed Long replaces the string ID, and all other arguments, optional defaults
        ' included, are forwarded in declared order.
        Return MDE.MdeBasicFunctions.MdeProtokollAddRecord(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, jobID, lProtokollTyp, machineID, mdeSessionID, mdeBelegId_long, mdeBelegKennzeichen, mdeBelegArt, zielBelegkennzeichen, zielBelegart, belegID, belegnummer, belegdatum, belegjahr, empfaenger, matchcode, anzahl1, anzahl2, betrag, betrag2, wkz, fehlerText)

    End Function

    ''' <summary>
    ''' Only the string verursacherTyp needs HandleString. faBelID and the result are plain
    ''' integers.
    ''' </summary>
    Public Function glFaGetVerursacherID(man As OLSysIInterop90.Mandant, faBelID As Integer, verursacherTyp As String) As Integer Implements belteBex.MdeBasicFunctions.glFaGetVerursacherID

        HandleString(verursacherTyp)
        Return MDE.MdeBasicFunctions.FaGetVerursacherID(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, faBelID, verursacherTyp)

    End Function

    ''' <summary>
    ''' Returns a Short from the shared engine member, keyed by the Mandant and the
    ''' Belegkennzeichen.
    ''' </summary>
    Public Function gnBelegartLagerbewegungsrichtung(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Short Implements belteBex.MdeBasicFunctions.gnBelegartLagerbewegungsrichtung

        HandleString(belegkennzeichen)
        Return MDE.MdeBasicFunctions.BelegartLagerbewegungsrichtung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)

    End Function


    ''' <summary>
    ''' konvertToKontoFormatMDE picks the direction of the conversion, and the engine member decides
    ''' what each direction means.
    ''' </summary>
    Public Function gsKonvertMdeKonto(man As OLSysIInterop90.Mandant, empfaenger As String, konvertToKontoFormatMDE As Boolean) As String Implements belteBex.MdeBasicFunctions.gsKonvertMdeKonto

        HandleString(empfaenger)
        Return MDE.MdeBasicFunctions.KonvertMdeKonto(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, empfaenger, konvertToKontoFormatMDE)

    End Function

    ''' <summary>
    ''' Purchase counterpart of gsVorgangVkGetEmpfaenger. Both take a Vorgang ID and do no string
    ''' handling.
    ''' </summary>
    Public Function gsVorgangEkGetEmpfaenger(man As OLSysIInterop90.Mandant, vorID As Integer) As String Implements belteBex.MdeBasicFunctions.gsVorgangEkGetEmpfaenger

        Return MDE.MdeBasicFunctions.VorgangEkGetEmpfaenger(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, vorID)

    End Function

    Public Function gsVorgangVkGetEmpfaenger(man As OLSysIInterop90.Mandant, vorID As Integer) As String Implements belteBex.MdeBasicFunctions.gsVorgangVkGetEmpfaenger

        Return MDE.MdeBasicFunctions.VorgangVkGetEmpfaenger(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, vorID)

    End Function

    ''' <summary>
    ''' Both paths go through HandleString. The Boolean comes from the shared engine copy.
    ''' </summary>
    Public Function gbFileCopy(man As OLSysIInterop90.Mandant, filename As String, destination As String) As Boolean Implements belteBex.MdeBasicFunctions.gbFileCopy

        HandleString(filename)
        HandleString(destination)
        Return MDE.MdeBasicFunctions.FileCopy(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, filename, destination)

    End Function

    ''' <summary>
    ''' Unlike gbFileCopy, it runs on the held instance and returns nothing, so a caller gets no
    ''' success flag.
    ''' </summary>
    Public Sub gFileDelete(man As OLSysIInterop90.Mandant, filename As String) Implements belteBex.MdeBasicFunctions.gFileDelete

        HandleString(filename)
        _realObject.FileDelete(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, filename)

    End Sub

    ''' <summary>
    ''' The Beleg must be the BelegEngine AbfBeleg wrapper. gbBelegartMitPalettenErfassung2 answers
    ''' the same question from a Belegkennzeichen string.
    ''' </summary>
    Public Function gbBelegartMitPalettenErfassung(man As OLSysIInterop90.Mandant, beleg As OLAbfIBeleg90.AbfBeleg) As Boolean Implements belteBex.MdeBasicFunctions.gbBelegartMitPalettenErfassung

        Return MDE.MdeBasicFunctions.BelegartMitPalettenErfassung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(beleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)

    End Function

    Public Function gbBelegartMitPalettenErfassung2(man As OLSysIInterop90.Mandant, belegkennzeichen As String) As Boolean Implements belteBex.MdeBasicFunctions.gbBelegartMitPalettenErfassung2

        HandleString(belegkennzeichen)
        Return MDE.MdeBasicFunctions.BelegartMitPalettenErfassung2(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)

    End Function

    ''' <summary>
    ''' addIn is forwarded as it is, without unwrapping, while the Mandant and the ErrorCollection
    ''' are both cast and unwrapped.
    ''' </summary>
    Public Function gbReadMdeFileInTable(man As OLSysIInterop90.Mandant, sessionID As Integer, mdeBelegArt As String, filename As String, addIn As Object, errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBasicFunctions.gbReadMdeFileInTable

        HandleString(mdeBelegArt)
        HandleString(filename)
        Return MDE.MdeBasicFunctions.ReadMdeFileInTable(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sessionID, mdeBelegArt, filename, addIn, CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Function

    ''' <summary>
    ''' Declared As Object, so the result reaches COM as a Variant.
    ''' </summary>
    Public Function gbTransporteinheitExist(man As OLSysIInterop90.Mandant, nte As String) As Object Implements belteBex.MdeBasicFunctions.gbTransporteinheitExist

        HandleString(nte)
        Return MDE.MdeBasicFunctions.TransporteinheitExist(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nte)

    End Function

    ''' <summary>
    ''' The COM ErrorCollection must be the Interop90 wrapper, or the cast throws before the engine
    ''' is called.
    ''' </summary>
    Public Function gbTransporteinheitSchliessen(man As OLSysIInterop90.Mandant, nte As String, errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBasicFunctions.gbTransporteinheitSchliessen

        HandleString(nte)
        Return MDE.MdeBasicFunctions.TransporteinheitSchliessen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nte, CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Function

    ''' <summary>
    ''' All three string arguments go through HandleString, while ziellagerplatzID is forwarded
    ''' unchanged.
    ''' </summary>
    Public Function gbTransporteinheitErstellen(man As OLSysIInterop90.Mandant, nte As String, ziellagerplatzID As Integer, kennzeichen As String, fahrer As String, errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBasicFunctions.gbTransporteinheitErstellen

        HandleString(nte)
        HandleString(kennzeichen)
        HandleString(fahrer)
        Return MDE.MdeBasicFunctions.TransporteinheitErstellen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nte, ziellagerplatzID, kennzeichen, fahrer, CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Function


    ''' <summary>
    ''' fehlerString is ByRef and goes through HandleString like the other strings before it is
    ''' forwarded with raiseErr.
    ''' </summary>
    Public Function gbOverFieldSize(man As OLSysIInterop90.Mandant, table As String, field As String, value As String, ByRef fehlerString As String, raiseErr As Boolean) As Boolean Implements belteBex.MdeBasicFunctions.gbOverFieldSize

        HandleString(table)
        HandleString(field)
        HandleString(value)
        HandleString(fehlerString)
        Return MDE.MdeBasicFunctions.OverFieldSize(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, table, field, value, fehlerString, raiseErr)

    End Function

    ''' <summary>
    ''' The optional filters default to Nothing and still go through HandleString before the shared
    ''' check receives them.
    ''' </summary>
    Public Function gbMdeSollbelegExist(oMan As OLSysIInterop90.Mandant, lReferenzBelId As Integer, sReferenzTyp As String, bSammelbeleg As Boolean, bStatusAll As Boolean, Optional sMdeBelegArt As String = Nothing, Optional sFilterClause As String = Nothing) As Boolean Implements belteBex.MdeBasicFunctions.gbMdeSollbelegExist

        HandleString(sReferenzTyp)
        HandleString(sMdeBelegArt)
        HandleString(sFilterClause)
        Return MDE.MdeBasicFunctions.MdeSollbelegExist(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lReferenzBelId, sReferenzTyp, bSammelbeleg, bStatusAll, sMdeBelegArt, sFilterClause)

    End Function

    ''' <summary>
    ''' Position-level form of gbMdeSollbelegExist. It takes a position ID and a position
    ''' Stücklisten ID, and has no Sammelbeleg flag.
    ''' </summary>
    Public Function gbMdeSollbelegPosExist(oMan As OLSysIInterop90.Mandant, lReferenzBelPosId As Integer, lReferenzBelPosStId As Integer, sReferenzTyp As String, bStatusAll As Boolean, sMdeBelegArt As String, sFilterClause As String) As Boolean Implements belteBex.MdeBasicFunctions.gbMdeSollbelegPosExist

        HandleString(sReferenzTyp)
        HandleString(sMdeBelegArt)
        HandleString(sFilterClause)
        Return MDE.MdeBasicFunctions.MdeSollbelegPosExist(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lReferenzBelPosId, lReferenzBelPosStId, sReferenzTyp, bStatusAll, sMdeBelegArt, sFilterClause)

    End Function

    ''' <summary>
    ''' The shared engine member takes a fourth argument, which this wrapper always sets to Nothing.
    ''' </summary>
    Public Function glGetOLZielbelegID(man As OLSysIInterop90.Mandant, mdeBelegArt As String, referenzBelId As Integer) As Object Implements belteBex.MdeBasicFunctions.glGetOLZielbelegID

        HandleString(mdeBelegArt)
        Return MDE.MdeBasicFunctions.glGetOLZielbelegID(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, mdeBelegArt, referenzBelId, Nothing)

    End Function

    ''' <summary>
    ''' Stores the value that gdtGetDatumAutomatischeVerarbeitung reads back, through the same held
    ''' instance.
    ''' </summary>
    Public Sub gSetDatumAutomatischeVerarbeitung(man As OLSysIInterop90.Mandant, verursacher As String, datum As Date) Implements belteBex.MdeBasicFunctions.gSetDatumAutomatischeVerarbeitung

        HandleString(verursacher)
        _realObject.SetDatumAutomatischeVerarbeitung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, verursacher, datum)

    End Sub

    Public Function gsMdeReplaceBezVersandeinheit(man As OLSysIInterop90.Mandant, expression As String) As String Implements belteBex.MdeBasicFunctions.gsMdeReplaceBezVersandeinheit

        HandleString(expression)
        Return MDE.MdeBasicFunctions.MdeReplaceBezVersandeinheit(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, expression)

    End Function

    ''' <summary>
    ''' Forwards to the shared TryCommitTrans. Its Boolean result and the unwrapped ErrorCollection
    ''' are the only outputs.
    ''' </summary>
    Public Function bTryCommitTrans(man As OLSysIInterop90.Mandant, errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBasicFunctions.bTryCommitTrans

        Return MDE.MdeBasicFunctions.TryCommitTrans(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Function


    ''' <summary>
    ''' License editing goes to LicenseProvider, not to the MDE engine, and the belteBex
    ''' SECURITY_APPS value is passed unchanged.
    ''' </summary>
    Public Sub LicenseEdit(oMan As OLSysIInterop90.Mandant, lSecurityApp As belteBex.SECURITY_APPS, oErrors As OLSysIInterop90.ErrorCollection) Implements belteBex.MdeBasicFunctions.LicenseEdit

        LicenseProvider.LicenseEdit(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lSecurityApp, CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Sub

    ''' <summary>
    ''' Validation goes to LicenseProvider.ValidateLicense, passing Nothing for the add-in position
    ''' and bSilentValidation unchanged.
    ''' </summary>
    Public Function bLicValid(oMan As OLSysIInterop90.Mandant, lSecurityApp As belteBex.SECURITY_APPS, oAddIn As Object, bSilentValidation As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBasicFunctions.bLicValid

        Return LicenseProvider.ValidateLicense(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lSecurityApp, Nothing, bSilentValidation, CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Function

    ''' <summary>
    ''' Integration.BasicFunctions takes the field name first and the table name second, matching
    ''' the order of this member's parameters.
    ''' </summary>
    Public Function gbFieldExist(oMan As OLSysIInterop90.Mandant, sFieldname As String, sTablename As String) As Boolean Implements belteBex.MdeBasicFunctions.gbFieldExist

        HandleString(sFieldname)
        HandleString(sTablename)
        Return Integration.BasicFunctions.FieldExist(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sFieldname, sTablename)
    End Function


    ''' <summary>
    ''' The article number goes through HandleString, and the Integer place ID comes from the shared
    ''' engine member.
    ''' </summary>
    Public Function glGetArtikelPickPlatzID(oMan As OLSysIInterop90.Mandant, sArtikel As String) As Integer Implements belteBex.MdeBasicFunctions.glGetArtikelPickPlatzID

        HandleString(sArtikel)
        Return MDE.MdeBasicFunctions.GetArtikelPickPlatzID(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel)

    End Function

    ''' <summary>
    ''' nIncrement defaults to 1 when a COM caller leaves it out. The key and increment go to
    ''' Integration.BasicFunctions.
    ''' </summary>
    Public Function glGetBelnetorTan(oMan As OLSysIInterop90.Mandant, sKey As String, Optional nIncrement As Short = 1) As Integer Implements belteBex.MdeBasicFunctions.glGetBelnetorTan

        HandleString(sKey)
        Return Integration.BasicFunctions.GetBelnetorTan(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sKey, nIncrement)
    End Function

    ''' <summary>
    ''' Print process check for one process ID and print type. gbCheckDruckprozesse below checks
    ''' across processes and reports through an ErrorCollection.
    ''' </summary>
    Public Function gbCheckDruckprozess(oMan As OLSysIInterop90.Mandant, lDruckprozess As Integer, nDrucktyp As Short, bAutoverarbeiten As Boolean) As Boolean Implements belteBex.MdeBasicFunctions.gbCheckDruckprozess

        Return MDE.MdeBasicFunctions.CheckDruckprozess(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lDruckprozess, nDrucktyp, bAutoverarbeiten)

    End Function

    Public Function gbCheckDruckprozesse(oMan As OLSysIInterop90.Mandant, bAutoverarbeiten As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBasicFunctions.gbCheckDruckprozesse

        Return MDE.MdeBasicFunctions.CheckDruckprozesse(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, bAutoverarbeiten, CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)

    End Function

    ''' <summary>
    ''' Only olEinkauf maps to Erfassungsart.Einkauf. Every other COM value, including any that may
    ''' be added later, maps to Erfassungsart.Verkauf.
    ''' </summary>
    Public Function glDruckprozessOL(oMan As OLSysIInterop90.Mandant, sBelegkennzeichen As String, sFormularvariante As String, lErfassungsart As OLAbfITool90.AbfErfassungsart, bAutoverarbeiten As Boolean) As Integer Implements belteBex.MdeBasicFunctions.glDruckprozessOL

        HandleString(sBelegkennzeichen)
        HandleString(sFormularvariante)
        ' The engine takes the host's Erfassungsart, whose purchase kinds start at Einkauf (100), not the COM enum's 1.
        Return MDE.MdeBasicFunctions.DruckprozessOL(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sBelegkennzeichen, sFormularvariante,
                                                    If(lErfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf, Erfassungsart.Einkauf, Erfassungsart.Verkauf), bAutoverarbeiten)

    End Function

    ''' <summary>
    ''' Calls a different DruckprozessOL overload, one that takes the MDE Belegkennzeichen and a
    ''' Short type code instead of an Erfassungsart.
    ''' </summary>
    Public Function glDruckprozessOLFromMdeBelegart(oMan As OLSysIInterop90.Mandant, sMdeBelegKennzeichen As String, sBelegkennzeichen As String, nTypBelegkennzeichen As Short, sFormularvariante As String) As Integer Implements belteBex.MdeBasicFunctions.glDruckprozessOLFromMdeBelegart

        HandleString(sBelegkennzeichen)
        HandleString(sMdeBelegKennzeichen)
        HandleString(sFormularvariante)
        Return MDE.MdeBasicFunctions.DruckprozessOL(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sMdeBelegKennzeichen, sBelegkennzeichen, nTypBelegkennzeichen, sFormularvariante)

    End Function

    ''' <summary>
    ''' The Mandant's MainDevice must be a GenericDevice, or the cast throws. The transaction starts
    ''' on its GenericConnection.
    ''' </summary>
    Public Sub BeginDotNetTransaction(oMan As OLSysIInterop90.Mandant) Implements belteBex.MdeBasicFunctions.BeginDotNetTransaction
        CType(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject.MainDevice, Sagede.OfficeLine.Data.GenericDevice).GenericConnection.BeginTransaction()
    End Sub

    ''' <summary>
    ''' Commits on the same GenericConnection, so a transaction must have been started first with
    ''' BeginDotNetTransaction on the same Mandant.
    ''' </summary>
    Public Sub CommitDotNetTransaction(oMan As OLSysIInterop90.Mandant) Implements belteBex.MdeBasicFunctions.CommitDotNetTransaction
        CType(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject.MainDevice, Sagede.OfficeLine.Data.GenericDevice).GenericConnection.CommitTransaction()
    End Sub

    ''' <summary>
    ''' Rolls back the transaction that BeginDotNetTransaction opened on this Mandant's connection,
    ''' as the alternative to CommitDotNetTransaction.
    ''' </summary>
    Public Sub RollbackDotNetTransaction(oMan As OLSysIInterop90.Mandant) Implements belteBex.MdeBasicFunctions.RollbackDotNetTransaction
        CType(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject.MainDevice, Sagede.OfficeLine.Data.GenericDevice).GenericConnection.RollbackTransaction()
    End Sub
End Class
