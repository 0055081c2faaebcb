Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Imports OLSysIInterop90

Namespace belviMex
'================================================================================
' Interface _EtikettenConfig
' ==========================
<ComImport(), Guid("D13949A6-D60E-4BF6-81AD-69DC640CB040")> _
Public Interface _EtikettenConfig
    ''' <summary>
    ''' Member order defines the vtable layout of a ComImport interface, and each property with
    ''' getter and setter takes two slots, so inserting, removing or reordering lines shifts every
    ''' later slot and makes calls land on the wrong COM method. DispIds from here through
    ''' MengenDirty rise by exactly one per line with no gaps. Short marshals as a 16-bit integer,
    ''' so values outside -32768 to 32767 cannot be passed.
    ''' </summary>
    <DispId(1073938432)> Property Mandant() As Short
    <DispId(1073938433)> Property Kto() As String
    <DispId(1073938434)> Property Artikelnummer() As String
    <DispId(1073938435)> Property AuspraegungId() As Integer
    <DispId(1073938436)> Property Matchcode() As String
    <DispId(1073938437)> Property Bezeichnung1() As String
    <DispId(1073938438)> Property Bezeichnung2() As String
    <DispId(1073938439)> Property ProbenetikettDrucker() As String
    <DispId(1073938440)> Property ProbenetikettBericht() As String
    <DispId(1073938441)> Property ProbenetikettAnzahl() As Short
    <DispId(1073938442)> Property PalettenetikettName() As String
    <DispId(1073938443)> Property PalettenetikettDrucker() As String
    ''' <summary>
    ''' These counts are Integer (32-bit), while ProbenetikettAnzahl above is Short, so the allowed
    ''' ranges differ between the two kinds of count.
    ''' </summary>
    <DispId(1073938444)> Property PalettenetikettAnzahl() As Integer
    <DispId(1073938445)> Property PalettenetikettName2() As String
    <DispId(1073938446)> Property PalettenetikettDrucker2() As String
    <DispId(1073938447)> Property PalettenetikettAnzahl2() As Integer
    <DispId(1073938448)> Property PalettenetikettNameVk() As String
    <DispId(1073938449)> Property PalettenetikettDruckerVk() As String
    <DispId(1073938450)> Property PalettenetikettAnzahlVk() As Integer
    <DispId(1073938451)> Property MitVaterPalettenEtikett() As Boolean
    <DispId(1073938452)> Property VaterPalettenEtikettName() As String
    <DispId(1073938453)> Property VaterPalettenetikettDrucker() As String
    <DispId(1073938454)> Property VaterPalettenEtikettAnzahl() As Integer
    <DispId(1073938455)> Property VaterPalettenEtikettLadungstraegerKz() As String
    <DispId(1073938456)> Property VaterPalettenEtikettMitVorschau() As Boolean
    <DispId(1073938457)> Property ChargennummerRegel() As Integer
    <DispId(1073938458)> Property ChargennummerPraefix() As String
    <DispId(1073938459)> Property ChargennummerSuffix() As String
    <DispId(1073938460)> Property ChargennummerManuelleEingabe() As Short
    <DispId(1073938461)> Property ChargenwechselNachSchicht() As Short
    <DispId(1073938462)> Property ChargenwechselNachDatumswechsel() As Short
    <DispId(1073938463)> Property ChargenwechselJeFertigungsauftrag() As Short
    ''' <summary>
    ''' A Currency-marshalled Decimal is converted to the COM CURRENCY format, a 64-bit integer
    ''' scaled by 10000, so only four decimal places survive. For example, 2.71828 comes back as
    ''' 2.7183. Values beyond roughly plus or minus 922 trillion fail the conversion with an
    ''' OverflowException.
    ''' </summary>
    <DispId(1073938464)> Property ChargenwechselNachMengeDiff() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938465)> Property ChargenwechselNachZeit() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938466)> Property ChargenwechselNachZeitME() As String
    <DispId(1073938467)> Property ChargenwechselNachMenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938468)> Property ChargenSonderregel() As String
    <DispId(1073938469)> Property ChargeSofortFreigeben() As Boolean
    <DispId(1073938470)> Property ChargenwechselWEFortsetzen() As Boolean
    <DispId(1073938471)> Property ChargenProbeJePalette() As Short
    <DispId(1073938472)> Property ChargenProbeJePaletteWdhTyp() As String
    <DispId(1073938473)> Property MHD() As Integer
    <DispId(1073938474)> Property MHDME() As String
    <DispId(1073938475)> Property MHDmax() As Integer
    <DispId(1073938476)> Property MHDaufWochentag() As Short
    <DispId(1073938477)> Property MHDaufTagImMonat() As Short
    <DispId(1073938478)> Property MHDSonderregel() As String
    <DispId(1073938479)> Property MHDManuelleEingabe() As Short
    ''' <summary>
    ''' Date crosses as an OLE Automation date, so the time of day travels as the fractional part of
    ''' a Double.
    ''' </summary>
    <DispId(1073938480)> Property MHDVorlageDatum() As Date
    <DispId(1073938481)> Property IstChargeOhneMHD() As Boolean
    <DispId(1073938482)> Property IstScannerMHDAutovergabe() As Boolean
    <DispId(1073938483)> Property FAChargeOhneMHDWechsel() As Boolean
    <DispId(1073938484)> Property GewichtBasisNetto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938485)> Property GewichtBasisBrutto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938486)> Property GewichtLMENetto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938487)> Property GewichtLMEBrutto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938488)> Property GewichtVKNetto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938489)> Property GewichtVKBrutto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938490)> Property GewichtVPNetto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938491)> Property GewichtVPBrutto() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938492)> Property VerweildauerModus() As Short
    <DispId(1073938493)> Property VerweildauerHersteller() As Integer
    <DispId(1073938494)> Property VerweildauerZentrallager() As Integer
    <DispId(1073938495)> Property VerweildauerVerkaufsstelle() As Integer
    <DispId(1073938496)> Property VerweildauerEndverbraucher() As Integer
    <DispId(1073938497)> Property MehrproduktionZulaessig() As Boolean
    <DispId(1073938498)> Property UmrechnungPaletteVerbraucherVP() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938499)> Property VerbraucherEinheitME() As String
    <DispId(1073938500)> Property VPVKUmrechnung() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938501)> Property EANPalette() As String
    <DispId(1073938502)> Property EANUnterVP() As String
    <DispId(1073938503)> Property Lagen() As Short
    <DispId(1073938504)> Property StckLage() As Short
    <DispId(1073938505)> Property NVENummernkreis() As String
    <DispId(1073938506)> Property PreisHandelseinheit1() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938507)> Property CUinVKME() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938508)> Property UmrechnungHandelseinheit() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938509)> Property MengeartHandelseinheit() As Short
    <DispId(1073938510)> Property HandelseinheitME() As String
    <DispId(1073938511)> Property EANHandelseinheit() As String
    ''' <summary>
    ''' Unlike the neighbouring conversion factors marshalled as Currency, this one is a plain
    ''' Double, so it is not cut to four decimal places but is subject to binary floating-point
    ''' rounding. Its type is part of the COM signature and cannot be changed on this side alone.
    ''' </summary>
    <DispId(1073938512)> Property UmrechnungVerbrauchereinheit() As Double
    <DispId(1073938513)> Property MengeartVerbrauchereinheit() As Short
    <DispId(1073938514)> Property PalettenetikettMitChargendialog() As Boolean
    <DispId(1073938515)> Property PaletteMengeIstAenderbar() As Boolean
    <DispId(1073938516)> Property PickPlatzID() As Integer
    ''' <summary>
    ''' These two Boolean flags are separate slots from MengeartHandelseinheit and
    ''' MengeartVerbrauchereinheit, and nothing in the interface ties their values together.
    ''' </summary>
    <DispId(1073938517)> Property MengeArtHandelseinheitDefined() As Boolean
    <DispId(1073938518)> Property MengeArtVerbrauchereinheitDefined() As Boolean
    <DispId(1073938519)> Property ChargenPflicht() As Short
    <DispId(1073938520)> Property Nachweispflicht() As Short
    <DispId(1073938521)> Property MengeBasisEinheit() As String
    <DispId(1073938522)> Property MengeBasisNKS() As Short
    <DispId(1073938523)> Property MengeVKUmrechnung() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938524)> Property MengeVKEinheit() As String
    <DispId(1073938525)> Property MengeVKNKS() As Short
    <DispId(1073938526)> Property MengeLagerUmrechnung() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938527)> Property MengeLagerEinheit() As String
    <DispId(1073938528)> Property MengeLagerNKS() As Short
    <DispId(1073938529)> Property MengeVPUmrechnung() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938530)> Property MengeVPEinheit() As String
    <DispId(1073938531)> Property MengeVPNKS() As Short
    <DispId(1073938532)> Property IstPalettenArtikel() As Boolean
    <DispId(1073938533)> Property IstMengenAufteilungManuell() As Boolean
    <DispId(1073938534)> Property LageHoehe() As <MarshalAs(UnmanagedType.Currency)> Decimal
    <DispId(1073938535)> Property PAO() As Short
    <DispId(1073938536)> Property PAOHinweis() As String
    <DispId(1073938537)> Property PAOME() As String
    <DispId(1073938538)> Property DruckModusAnalysezertifikat() As Short
    <DispId(1073938539)> Property MitChargenAnalysenEK() As Boolean
    <DispId(1073938540)> Property MitChargenAnalysenVK() As Boolean
    <DispId(1073938541)> Property MitQSPruefung() As Boolean
    <DispId(1073938542)> Property QSPruefungSperrgrund() As String
    ''' <summary>
    ''' Last member of the consecutive DispId block. The members below use DispIds from two other
    ''' ranges in non-ascending order, so their position in this list, not their DispId, fixes their
    ''' vtable slot.
    ''' </summary>
    <DispId(1073938543)> Property MengenDirty() As Boolean

    ''' <summary>
    ''' Only a getter slot is declared for these two, so they cannot be set through this interface.
    ''' </summary>
    <DispId(1745027075)> ReadOnly Property bChargen() As Boolean
    <DispId(1745027074)> ReadOnly Property bSerienNr() As Boolean
    ''' <summary>
    ''' The parameter is a Mandant object from OLSysIInterop90, not the Mandant Short property
    ''' above; the two are unrelated at this level and must not be confused. The result is a String.
    ''' </summary>
    <DispId(1610809348)> Function PickPlatz(ByVal oMan As OLSysIInterop90.Mandant) As String
    ''' <summary>
    ''' This property takes and returns an object from lorroNix rather than a value. What callers get
    ''' back depends on the implementing class.
    ''' </summary>
    <DispId(1745027073)> Property oLadungstraeger() As lorroNix.jallaRexPos
    ''' <summary>
    ''' Only a getter exists, so the collection reference itself cannot be replaced through this
    ''' interface.
    ''' </summary>
    <DispId(1745027072)> ReadOnly Property colLagentrenner() As lorroNix.jallaRexCol
    ''' <summary>
    ''' Returns the validation outcome as a Boolean. The ErrorCollection is an object passed ByVal,
    ''' so the reference is copied, and the implementation can still record entries into the
    ''' caller's collection.
    ''' </summary>
    <DispId(1610809349)> Function bValidatePalettenEtikett(ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean
    ''' <summary>
    ''' Returns the concrete EtikettenConfig class rather than this interface, so every
    ''' implementation must produce that class.
    ''' </summary>
    <DispId(1610809350)> Function Clone() As EtikettenConfig
    ''' <summary>
    ''' Takes an EtikettenConfig rather than Object, so this is a separate overload next to
    ''' Object.Equals. A call whose argument is typed as Object binds to Object.Equals and never
    ''' reaches this COM method.
    ''' </summary>
    <DispId(1610809351)> Function Equals(ByVal config As EtikettenConfig) As Boolean
End Interface
End Namespace
