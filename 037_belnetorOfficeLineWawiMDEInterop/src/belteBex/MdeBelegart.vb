' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegart.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Every member is read-only, so the interface offers no way to change a document type through
    ''' it.
    ''' </summary>
    Public Interface _MdeBelegart
        ''' <summary>
        ''' lMengeArt returns the MDE_MENGEART enum, whereas MdeBelegarten.glMdeBelegartMengeArt
        ''' returns a Short. Moving a value between them needs an explicit conversion under Option
        ''' Strict On.
        ''' </summary>
        ReadOnly Property lMengeArt() As belteBex.MDE_MENGEART
        ReadOnly Property sKennzeichen() As String
        ReadOnly Property sBezeichnung() As String
        ReadOnly Property bIstVKBeleg() As Boolean
        ReadOnly Property bIstEKBeleg() As Boolean
        ReadOnly Property bIstBestellDispo() As Boolean
        ReadOnly Property bIstLagerbewegung() As Boolean
        ReadOnly Property bIstInventur() As Boolean
        ReadOnly Property bIstPPS() As Boolean
        ReadOnly Property bIstPpsZeiterfassung() As Boolean
        ReadOnly Property bAktiv() As Boolean
        ReadOnly Property sReferenzfeld() As String
        ReadOnly Property sStandardtext() As String
        ReadOnly Property bIstMultibeleg() As Boolean
        ReadOnly Property bIstOhneEmpfaenger() As Boolean
        ReadOnly Property bMitNachweispflicht() As Boolean
        ReadOnly Property bIstLagerumbuchung() As Boolean
        ''' <summary>
        ''' nBestandsWirkung is a Short, so it can carry more than the two states a Boolean would.
        ''' </summary>
        ReadOnly Property nBestandsWirkung() As Short
        ReadOnly Property sStandardBelegartKennzeichen() As String
        ReadOnly Property sStandardBelegartBezeichnung() As String
        ReadOnly Property bIstSammelbeleg() As Boolean
        ReadOnly Property bIstAutoverarbeiten() As Boolean
        ''' <summary>
        ''' Despite its b prefix, this property is typed String, so callers receive text and must
        ''' compare it as such rather than test it as a Boolean.
        ''' </summary>
        ReadOnly Property bMitTransporteinheit() As String
        ''' <summary>
        ''' A 32-bit Integer, so values up to 2147483647 fit.
        ''' </summary>
        ReadOnly Property lMaxAnzahlPositionen() As Integer
        ''' <summary>
        ''' The mode properties return belteBex enums, not plain Integers, so a Select Case can
        ''' match their named members.
        ''' </summary>
        ReadOnly Property lMengePalettenAenderbarModus() As belteBex.MdeMengePalettenAenderbarModus
        ReadOnly Property bIstDruckQuellPalettenetikett() As Boolean
        ReadOnly Property bIstDruckZielPalettenetikett() As Boolean
        ReadOnly Property bIstDruckPalettenProtokoll() As Boolean
        ReadOnly Property bIstSonderBeleg() As Boolean
        ReadOnly Property bIstKommissionierung() As Boolean
        ReadOnly Property bIstPpsRueckmeldung() As Boolean
        ReadOnly Property bIstNeuePaletteAnlegenZulaessig() As Boolean
        ReadOnly Property bIstSollBeleg() As Boolean
        ReadOnly Property lZielbelegFortsetzenModus() As belteBex.MdeZielbelegFortsetzenModus
        ReadOnly Property lOnlineKommissionierungModus() As belteBex.MdeOnlineKommissionierungModus
        ReadOnly Property bMitPositionsReferenzen() As Boolean
        ReadOnly Property bIstPalettenLagerplatzAktualisieren() As Boolean
        ReadOnly Property bIstVerteiltePalettenZusammenfassen() As Boolean
        ReadOnly Property bIstSeriennummernInPalettenEinfuegen() As Boolean
        ReadOnly Property bMitUserFields() As Boolean
        ReadOnly Property bIstPpsVerladungVK() As Boolean
        ReadOnly Property bIstVerarbeitungNoOperation() As Boolean
        ''' <summary>
        ''' lExportDefinitionId is an Integer, like the other l-prefixed ID properties here.
        ''' </summary>
        ReadOnly Property lExportDefinitionId() As Integer
        ''' <summary>
        ''' nMitSollchargen is a Short, matching the return type of
        ''' MdeBelegarten.gnMdeBelegartMitSollChargen.
        ''' </summary>
        ReadOnly Property nMitSollchargen() As Short
        ReadOnly Property nPalInPalWirkung() As belteBex.MDE_MODES_PAL_IN_PAL_WIRKUNG
        ReadOnly Property sCommand() As String
        ReadOnly Property bMitPalettenSplit() As Boolean
        ReadOnly Property lDefaultZiellagerplatzID() As Integer
        ReadOnly Property lOnlineProduktionModus() As belteBex.MdeOnlineProduktionModus
        ReadOnly Property lStuecklistenModusPSL() As belteBex.MdeStuecklistenModes
        ReadOnly Property lStuecklistenModusHSL() As belteBex.MdeStuecklistenModes
        ReadOnly Property lStuecklistenModusRL() As belteBex.MdeStuecklistenModes
        ReadOnly Property bIstVersandVK() As Boolean
        ''' <summary>
        ''' nReservierung is a Short.
        ''' </summary>
        ReadOnly Property nReservierung() As Short
    End Interface

    ''' <summary>
    ''' Declares no members.
    ''' </summary>
    Public Interface __MdeBelegart
    End Interface

    ''' <summary>
    ''' Adds nothing to _MdeBelegart; all properties come through inheritance.
    ''' </summary>
    Public Interface MdeBelegart
        Inherits _MdeBelegart
    End Interface

End Namespace
