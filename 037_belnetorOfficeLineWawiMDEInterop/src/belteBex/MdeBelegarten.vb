' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegarten.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Every function takes a Mandant and the document-type identifier as a String, so nothing has
    ''' to be loaded first. Most have a similarly named read-only property on MdeBelegart with the
    ''' same result type.
    ''' </summary>
    Public Interface _MdeBelegarten
        ''' <summary>
        ''' goMdeBelegArt returns the whole MdeBelegart object for an identifier. The g-prefixed
        ''' functions below each return one value for the same pair of arguments.
        ''' </summary>
        Function goMdeBelegArt(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeBelegart
        Function gsMdeBelegartBezeichnung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As String
        Function gsMdeBelegartStandardtext(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As String
        ''' <summary>
        ''' gbMdeBelegartIstVK corresponds by name to MdeBelegart.bIstVKBeleg, and
        ''' gbMdeBelegartIstEK on the next line to bIstEKBeleg; both return Boolean.
        ''' </summary>
        Function gbMdeBelegartIstVK(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstEK(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstBestellDispo(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstInventur(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstLagerbewegung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstSonderbeleg(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstMultibeleg(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstKommissionierung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstPPS(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstPpsZeiterfassung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstPpsRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstPpsVerladungVK(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstSollBeleg(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstOhneEmpfaenger(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartMitNachweisPflicht(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        ''' <summary>
        ''' Returns the same MdeMengePalettenAenderbarModus enum as
        ''' MdeBelegart.lMengePalettenAenderbarModus.
        ''' </summary>
        Function glMdeBelegartMengePalettenAenderbarModus(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeMengePalettenAenderbarModus
        Function gbMdeBelegartIstDruckQuellPalettenetikett(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstDruckZielPalettenetikett(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartIstDruckPalettenProtokoll(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function glMdeBelegartZielbelegFortsetzenModus(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeZielbelegFortsetzenModus
        Function glMdeBelegartOnlineKommissionierungModus(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeOnlineKommissionierungModus
        Function gbMdeBelegartMitPositionsReferenzen(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        Function gbMdeBelegartMitUserFields(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean
        ''' <summary>
        ''' gsMdeFolgeBelegart has no similarly named property on MdeBelegart, so this value is
        ''' reachable only through this function.
        ''' </summary>
        Function gsMdeFolgeBelegart(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As String
        ''' <summary>
        ''' Returns a Short, matching MdeBelegart.nMitSollchargen.
        ''' </summary>
        Function gnMdeBelegartMitSollChargen(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Short
        ''' <summary>
        ''' Returns the MDE_MODES_PAL_IN_PAL_WIRKUNG enum, the type of MdeBelegart.nPalInPalWirkung.
        ''' </summary>
        Function gnMdeBelegartPalInPalWirkung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MDE_MODES_PAL_IN_PAL_WIRKUNG
        ''' <summary>
        ''' Despite the gl prefix, the result is a Short rather than an Integer or the MDE_MENGEART
        ''' enum that MdeBelegart.lMengeArt returns. Assigning it to that enum needs an explicit
        ''' conversion under Option Strict On.
        ''' </summary>
        Function glMdeBelegartMengeArt(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Short
        ''' <summary>
        ''' The parameters are named oMan and sBelegkennzeichen here, unlike man and
        ''' belegkennzeichen elsewhere. Callers using named arguments must write oMan:= for this
        ''' function only.
        ''' </summary>
        Function gbMdeBelegartIstVersandVK(ByVal oMan As OLSysIInterop90.Mandant, ByVal sBelegkennzeichen As String) As Boolean
    End Interface

    ''' <summary>
    ''' Declares no members.
    ''' </summary>
    Public Interface __MdeBelegarten
    End Interface

    ''' <summary>
    ''' Adds nothing to _MdeBelegarten.
    ''' </summary>
    Public Interface MdeBelegarten
        Inherits _MdeBelegarten
    End Interface

End Namespace
