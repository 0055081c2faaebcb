' The lorroNix type library (the pallet facade's own COM interfaces) as plain .NET interfaces,
' taken from the facade's Implements clauses: X is the coclass interface, _X its default interface.
Namespace Global.lorroNix

    ''' <summary>
    ''' Declares nothing. Every palette member sits on abaPalette, so a reference held only as
    ''' _abaPalette exposes none of them.
    ''' </summary>
    Public Interface _abaPalette
    End Interface

    ''' <summary>
    ''' Also inherits obvetorPalette, so an abaPalette can be handed wherever obvetorPalette is
    ''' expected; abaKomBeleg.oMischpalette returns its abaPalette wrapper that way. Most fields are
    ''' read/write, but identity values such as sVersandeinheit and nBelegjahr are read-only.
    ''' </summary>
    Public Interface abaPalette
        Inherits _abaPalette, obvetorPalette
        ReadOnly Property sVersandeinheit() As String
        ReadOnly Property nBelegjahr() As Short
        ''' <summary>
        ''' lLfdNummerInCharge can be set, while lLfdNummerInFA below is read-only.
        ''' </summary>
        Property lLfdNummerInCharge() As Integer
        ReadOnly Property lLfdNummerInFA() As Integer
        ''' <summary>
        ''' The parent link is read-only here. The members that take a vaterPalette argument are
        ''' PalettenManager.AddPalette2Palette and RemovePaletteFromVater, and ChildPaletten returns
        ''' child palettes as an abaPaletten.
        ''' </summary>
        ReadOnly Property oVaterPalette() As lorroNix.abaPalette
        ReadOnly Property sRFID() As String
        ''' <summary>
        ''' Typed as abaFREIGABE_STATUS, whose members are 0, 1 and 2. Like any enum property, it
        ''' can still carry another Integer if one is cast in.
        ''' </summary>
        Property nFreigabeStatus() As abaIRueckBasic90.abaFREIGABE_STATUS
        Property lLagerPlatzID() As Integer
        Property bIstInBestand() As Boolean
        ''' <summary>
        ''' The three weights are read-only, unlike most palette fields, so they come from the
        ''' implementation rather than from callers.
        ''' </summary>
        ReadOnly Property cNettogewicht() As Decimal
        ReadOnly Property cBruttogewicht() As Decimal
        ReadOnly Property cTaragewicht() As Decimal
        ''' <summary>
        ''' Returns one carrier as jallaRexPos, while colLagentrenner returns a jallaRexCol list. On
        ''' jallaRexPos, lTyp takes Ladungstraegertyp, where Ladungstraeger is 0 and Lagentrenner is
        ''' 1.
        ''' </summary>
        ReadOnly Property oLadungstraeger() As lorroNix.jallaRexPos
        ReadOnly Property oHauptPalette() As lorroNix.abaPalette
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ''' <summary>
        ''' Positionen's Item is not Default, so palette.Positionen(0) does not compile; write
        ''' palette.Positionen.Item(0).
        ''' </summary>
        ReadOnly Property Positionen() As lorroNix.abaPalettePositionen
        ReadOnly Property ChildPaletten() As lorroNix.abaPaletten
        ''' <summary>
        ''' Custom fields are reachable two ways: through the UserProperties collection, or through
        ''' UserDefinedProperty(sName) as a named Object value that can be read and assigned.
        ''' </summary>
        ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection
        Property UserDefinedProperty(sName As String) As Object
        ''' <summary>
        ''' Both calls take only an account string and return Boolean. The Friend
        ''' PalettenDataProvider.SetKunde and SetLieferant in the .Engine partial return the engine
        ''' data provider's Boolean unchanged.
        ''' </summary>
        Function bSetKunde(ByVal kto As String) As Boolean
        Function bSetLieferant(ByVal kto As String) As Boolean
        ''' <summary>
        ''' Declaring ToString on the interface sends callers to the member the class maps to it; a
        ''' class can map its Object.ToString override here.
        ''' </summary>
        Function ToString() As String
        Property bAktiv() As Boolean
        Property bIstAnbruchPalette() As Boolean
        Property bIstGeloescht() As Boolean
        Property bIstScanVerarbeitet() As Boolean
        Property bIstVerarbeitet2Fertigmeldung() As Boolean
        ''' <summary>
        ''' These Date properties are value types, so none of them can hold Nothing; an unset date
        ''' reads as whatever value the implementation keeps.
        ''' </summary>
        Property dtFreigabedatum() As Date
        Property dtGedrucktDatum() As Date
        Property dtGescanntDatum() As Date
        Property dtHerstellungsdatum() As Date
        Property dtStatusDatum() As Date
        ''' <summary>
        ''' Document references come in EK and VK pairs, all read/write: lBelIDEK/lBelIDVK,
        ''' lVorIDEK/lVorIDVK, and further down sBelegnummerEK/sBelegnummerVK.
        ''' </summary>
        Property lBelIDEK() As Integer
        Property lBelIDVK() As Integer
        Property lKundeAdressNr() As Integer
        Property lLetzteInventurBelegID() As Integer
        Property lLieferantAdressNr() As Integer
        Property lPalettenEtikettenJob() As Integer
        Property lPalId() As Integer
        Property lProdAuftragNr() As Integer
        Property lSchichtID() As Integer
        Property lVorIDEK() As Integer
        Property lVorIDVK() As Integer
        Property lZiellagerPlatzId() As Integer
        Property nSchichtart() As Short
        Property nSchichtnummer() As Short
        Property nSperrGrund() As Short
        Property nVaterBelegJahr() As Short
        Property sBelegnummerEK() As String
        Property sBelegnummerVK() As String
        Property sBestellnummer() As String
        Property sFreigegebenVon() As String
        Property sGuid() As String
        Property sHergestelltVon() As String
        ''' <summary>
        ''' Kunde and Lieferant each have eleven parallel string properties: sKunde or sLieferant
        ''' itself plus Anrede, ILN, Land, Matchcode, Name1, Name2, Ort, Plz, Strasse and Zusatz.
        ''' Each also has an Integer AdressNr.
        ''' </summary>
        Property sKunde() As String
        Property sKundeAnrede() As String
        Property sKundeILN() As String
        Property sKundeLand() As String
        Property sKundeMatchcode() As String
        Property sKundeName1() As String
        Property sKundeName2() As String
        Property sKundeOrt() As String
        Property sKundePlz() As String
        Property sKundeStrasse() As String
        Property sKundeZusatz() As String
        Property sLangtext() As String
        Property sLieferant() As String
        Property sLieferantAnrede() As String
        Property sLieferantILN() As String
        Property sLieferantLand() As String
        Property sLieferantMatchcode() As String
        Property sLieferantName1() As String
        Property sLieferantName2() As String
        Property sLieferantOrt() As String
        Property sLieferantPlz() As String
        Property sLieferantStrasse() As String
        Property sLieferantZusatz() As String
        Property sMaschinenNr() As String
        Property sStatusBearbeiter() As String
        Property sTransporteinheit() As String
        Property sVaterVersandeinheit() As String
        Function Clone() As lorroNix.abaPalette
        Sub RFIDGenerate()
        ''' <summary>
        ''' Takes an article number and a variant id, the same pair that abaPalettePos.bSetArtikel
        ''' accepts, and returns the position as abaPalettePos.
        ''' </summary>
        Function oAddPosition(ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer) As lorroNix.abaPalettePos
        ReadOnly Property colLagentrenner() As lorroNix.jallaRexCol
    End Interface

    Public Interface _abaPaletteDruck
    End Interface

    ''' <summary>
    ''' Every member is read-only except bIstGedruckt, so the printed flag is the only thing a
    ''' caller can change through this interface.
    ''' </summary>
    Public Interface abaPaletteDruck
        Inherits _abaPaletteDruck
        ReadOnly Property sVersandeinheit() As String
        ReadOnly Property nBelegjahr() As Short
        ReadOnly Property bDruckMitVorschau() As Boolean
        ReadOnly Property bIstMischpalette() As Boolean
        ReadOnly Property lDruckJobID() As Integer
        ''' <summary>
        ''' Despite its l prefix, this is typed OLAbfITool90.AbfErfassungsart, the same enum the
        ''' print-prepare calls take as erfassungsart.
        ''' </summary>
        ReadOnly Property lErfassungsart() As OLAbfITool90.AbfErfassungsart
        ReadOnly Property nAnzahlEtiketten() As Short
        ReadOnly Property sBericht() As String
        ReadOnly Property sDrucker() As String
        Function ToString() As String
        Property bIstGedruckt() As Boolean
        ReadOnly Property lDruckJobIDsubID() As Integer
    End Interface

    ''' <summary>
    ''' The Default Item sits on this underscore interface and the rest on abaPaletteDruckCol, which
    ''' inherits it, so col(i) works on either type.
    ''' </summary>
    Public Interface _abaPaletteDruckCol
        Inherits System.Collections.IEnumerable
        Default ReadOnly Property Item(index As Integer) As lorroNix.abaPaletteDruck
    End Interface

    Public Interface abaPaletteDruckCol
        Inherits _abaPaletteDruckCol
        Sub Add(item As lorroNix.abaPaletteDruck)
        Sub AddWithKey(item As lorroNix.abaPaletteDruck, key As String)
        ReadOnly Property Count() As Integer
        ''' <summary>
        ''' Returns Object rather than Boolean, so with Option Strict On a caller must convert it,
        ''' for example CBool(col.bExists(key)). abaPaletten.bExists below has the same shape.
        ''' </summary>
        Function bExists(key As String) As Object
        Function oItemByKey(key As String) As lorroNix.abaPaletteDruck
        Sub Remove(index As Integer)
        ''' <summary>
        ''' Takes no arguments and returns one Boolean for the whole collection.
        ''' </summary>
        Function ContinuousPrintingPossible() As Boolean
    End Interface

    Public Interface _abaPaletten
        Inherits System.Collections.IEnumerable
        Default ReadOnly Property Item(index As Integer) As lorroNix.abaPalette
    End Interface

    Public Interface abaPaletten
        Inherits _abaPaletten
        ''' <summary>
        ''' Takes the Mandant and an ErrorCollection and returns Object, unlike
        ''' abaPalettePos.bInitialize, which returns Boolean.
        ''' </summary>
        Function bInitialize(man As OLSysIInterop90.Mandant, errors As OLSysIInterop90.ErrorCollection) As Object
        Sub Add(pal As lorroNix.abaPalette)
        Sub AddWithKey(pal As lorroNix.abaPalette, key As String)
        ReadOnly Property Count() As Integer
        ''' <summary>
        ''' Read-only values that belong to the collection itself rather than to any one palette.
        ''' </summary>
        ReadOnly Property sLadungstraeger() As String
        ReadOnly Property cLadungstraegerLaenge() As Decimal
        Function bExists(key As String) As Object
        Function oItemByKey(key As String) As lorroNix.abaPalette
        Sub Remove(index As Integer)
        ''' <summary>
        ''' Takes two sort keys, each with its own descending flag. With only SortOrder1 given, the
        ''' call is ascending with SortPalettenByNVE ascending as the second key, so
        ''' sortBy(SortPalettenByLagerplatz) equals sortBy(SortPalettenByLagerplatz, False,
        ''' SortPalettenByNVE, False).
        ''' </summary>
        Sub sortBy(SortOrder1 As lorroNix.SortPaletten, Optional desc As Boolean = False, Optional SortOrder2 As lorroNix.SortPaletten = lorroNix.SortPaletten.SortPalettenByNVE, Optional desc2 As Boolean = False)
        Sub Clear()
        ''' <summary>
        ''' Takes a Mandant again, separately from bInitialize, and returns the carriers as a
        ''' jallaRexCol.
        ''' </summary>
        Function oGetLadungstraegerCollection(man As OLSysIInterop90.Mandant) As lorroNix.jallaRexCol
        Function Clone() As lorroNix.abaPaletten
        ''' <summary>
        ''' Sort defaults to NONE (0) when omitted.
        ''' </summary>
        Function ToPalPosReferenceCollection(Optional Sort As lorroNix.PalettenPosRefSortModeEnum = lorroNix.PalettenPosRefSortModeEnum.NONE) As lorroNix.abaPalPosReferenzen
    End Interface

    Public Interface _abaPalettePos
    End Interface

    Public Interface abaPalettePos
        Inherits _abaPalettePos
        ''' <summary>
        ''' Typed Object, so the interface does not fix the parent's type; under Option Strict On
        ''' callers cast with CType or DirectCast before use.
        ''' </summary>
        ReadOnly Property oParent() As Object
        ReadOnly Property sVersandeinheit() As String
        ReadOnly Property nBelegjahr() As Short
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property lStId() As Integer
        ReadOnly Property lReferenzStID() As Integer
        ReadOnly Property nStuecklistenTyp() As Short
        ReadOnly Property sUrsprungsVersandeinheit() As String
        ReadOnly Property nUrsprungsBelegJahr() As Short
        ''' <summary>
        ''' Quantity data comes per unit kind (Basis, VK, EK, Lager, VP, Handelseinheit,
        ''' Verbrauchereinheit), each with a Decimal quantity or factor, a unit string and a Short
        ''' NKS. All of these are read-only; SetMenge and the SetMengeart calls further down are the
        ''' writing members.
        ''' </summary>
        ReadOnly Property cUrsprungsMenge() As Decimal
        ReadOnly Property sUrsprungsME() As String
        ''' <summary>
        ''' The only writable quantity field. The Handelseinheit and Verbrauchereinheit Mengeart
        ''' values are read-only and have their own Set calls.
        ''' </summary>
        Property nMengeart() As Short
        ReadOnly Property nMengeartHandelseinheit() As Short
        ReadOnly Property nMengeartVerbrauchereinheit() As Short
        ReadOnly Property cMenge() As Decimal
        ReadOnly Property cMengeBasis() As Decimal
        ReadOnly Property sMengeBasisEinheit() As String
        ReadOnly Property nMengeBasisNKS() As Short
        ReadOnly Property cMengeVKUmrechnung() As Decimal
        ReadOnly Property sMengeVKEinheit() As String
        ReadOnly Property nMengeVKNKS() As Short
        ReadOnly Property cMengeEKUmrechnung() As Decimal
        ReadOnly Property sMengeEKEinheit() As String
        ReadOnly Property nMengeEKNKS() As Short
        ReadOnly Property cMengeLagerUmrechnung() As Decimal
        ReadOnly Property sMengeLagerEinheit() As String
        ReadOnly Property nMengeLagerNks() As Short
        ReadOnly Property cMengeVPUmrechnung() As Decimal
        ReadOnly Property sMengeVPEinheit() As String
        ReadOnly Property nMengeVPNKS() As Short
        ReadOnly Property cMengeHandelseinheiten() As Decimal
        ReadOnly Property cMengeHandelseinheitUmrechnung() As Decimal
        ReadOnly Property nMengeHandelseinheitNks() As Short
        ReadOnly Property cMengeVerbrauchereinheitenJeHandelseinheit() As Decimal
        ReadOnly Property cMengeVerbrauchereinheiten() As Decimal
        ''' <summary>
        ''' The only Double among the quantity members. Combining it with the Decimal values needs
        ''' CDec, and values such as 0.1 are not exact in Double, so the last places can differ.
        ''' </summary>
        ReadOnly Property dMengeVerbrauchereinheitUmrechnung() As Double
        ReadOnly Property nMengeVerbrauchereinheitNks() As Short
        ReadOnly Property cNettogewicht() As Decimal
        ReadOnly Property cBruttogewicht() As Decimal
        ReadOnly Property cTaragewicht() As Decimal
        ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection
        Property UserDefinedProperty(name As String) As Object
        ReadOnly Property SubPositionen() As lorroNix.abaPalettePositionen
        ReadOnly Property chargen() As lorroNix.abaChargen
        ReadOnly Property SerienNr() As OLAbfILager90.SeriennummernEintraege
        ReadOnly Property sArtikelnummer() As String
        ReadOnly Property lAuspraegungId() As Integer
        ReadOnly Property sMengeneinheit() As String
        ReadOnly Property sMEHandelseinheit() As String
        ReadOnly Property sMEVerbrauchereinheit() As String
        Function bInitialize(man As OLSysIInterop90.Mandant, errors As OLSysIInterop90.ErrorCollection) As Boolean
        Sub RecalcPackschema(Optional refreshArtikel As Boolean = False)
        ''' <summary>
        ''' The optional EK arguments default to 0, Nothing and 0. An omitted mengeEKEinheit
        ''' therefore arrives as Nothing, while SetMenge's omitted mengeneinheit arrives as an empty
        ''' string.
        ''' </summary>
        Function bSetArtikel(sArtikelnummer As String, lAuspraegungId As Integer, Optional mengeEKUmrechnung As Decimal = 0, Optional mengeEKEinheit As String = Nothing, Optional mengeEKNKS As Short = 0) As Boolean
        ''' <summary>
        ''' bEK defaults to False, and the EK conversion factor and decimals default to 0, as in
        ''' bSetArtikel.
        ''' </summary>
        Sub SetMenge(cMenge As Decimal, nMengeart As Short, Optional mengeneinheit As String = "", Optional bEK As Boolean = False, Optional mengeEKUmrechnung As Decimal = 0, Optional mengeEKNKS As Short = 0)
        ''' <summary>
        ''' Takes the Mengeart as AbfMengenEnum, while SetMengeartVerbrauchereinheit takes a plain
        ''' Short.
        ''' </summary>
        Sub SetMengeartHandelseinheit(nMengeart As OLSysIInterop90.AbfMengenEnum)
        ''' <summary>
        ''' The count per Handelseinheit and the conversion factor both default to 0 when left out,
        ''' here and in SetMengeartVerbrauchereinheit.
        ''' </summary>
        Sub SetMengeVerbrauchereinheit(menge As Decimal, mengeart As Short, Optional Mengeneinheit As String = "", Optional MengeVerbrauchereinheitenJeHandelseinheit As Decimal = 0, Optional MengenUmrechnung As Decimal = 0)
        Sub SetMengeartVerbrauchereinheit(mengeart As Short, Optional Mengeneinheit As String = "", Optional MengeVerbrauchereinheitenJeHandelseinheit As Decimal = 0, Optional MengenUmrechnung As Decimal = 0)
        ''' <summary>
        ''' RefreshMengen and RefreshMengen2 share one signature, each with ek defaulting to False.
        ''' </summary>
        Sub RefreshMengen(Optional ek As Boolean = False)
        Sub RefreshMengen2(Optional ek As Boolean = False)
        Sub Recalc()
        Sub RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
        Property bStuecklistenAndruck() As Boolean
        Property dtStatusDatum() As Date
        ''' <summary>
        ''' Langtext is read-only and sLangtext is write-only, so the text is read through one name
        ''' and assigned through the other.
        ''' </summary>
        ReadOnly Property Langtext() As String
        Property lAnzahlIEKartonProLage() As Integer
        Property lAnzahlLagen() As Integer
        Property lSourceRefStID() As Integer
        Property lSourceStID() As Integer
        Property nSourceBelegJahr() As Short
        Property sBezeichnung1() As String
        Property sBezeichnung2() As String
        Property sEANHandelseinheit() As String
        Property sEANHandelseinheitIndustrie() As String
        Property sEANVerbrauchereinheit() As String
        Property sGuid() As String
        WriteOnly Property sLangtext() As String
        Property sReferenzArtikelnummer() As String
        Property sSourceNVE() As String
        Property StatusBearbeiter() As String
        ''' <summary>
        ''' The three parameters have the types of sVersandeinheit, nBelegjahr and lStId, and the
        ''' result is a Boolean.
        ''' </summary>
        Function bInit(Versandeinheit As String, BelegJahr As Short, StID As Integer) As Boolean
        Function bValidate() As Boolean
        Function ToLagerPosition(palpos As lorroNix.abaPalettePos) As OLAbfILager90.clsAbfLagerPosition
        ''' <summary>
        ''' Read/write, unlike most position data, and of the same type that ToLagerPosition
        ''' returns.
        ''' </summary>
        Property oLagerPosition() As OLAbfILager90.clsAbfLagerPosition
        Function ToPalPosReferenzen() As lorroNix.abaPalPosReferenzen
    End Interface

    Public Interface _abaPalettePositionen
        Inherits System.Collections.IEnumerable
        ''' <summary>
        ''' Item has no Default here, unlike on abaPaletten, so positions are read with .Item(i).
        ''' </summary>
        ReadOnly Property Item(Index As Integer) As lorroNix.abaPalettePos
    End Interface

    Public Interface abaPalettePositionen
        Inherits _abaPalettePositionen
        ''' <summary>
        ''' Takes the position first and the key second; oItemByKey looks items up by a String key.
        ''' </summary>
        Sub AddWithKey(palPos As lorroNix.abaPalettePos, key As String)
        Sub Add(oPalPos As lorroNix.abaPalettePos)
        ReadOnly Property Count() As Integer
        Function oItemByKey(key As String) As lorroNix.abaPalettePos
        Sub Remove(index As Integer)
    End Interface

    Public Interface _abaPalPosRef
    End Interface

    ''' <summary>
    ''' The identity values are read-only and come in through Initialize's six arguments.
    ''' GetCollectionKey takes four of them (versandeinheit, belegjahr, stId, charge) and leaves out
    ''' the article and variant; CollectionKey reads back a String.
    ''' </summary>
    Public Interface abaPalPosRef
        Inherits _abaPalPosRef
        ReadOnly Property Versandeinheit() As String
        ReadOnly Property BelegJahr() As Short
        ReadOnly Property StId() As Integer
        ReadOnly Property Artikelnummer() As String
        ReadOnly Property AuspraegungId() As Integer
        ReadOnly Property BewegungsId() As Integer
        ReadOnly Property Charge() As String
        Function Clone() As lorroNix.abaPalPosRef
        Function GetCollectionKey(versandeinheit As String, belegjahr As Short, stId As Integer, charge As String) As String
        ReadOnly Property HerstellungsDatum() As Date
        Sub Initialize(sVersandeinheit As String, nBelegjahr As Short, lStId As Integer, sArtikel As String, lAuspraegungId As Integer, sCharge As String)
        ''' <summary>
        ''' mergeBestand is a required Boolean, as in abaPalPosReferenzen.Merge, so every merge call
        ''' must say whether the stock value is included.
        ''' </summary>
        Sub Merge(oItem As lorroNix.abaPalPosRef, mergeBestand As Boolean)
        ReadOnly Property MHD() As Date
        ReadOnly Property PlatzId() As Integer
        Sub Reserve(LagerPos As OLAbfILager90.clsAbfLagerPosition)
        ReadOnly Property ReservedLagerPos() As OLAbfILager90.clsAbfLagerPosition
        Function GetNotReserved() As OLAbfILager90.clsAbfLagerPosition
        Function ToLagerPos() As OLAbfILager90.clsAbfLagerPosition
        Sub ReserveMengeBasis(MengeBasis As Decimal)
        ReadOnly Property SeriennummernEintraege() As OLAbfILager90.SeriennummernEintraege
        ReadOnly Property ChargenEintraege() As OLAbfILager90.ChargenEintraege
        ReadOnly Property CollectionKey() As String
        ReadOnly Property MengeBasisBestand() As Decimal
        ''' <summary>
        ''' Returns the lorroNix.MengeCalculator, whose GetMenge and GetMengeBasis each take a
        ''' quantity and an AbfArtikelMengenart.
        ''' </summary>
        ReadOnly Property MengeCalculator() As lorroNix.MengeCalculator
    End Interface

    Public Interface _abaPalPosReferenzen
        Inherits System.Collections.IEnumerable
        ''' <summary>
        ''' Shadows hides IEnumerable.GetEnumerator by name. An implementing class can satisfy both
        ''' with one method that names both members in its Implements clause.
        ''' </summary>
        Shadows Function GetEnumerator() As System.Collections.IEnumerator
        ''' <summary>
        ''' Item is not Default, so callers write refs.Item(i).
        ''' </summary>
        ReadOnly Property Item(ByVal Index As Integer) As lorroNix.abaPalPosRef
    End Interface

    Public Interface abaPalPosReferenzen
        Inherits _abaPalPosReferenzen
        Sub Add(ByVal oItem As lorroNix.abaPalPosRef)
        ReadOnly Property Count() As Integer
        Function oItemByKey(ByVal sKey As String) As lorroNix.abaPalPosRef
        Sub Remove(ByVal lIndex As Integer)
        Sub RemoveByKey(ByVal sKey As String)
        Sub Merge(ByVal oReferenzen As lorroNix.abaPalPosReferenzen, ByVal bMergeBestand As Boolean)
        ''' <summary>
        ''' Reserving on the collection takes three forms: by Basis quantity, by batch entries and
        ''' by serial-number entries. MengeBasisReserved returns one Decimal.
        ''' </summary>
        Sub Reserve(ByVal MengeBasis As Decimal)
        Sub ReserveChargen(ByVal Chargen As OLAbfILager90.ChargenEintraege)
        Sub ReserveSerienNr(ByVal SerienNrn As OLAbfILager90.SeriennummernEintraege)
        ''' <summary>
        ''' sortBy is required here, unlike ToPalPosReferenceCollection's Sort, which defaults to
        ''' NONE.
        ''' </summary>
        Sub Sort(ByVal sortBy As lorroNix.PalettenPosRefSortModeEnum)
        ''' <summary>
        ''' A read/write flag. PalettenDataProvider.RenewPalPosReferencenFromBelegPosition has its
        ''' own setIstManuell parameter.
        ''' </summary>
        Property istManuell() As Boolean
        Function MengeBasisReserved() As Decimal
        Sub Clear()
    End Interface

    ''' <summary>
    ''' Most helpers take the Mandant explicitly; the two EAN check-digit calls and
    ''' goGetLadungstraegerContainer take none.
    ''' </summary>
    Public Interface BasicFunctions
        Inherits _BasicFunctions
        Function gsFormatPalettennummer(ByVal man As OLSysIInterop90.Mandant, ByVal palId As Integer) As String
        Function gsFormatVersandeinheit(ByVal man As OLSysIInterop90.Mandant, ByVal nve As String) As String
        Function gsVersandeinheit2Palettennummer(ByVal man As OLSysIInterop90.Mandant, ByVal nve As String) As String
        Function gsPalettenID2Versandeinheit(ByVal man As OLSysIInterop90.Mandant, ByVal palId As Integer, ByVal externalILN As Integer) As String
        Function gbEANPruefzifferCalc(ByVal eannumber As String, ByVal pz As String) As Boolean
        Function gbEANPruefzifferCheck(ByVal number As String, ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean
        Function glGetNextPalettennummer(ByVal man As OLSysIInterop90.Mandant, ByVal arbeitsplatzNummer As Short, ByVal addIn As Object, ByVal silentValidation As Boolean, ByVal errors As OLSysIInterop90.ErrorCollection) As Integer
        ''' <summary>
        ''' glBetriebsnummer and goGetLadungstraegerContainer are parameterized read-only
        ''' properties, so they are called like functions, for example bf.glBetriebsnummer(man).
        ''' </summary>
        ReadOnly Property glBetriebsnummer(ByVal man As OLSysIInterop90.Mandant) As Integer
        ''' <summary>
        ''' Returns a jallaRexCon, whose colLadungstraeger builds a new jallaRexCol around the
        ''' container's list on each read.
        ''' </summary>
        ReadOnly Property goGetLadungstraegerContainer(ByVal beleg As OLAbfIBeleg90.AbfBeleg) As lorroNix.jallaRexCon
        ''' <summary>
        ''' The three Belegart checks share one signature (Mandant, belegKennzeichen,
        ''' AbfErfassungsart). The Wirkung variant returns a Short, the other two a Boolean.
        ''' </summary>
        Function gnBelegartLagerbuchungWirkung(ByVal man As OLSysIInterop90.Mandant, ByVal belegKennzeichen As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Short
        Function gbBelegartMitLadungstraeger(ByVal man As OLSysIInterop90.Mandant, ByVal belegKennzeichen As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
        Function gbBelegartMitPalettenErfassung(ByVal man As OLSysIInterop90.Mandant, ByVal belegKennzeichen As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
        Function gnFreigabeStatusPalette(ByVal man As OLSysIInterop90.Mandant, ByVal sNVE As String, ByVal nBelegjahr As Short, ByVal lAbfBereich As lorroNix.aoAbfBereichEnum) As abaIRueckBasic90.abaFREIGABE_STATUS
        ''' <summary>
        ''' Three factory functions return a PalettenManager: from a document, from a stock booking,
        ''' or from an FfRueckmeldungPos.
        ''' </summary>
        Function goGetPalettenManager(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) As lorroNix.PalettenManager
        Function goGetPalManagerLagerbuchung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.PalettenManager
        Function goGetPalManagerFfRueckmeldungPos(ByVal oMan As OLSysIInterop90.Mandant, ByVal oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos) As lorroNix.PalettenManager
        ''' <summary>
        ''' gResetLadungstraegerContainer and gRenewLadungstraegerContainer take the same Mandant
        ''' and document.
        ''' </summary>
        Sub gResetLadungstraegerContainer(ByVal man As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub gRenewLadungstraegerContainer(ByVal man As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg)
    End Interface

    Public Interface _BasicFunctions
    End Interface

    ''' <summary>
    ''' Every flag is read/write. The six Create calls take different sources (none, Beleg, BelPos,
    ''' LagerBuchung, Rueckmeldung, FfRueckmeldungPos), the same source types that appear across
    ''' PalettenDataProvider.
    ''' </summary>
    Public Interface BehaviorConfig
        Inherits _BehaviorConfig
        Property GesperrtePalettenZulaessig() As Boolean
        Property OnlineKommisionierungModus() As lorroNix.OnlineKommissionierungModus
        Property IstMengePalettenAenderbar() As Boolean
        Property IstPalettenLagerplatzAktualisieren() As Boolean
        Property IstVerteiltePalettenZusammenfassen() As Boolean
        ''' <summary>
        ''' Uses PalLagerWirkung, where Abgang is -1, so the stored value is signed and cannot be
        ''' used as a 0-based index.
        ''' </summary>
        Property LagerWirkung() As lorroNix.PalLagerWirkung
        Property NichtVorhandenePalettenZulaessig() As Boolean
        Property PaletteNegativeMengeZulassig() As Boolean
        Property PalettePruefBestand() As lorroNix.PalettenBestandCheck
        Property Split() As Boolean
        Sub CreateFromBelPos(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBelPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub CreateFromLagerBuchung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung)
        Sub CreateFromRueckmeldung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oRueck As OLPpsIRueck90.Rueckmeldung)
        Sub Create(man As OLSysIInterop90.Mandant)
        Sub CreateFromBeleg(man As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub CreateFromFfRueckmeldungPos(oMan As OLSysIInterop90.Mandant, oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos)
    End Interface

    Public Interface _BehaviorConfig
    End Interface

    Public Interface ExportHelper
        Inherits _ExportHelper
        ''' <summary>
        ''' bCultureInvariant defaults to True in each of the four export calls that have it.
        ''' </summary>
        Sub ExportBelegPaletten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, Optional ByVal bCultureInvariant As Boolean = True)
        ''' <summary>
        ''' lExportBelegID and sExportDateiname are Optional ByRef. A caller that passes variables
        ''' can receive values written back; a caller that omits them gets nothing back. oErrors
        ''' defaults to Nothing.
        ''' </summary>
        Function ExportBelegPaletten2(ByVal oMan As OLSysIInterop90.Mandant, ByVal lBelId As Integer, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, Optional ByRef lExportBelegID As Integer = 0, Optional ByRef sExportDateiname As String = "", Optional ByVal sTransporteinheit As String = "", Optional ByVal sTransporteinheitKennzeichen As String = "", Optional ByVal sTransporteinheitFahrer As String = "", Optional ByVal bCultureInvariant As Boolean = True, Optional ByVal oErrors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean
        Sub ExportBelegTransporteinheiten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, Optional ByVal bCultureInvariant As Boolean = True)
        ''' <summary>
        ''' Has the same ByRef outputs as ExportBelegPaletten2; lPlatzID 0 and sLagerkennung "" are
        ''' the values used when those arguments are omitted.
        ''' </summary>
        Function TransporteinheitExport(ByVal oMan As OLSysIInterop90.Mandant, ByVal sTransporteinheit As String, Optional ByRef lExportBelegID As Integer = 0, Optional ByRef sExportDateiname As String = "", Optional ByVal lPlatzID As Integer = 0, Optional ByVal sLagerkennung As String = "", Optional ByVal bCultureInvariant As Boolean = True, Optional ByVal oErrors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean
        Function TransporteinheitSchliessen(ByVal oMan As OLSysIInterop90.Mandant, ByVal sTransporteinheit As String) As Boolean
    End Interface

    Public Interface _ExportHelper
    End Interface

    ''' <summary>
    ''' Progress passes bAbort ByRef, so a handler can set it for the raiser to read afterwards.
    ''' Initialize takes eight values, including silentMode, which bSilentMode can change later.
    ''' Execute takes no arguments and returns Boolean, so it works on state supplied earlier.
    ''' </summary>
    Public Interface IPalInvManager
        Inherits _IPalInvManager
        Event Progress As lorroNix.__IPalInvManager_ProgressEventHandler
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal errors As OLSysIInterop90.ErrorCollection, ByVal zaehllisteId As Integer, ByVal verursacherTyp As Short, ByVal verursacherTypDetaliert As String, ByVal verursacheId As Integer, ByVal mashineId As String, ByVal silentMode As Boolean)
        Sub AddPalette(ByVal palette As lorroNix.abaPalette)
        Function Execute() As Boolean
        ''' <summary>
        ''' GetPalette and GetNewPalette share one signature; on this interface only the name tells
        ''' them apart.
        ''' </summary>
        Function GetPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Function GetNewPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        Property bSilentMode() As Boolean
    End Interface

    Public Interface _IPalInvManager
    End Interface

    Public Interface IPalVorgangHelper
        Inherits _IPalVorgangHelper
        ''' <summary>
        ''' HandleTransform takes only the document; the only Mandant parameter on this interface is
        ''' Initialize's.
        ''' </summary>
        Sub HandleTransform(ByVal oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant)
    End Interface

    Public Interface _IPalVorgangHelper
    End Interface

    Public Interface _jallaRexPos
    End Interface

    ''' <summary>
    ''' oParent is read-only. The members that take a palette are Initialize(man, pal) and
    ''' CloneWithParent(oParentPal); Clone takes none.
    ''' </summary>
    Public Interface jallaRexPos
        Inherits _jallaRexPos
        ReadOnly Property oParent() As lorroNix.abaPalette
        ReadOnly Property nBelegjahr() As Short
        ''' <summary>
        ''' Read/write. jallaRexCol's key lookup compares the engine object's Kennzeichen by
        ''' equality and returns the first hit.
        ''' </summary>
        Property sKennzeichen() As String
        ReadOnly Property sBezeichnung() As String
        ReadOnly Property sMatchcode() As String
        Property cLaenge() As Decimal
        Property cBreite() As Decimal
        Property cHoehe() As Decimal
        Property cGewicht() As Decimal
        Property cGewichtsFaktor() As Decimal
        Property lBuchungID() As Integer
        ReadOnly Property sArtikelnummer() As String
        ReadOnly Property cLademeter() As Decimal
        ReadOnly Property sRowGuid() As String
        ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal pal As lorroNix.abaPalette)
        ''' <summary>
        ''' Both init calls return Object rather than Boolean. One takes a carrier name and a
        ''' Ladungstraegertyp; the other takes an article number and a variant id.
        ''' </summary>
        Function bInitFromStammdaten(ByVal ladungstraeger As String, ByVal typ As lorroNix.Ladungstraegertyp) As Object
        Function bInitFromArtikelstamm(ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer) As Object
        Sub Clear()
        Property lVerursacher() As lorroNix.aoAbfLadungstraegerVerursacher
        Property PosType() As Integer
        ReadOnly Property sVersandeinheit() As String
        Function Clone() As lorroNix.jallaRexPos
        ''' <summary>
        ''' lTyp uses Ladungstraegertyp (Ladungstraeger 0, Lagentrenner 1), and lBerechnungsart uses
        ''' LadungstraegerBerechnungsart (JePalette 0, JeLage 1, Manuell 2).
        ''' </summary>
        Property lTyp() As lorroNix.Ladungstraegertyp
        Property lAnzahl() As Integer
        Property lAnzahlFaktor() As Integer
        Property lBerechnungsart() As lorroNix.LadungstraegerBerechnungsart
        Function CloneWithParent(ByVal oParentPal As lorroNix.abaPalette) As lorroNix.jallaRexPos
        Property bIstMDE() As Boolean
        Function gsToString() As String
    End Interface

    Public Interface LagerExtensions
        Inherits _LagerExtensions
        ''' <summary>
        ''' Each Clone function takes one object and returns the same type. The Merge and Substruct
        ''' functions take a main object and a sub object.
        ''' </summary>
        Function CloneCharge(ByVal aCharge As OLAbfILager90.ChargenEintrag) As OLAbfILager90.ChargenEintrag
        Function CloneChargen(ByVal aCharge As OLAbfILager90.ChargenEintraege) As OLAbfILager90.ChargenEintraege
        Function CloneLagerPos(ByVal lagerPos As OLAbfILager90.clsAbfLagerPosition) As OLAbfILager90.clsAbfLagerPosition
        Function CloneSerienNr(ByVal serNr As OLAbfILager90.SeriennummernEintrag) As OLAbfILager90.SeriennummernEintrag
        Function CloneSerienNrn(ByVal serNummern As OLAbfILager90.SeriennummernEintraege) As OLAbfILager90.SeriennummernEintraege
        Function GetChargeFromChargen(ByVal aChargen As OLAbfILager90.ChargenEintraege, ByVal sCharge As String) As OLAbfILager90.ChargenEintrag
        Function GetSerienNr(ByVal serNummern As OLAbfILager90.SeriennummernEintraege, ByVal serNr As String) As OLAbfILager90.SeriennummernEintrag
        Function MergeChargen(ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oSubChargen As OLAbfILager90.ChargenEintraege) As OLAbfILager90.ChargenEintraege
        ''' <summary>
        ''' MergeChargen2 takes a single ChargenEintrag where MergeChargen takes a whole
        ''' ChargenEintraege.
        ''' </summary>
        Function MergeChargen2(ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oCharge As OLAbfILager90.ChargenEintrag) As OLAbfILager90.ChargenEintraege
        Function MergeLagerPos(ByVal oLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal oSubLagerPos As OLAbfILager90.clsAbfLagerPosition) As OLAbfILager90.clsAbfLagerPosition
        Function MergeSerienNrn(ByVal oSerNummern As OLAbfILager90.SeriennummernEintraege, ByVal oSubSerienNummern As OLAbfILager90.SeriennummernEintraege) As OLAbfILager90.SeriennummernEintraege
        ''' <summary>
        ''' SubstructChargen and SubstructLagerPos take allowNegativ and allowNotExisting;
        ''' SubstructSerienNrn takes neither.
        ''' </summary>
        Function SubstructChargen(ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oSubChargen As OLAbfILager90.ChargenEintraege, ByVal allowNegativ As Boolean, ByVal allowNotExisting As Boolean) As OLAbfILager90.ChargenEintraege
        Function SubstructLagerPos(ByVal oLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal oSubLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal allowNegativ As Boolean, ByVal allowNotExisting As Boolean) As OLAbfILager90.clsAbfLagerPosition
        Function SubstructSerienNrn(ByVal oSerNummern As OLAbfILager90.SeriennummernEintraege, ByVal oSubSerNummern As OLAbfILager90.SeriennummernEintraege) As OLAbfILager90.SeriennummernEintraege
    End Interface

    Public Interface _LagerExtensions
    End Interface

    ''' <summary>
    ''' Holds unit names, decimal places and factors as read/write properties. GetMenge takes a
    ''' Basis quantity and a Mengenart, and GetMengeBasis takes a quantity and a Mengenart.
    ''' </summary>
    Public Interface MengeCalculator
        Inherits _MengeCalculator
        Property Basismengeneinheit() As String
        Property DezimalstellenBasis() As Short
        Property DezimalstellenLager() As Short
        Property DezimalstellenVK() As Short
        Property Lagermengeneinheit() As String
        Property UmrechnungsfaktorLME() As Decimal
        Property UmrechnungsfaktorVK() As Decimal
        Property UmrechnungsfaktorVPVK() As Decimal
        Property Verkaufsmengeneinheit() As String
        Property VerpackungseinheitVK() As String
        Function GetMenge(ByVal mengeBasis As Decimal, ByVal mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal
        Function GetMengeBasis(ByVal menge As Decimal, ByVal mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal
    End Interface

    Public Interface _MengeCalculator
    End Interface

    ''' <summary>
    ''' GetPaletten* calls return abaPaletten and GetPalRosRefs* calls return abaPalPosReferenzen
    ''' for the same kinds of source. The Reset* calls cover Rueckmeldung, LagerBuchung and
    ''' BelegPosition; only BelegPosition also has a Renew call, which takes setIstManuell.
    ''' </summary>
    Public Interface PalettenDataProvider
        Inherits _PalettenDataProvider
        Function GetPalettenFromBeleg(ByVal man As OLSysIInterop90.Mandant, ByVal beleg As OLAbfIBeleg90.AbfBeleg, ByVal fullStructure As Boolean) As lorroNix.abaPaletten
        Function GetPalettenFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition) As lorroNix.abaPaletten
        Function GetPalettenFromLagerBuchung(ByVal man As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.abaPaletten
        Function GetPalettenFromRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As lorroNix.abaPaletten
        Function GetPalRosRefsFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition) As lorroNix.abaPalPosReferenzen
        Function GetPalRosRefsFromLagerBuchung(ByVal man As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.abaPalPosReferenzen
        Function GetPalRosRefsFromRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As lorroNix.abaPalPosReferenzen
        Function GetPalRosRefsFromFfRueckmeldungPos(ByVal man As OLSysIInterop90.Mandant, ByVal oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos) As lorroNix.abaPalPosReferenzen
        Function GetPalManagerFromLagerBuchung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oLagerPlatzBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.PalettenManager
        ''' <summary>
        ''' Takes nine arguments (Mandant, article, variant, place, Basis quantity, batches, serial
        ''' numbers, release status and a sort mode) and returns abaPalPosReferenzen.
        ''' </summary>
        Function GetBestand(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer, ByVal lPlatzId As Integer, ByVal cMengeBasis As Decimal, ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oSerienNrn As OLAbfILager90.SeriennummernEintraege, ByVal nFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS, ByVal nSortOrder As lorroNix.PalettenPosRefSortModeEnum) As lorroNix.abaPalPosReferenzen
        ''' <summary>
        ''' The three Fill variants grow in arguments. Variant 1 takes only the Mandant and
        ''' Rueckmeldung; variant 3 adds article, variant, place, FA id, quantity and a target
        ''' LagerpositionCollection; variant 2 further adds a PalettenManager and the Rueckmeldung.
        ''' </summary>
        Function FillLagerPositionenMitBestand1(ByVal oMan As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As Boolean
        Function FillLagerPositionenMitBestand2(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer, ByVal lPlatzId As Integer, ByVal lFaBelId As Integer, ByVal cMengeBasis As Decimal, ByVal colLagerplaetze As OLAbfILager90.LagerpositionCollection, ByVal oPalettenManager As lorroNix.PalettenManager, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As Boolean
        Function FillLagerPositionenMitBestand3(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer, ByVal lPlatzId As Integer, ByVal lFaBelId As Integer, ByVal cMengeBasis As Decimal, ByVal colLagerplaetze As OLAbfILager90.LagerpositionCollection) As Boolean
        Sub ResetPalRosRefsFromRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung)
        Sub ResetPalRosRefsFromLagerBuchung(ByVal man As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung)
        Sub ResetPalRosRefsFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition)
        Sub RenewPalPosReferencenFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition, ByVal setIstManuell As Boolean)
    End Interface

    Public Interface _PalettenDataProvider
    End Interface

    ''' <summary>
    ''' Initialize takes a BehaviorConfig, and oBehaviorConfig returns one. The class has two
    ''' argument-less calls, ExecuteBeforeOL and ExecuteAfterOL. The print-prepare calls,
    ''' Druckmodus, PalettenDruckJobId and oPaletteDruckCollection recur unchanged on
    ''' PalManagerImport and PalManagerManuell.
    ''' </summary>
    Public Interface PalettenManager
        Inherits _PalettenManager, __PalettenManager_Event
        Sub Initialize(man As OLSysIInterop90.Mandant, behaviourConfig As lorroNix.BehaviorConfig, silentMode As Boolean)
        Sub ExecuteAfterOL()
        Sub ExecuteBeforeOL()
        Function GetPalette(ByVal versandeinehit As String, ByVal BelegJahr As Short) As lorroNix.abaPalette
        ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection
        Sub PaletteInaktivSetzen(ByVal man As OLSysIInterop90.Mandant, ByVal guid As String)
        Function AddPalette2Beleg(ByVal Palette As lorroNix.abaPalette, ByVal beleg As OLAbfIBeleg90.AbfBeleg) As lorroNix.abaPalette
        Function AddPalette2FfRueckmeldungPos(palette As lorroNix.abaPalette, oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos, bIstMaterial As Boolean) As lorroNix.abaPalette
        Sub ExtractPalette(versandeinheit As String, belegJahr As Short, stId As Integer, belPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub ProcessLagerPlatzBuchungDelete(oMan As OLSysIInterop90.Mandant, oLagerBuhung As OLAbfILager90.clsAbfLagerplatzBuchung)
        ''' <summary>
        ''' QuellPaletten and ZielPaletten are both read-only abaPaletten collections.
        ''' </summary>
        ReadOnly Property QuellPaletten() As lorroNix.abaPaletten
        ReadOnly Property ZielPaletten() As lorroNix.abaPaletten
        Property bSilentMode() As Boolean
        Sub AddPalette2Palette(vaterPalette As lorroNix.abaPalette, pal As lorroNix.abaPalette)
        Sub RemovePaletteFromVater(pal As lorroNix.abaPalette)
        ReadOnly Property oBehaviorConfig() As lorroNix.BehaviorConfig
        ReadOnly Property PalettenDruckJobId() As Integer
        ReadOnly Property Druckmodus() As abaIShared90.DruckModusBerichte
        ReadOnly Property oPaletteDruckCollection() As lorroNix.abaPaletteDruckCol
        ''' <summary>
        ''' bPreparePrint takes a palette object, while bPreparePrint2 takes its Versandeinheit and
        ''' Belegjahr instead; the remaining six arguments are the same.
        ''' </summary>
        Function bPreparePrint(palette As lorroNix.abaPalette, belid As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, bericht As String, drucker As String, anzahlEtiketten As Short, preview As Boolean) As Boolean
        Function bPreparePrint2(versandeinheit As String, belegjahr As Short, belid As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, bericht As String, drucker As String, anzahlEtiketten As Short, preview As Boolean) As Boolean
    End Interface

    Public Interface _PalettenManager
    End Interface

    ''' <summary>
    ''' Imports palettes and single positions through separate calls and raises MessageBox and
    ''' Progress with its own delegate types. Like PalettenManager, it has ExecuteBeforeOL and
    ''' ExecuteAfterOL.
    ''' </summary>
    Public Interface PalManagerImport
        Inherits _PalManagerImport
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal behaviourConfig As lorroNix.BehaviorConfig, ByVal silentMode As Boolean)
        Sub ImportPalette(ByVal palette As lorroNix.abaPalette)
        Sub ImportPalettePos(ByVal palettePos As lorroNix.abaPalettePos)
        Sub ExecuteAfterOL()
        Sub ExecuteBeforeOL()
        Function GetPalette(ByVal versandeinehit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        Function GetNewPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property bSilentMode() As Boolean
        Event MessageBox As lorroNix.__PalManagerImport_MessageBoxEventHandler
        Event Progress As lorroNix.__PalManagerImport_ProgressEventHandler
        Function bPreparePrint(ByVal palette As lorroNix.abaPalette, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean
        Function bPreparePrint2(ByVal versandeinheit As String, ByVal belegjahr As Short, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean
        ReadOnly Property Druckmodus() As abaIShared90.DruckModusBerichte
        ReadOnly Property PalettenDruckJobId() As Integer
        ReadOnly Property oPaletteDruckCollection() As lorroNix.abaPaletteDruckCol
    End Interface

    Public Interface _PalManagerImport
    End Interface

    ''' <summary>
    ''' Unlike PalettenManager, PalManagerImport and PalManagerManuell, its Initialize takes no
    ''' BehaviorConfig. It has a single Execute instead of a Before/After pair, and no print calls.
    ''' </summary>
    Public Interface PalManagerLager
        Inherits _PalManagerLager
        Event MessageBox As lorroNix.__PalManagerLager_MessageBoxEventHandler
        Event Progress As lorroNix.__PalManagerLager_ProgressEventHandler
        ''' <summary>
        ''' lZiellagerPlatzId is ByRef, so the callee can write a place id back into the caller's
        ''' variable.
        ''' </summary>
        Sub AddPalette(ByVal palette As lorroNix.abaPalette, ByVal sLagerbewegungsart As String, ByRef lZiellagerPlatzId As Integer)
        Sub Execute()
        Function GetPalette(ByVal versandeinehit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal silentMode As Boolean)
        Property lLagerJobId() As Integer
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property bSilentMode() As Boolean
    End Interface

    Public Interface _PalManagerLager
    End Interface

    ''' <summary>
    ''' Has the same shape as PalManagerImport, with AddPalette in place of the two Import calls. It
    ''' adds bPreparePrintChargenwechsel, which takes batch entries together with a Versandeinheit
    ''' and Belegjahr.
    ''' </summary>
    Public Interface PalManagerManuell
        Inherits _PalManagerManuell
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal behaviourConfig As lorroNix.BehaviorConfig, ByVal silentMode As Boolean)
        Sub AddPalette(ByVal palette As lorroNix.abaPalette)
        Sub ExecuteAfterOL()
        Sub ExecuteBeforeOL()
        Function GetPalette(ByVal versandeinehit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        Function GetNewPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property bSilentMode() As Boolean
        Event MessageBox As lorroNix.__PalManagerManuell_MessageBoxEventHandler
        Event Progress As lorroNix.__PalManagerManuell_ProgressEventHandler
        Function bPreparePrint(ByVal palette As lorroNix.abaPalette, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean
        Function bPreparePrint2(ByVal versandeinheit As String, ByVal belegjahr As Short, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean
        ReadOnly Property Druckmodus() As abaIShared90.DruckModusBerichte
        ReadOnly Property PalettenDruckJobId() As Integer
        ReadOnly Property oPaletteDruckCollection() As lorroNix.abaPaletteDruckCol
        Function bPreparePrintChargenwechsel(ByVal chargen As OLAbfILager90.ChargenEintraege, ByVal versandeinheit As String, ByVal belegjahr As Short) As Boolean
    End Interface

    Public Interface _PalManagerManuell
    End Interface

    Public Interface RFID
        Inherits _RFID
        ''' <summary>
        ''' errors is optional and defaults to Nothing in all three RFID calls.
        ''' </summary>
        Function gsGetRFID_SSCC96(ByVal man As OLSysIInterop90.Mandant, ByVal palId As Integer, Optional ByVal errors As OLSysIInterop90.ErrorCollection = Nothing) As String
        ''' <summary>
        ''' Returns six strings through ByRef parameters, in the order of the SSCC-96 EPC fields:
        ''' header, filterValue, partition_renamed_reserved_word, companyPrefix, serialNumber and
        ''' unallocated. The caller passes variables to receive them.
        ''' </summary>
        Sub gParseRFID_SSCC96(ByVal RFID_SSCC96 As String, ByRef header As String, ByRef filterValue As String, ByRef partition_renamed_reserved_word As String, ByRef companyPrefix As String, ByRef serialNumber As String, ByRef unallocated As String, Optional ByVal errors As OLSysIInterop90.ErrorCollection = Nothing)
        Function bValidateCompanyPrefix_SSCC96(ByVal companyPrefix As String, Optional ByVal errors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean
    End Interface

    Public Interface _RFID
    End Interface

End Namespace
