' The belviMex type library (the label-job facade's own COM interfaces) as plain .NET interfaces,
' taken from the facade's Implements clauses: X is the coclass interface, _X its default interface.
Namespace belviMex

    ''' <summary>
    ''' Travels between the members of _EtikettenConfigData: the two goGet functions and ReadConfig
    ''' return it, and the Refresh, Save and bSet members take it back together with the same
    ''' Mandant, so one object carries the settings through read, change and save.
    ''' </summary>
    Public Interface EtikettenConfig
        Inherits _EtikettenConfig
    End Interface

    Public Interface EtikettenConfigData
        Inherits _EtikettenConfigData
    End Interface

    ''' <summary>
    ''' Every member takes the Mandant as its first argument, so the interface holds no client of
    ''' its own. Each call names the client it works against.
    ''' </summary>
    Public Interface _EtikettenConfigData
        ''' <summary>
        ''' goGetConfig and goGetConfigWithMandantDefaults have identical parameter lists and differ
        ''' only by name. A caller picks between them by which member it calls, not by the arguments
        ''' it passes.
        ''' </summary>
        Function goGetConfig(ByVal man As OLSysIInterop90.Mandant, ByVal artikelnummer As String, ByVal auspraegungId As Integer, ByVal kto As String, ByVal mitClientEinstellungen As Boolean) As belviMex.EtikettenConfig
        Function goGetConfigWithMandantDefaults(ByVal man As OLSysIInterop90.Mandant, ByVal artikelnummer As String, ByVal auspraegungId As Integer, ByVal kto As String, ByVal mitClientEinstellungen As Boolean) As belviMex.EtikettenConfig
        Sub RefreshConfigKto(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal kto As String)
        Sub SaveConfigArtikel(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig)
        Sub SaveGewicht(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig)
        Sub SaveConfigKto(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig)
        ''' <summary>
        ''' The bSet pairs come in two forms: the first version takes a load-carrier object
        ''' (jallaRexPos), or a jallaRexCol for the layer separators, and the "2" version takes a
        ''' marking string instead. Each returns a Boolean success flag rather than throwing on a
        ''' rejected value.
        ''' </summary>
        Function bSetLadungstraeger(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal oLt As lorroNix.jallaRexPos) As Boolean
        Function bSetLadungstraeger2(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal sKennzeichen As String) As Boolean
        Function bSetLagentrenner(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal colLt As lorroNix.jallaRexCol) As Boolean
        Function bSetLagentrenner2(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal sKennzeichen As String) As Boolean
        ''' <summary>
        ''' Unlike the two goGet functions, ReadConfig has no mitClientEinstellungen flag. Its
        ''' parameter names are capitalised, but that has no effect in Visual Basic.
        ''' </summary>
        Function ReadConfig(ByVal Man As OLSysIInterop90.Mandant, ByVal Artikelnummer As String, ByVal AuspraegungId As Integer, ByVal Kto As String) As belviMex.EtikettenConfig
    End Interface

    Public Interface EtikettenEnum
        Inherits _EtikettenEnum
    End Interface

    ''' <summary>
    ''' Declares no members of its own, so EtikettenEnum adds nothing beyond its inheritance chain.
    ''' </summary>
    Public Interface _EtikettenEnum
    End Interface

    ''' <summary>
    ''' Inherits both the member interface and the event interface, so a variable typed EtikettenJob
    ''' reaches the job's methods and can also be declared WithEvents to receive PaletteCreated.
    ''' </summary>
    Public Interface EtikettenJob
        Inherits _EtikettenJob, __EtikettenJob_Event
    End Interface

    Public Interface _EtikettenJob
        ''' <summary>
        ''' The silent-mode choice is given here and is also readable and writable later through
        ''' bSilentMode.
        ''' </summary>
        Sub Initialize(man As OLSysIInterop90.Mandant, silentMode As Boolean)
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property sVarianteProduktion() As String
        ''' <summary>
        ''' lJobID is writable, and bRead also takes a job ID. Both are ways the job's identity can
        ''' be set.
        ''' </summary>
        Property lJobID() As Integer
        Property lFaID() As Integer
        Property lPpsVkVerursacherBelPosID() As Integer
        Property lPpsVkVerursacherVorID() As Integer
        ''' <summary>
        ''' nBelegJahr is Int16, the same width as the nBelegJahr passed by PaletteCreated and taken
        ''' by IPaletteKey.Initialize.
        ''' </summary>
        ReadOnly Property nBelegJahr() As Int16
        ReadOnly Property lPeriode() As Integer
        ReadOnly Property sArtikelnummer() As String
        ReadOnly Property lAuspraegungId() As Integer
        ReadOnly Property oLadungstraeger() As lorroNix.jallaRexPos
        ReadOnly Property sLadungstraeger() As String
        ReadOnly Property colLagentrenner() As lorroNix.jallaRexCol
        ReadOnly Property cMenge() As Decimal
        ReadOnly Property cMengeBasis() As Decimal
        ReadOnly Property cMengeLager() As Decimal
        Property sMengeneinheit() As String
        Property nMengeart() As OLSysIInterop90.AbfMengenEnum
        ReadOnly Property nMengeNks() As Short
        ReadOnly Property cSollMenge() As Decimal
        ReadOnly Property cSollMengeBasis() As Decimal
        ReadOnly Property cSollmengeLager() As Decimal
        ReadOnly Property sSollmengeEinheit() As String
        ReadOnly Property nSollmengeArt() As OLSysIInterop90.AbfMengenEnum
        ReadOnly Property cSollmengeUmrechnung() As Decimal
        ReadOnly Property nSollmengeNks() As Short
        Property cMengeHandelseinheiten() As Decimal
        ReadOnly Property nMengeartHandelseinheit() As Short
        ReadOnly Property cMengeHandelseinheitUmrechnung() As Decimal
        ReadOnly Property nMengeHandelseinheitNks() As Short
        Property cMengeVerbrauchereinheiten() As Decimal
        ReadOnly Property nMengeartVerbrauchereinheit() As Short
        ''' <summary>
        ''' This conversion factor is Double, not Decimal like the other Umrechnung properties. It
        ''' matches the Double MengenUmrechnung parameter of SetMengeVerbrauchereinheit and
        ''' SetMengeartVerbrauchereinheit.
        ''' </summary>
        ReadOnly Property dMengeVerbrauchereinheitUmrechnung() As Double
        ReadOnly Property nMengeVerbrauchereinheitNks() As Short
        ReadOnly Property cMengeVerbrauchereinheitenJeHandelseinheit() As Decimal
        ReadOnly Property cNettogewicht() As Decimal
        ReadOnly Property cBruttogewichtOhneLT() As Decimal
        ReadOnly Property cBruttogewichtMitLT() As Decimal
        ReadOnly Property cTaragewicht() As Decimal
        ReadOnly Property cGewichtBasisNetto() As Decimal
        ReadOnly Property cGewichtBasisBrutto() As Decimal
        ReadOnly Property cGewichtLMENetto() As Decimal
        ReadOnly Property cGewichtLMEBrutto() As Decimal
        ReadOnly Property cGewichtVKNetto() As Decimal
        ReadOnly Property cGewichtVKBrutto() As Decimal
        ReadOnly Property cGewichtVPNetto() As Decimal
        ReadOnly Property cGewichtVPBrutto() As Decimal
        ReadOnly Property sMengeBasisEinheit() As String
        ReadOnly Property nMengeBasisNKS() As Short
        ReadOnly Property cMengeVKUmrechnung() As Decimal
        ReadOnly Property sMengeVKEinheit() As String
        ReadOnly Property nMengeVKNKS() As Short
        ReadOnly Property cMengeLagerUmrechnung() As Decimal
        ReadOnly Property sMengeLagerEinheit() As String
        ReadOnly Property nMengeLagerNks() As Short
        ReadOnly Property cMengeVPUmrechnung() As Decimal
        ReadOnly Property sMengeVPEinheit() As String
        ReadOnly Property nMengeVPNKS() As Short
        ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection
        Property UserDefinedProperty(name As String) As Object
        ReadOnly Property oBeleg() As OLAbfIBeleg90.AbfBeleg
        ReadOnly Property oPos() As OLAbfIBeleg90.AbfBelegPosition
        ReadOnly Property oLagerPos() As OLAbfILager90.clsAbfLagerPosition
        ReadOnly Property oConfig() As belviMex.EtikettenConfig
        Function bRead(ByVal jobID As Integer) As Boolean
        Function bReadGewichte() As Boolean
        Function bSave() As Boolean
        Function bSetArtikel(ByVal artikelnummer As String, ByVal auspraegungId As Integer) As Boolean
        ''' <summary>
        ''' Same object-or-string pairing as the matching _EtikettenConfigData members, but the job
        ''' version needs no Mandant or config argument.
        ''' </summary>
        Function bSetLadungstraeger(ByVal oLadungstraeger As lorroNix.jallaRexPos) As Boolean
        Function bSetLadungstraeger2(ByVal sLadungstraeger As String) As Boolean
        Function bSetLagentrenner(ByVal colLagentrenner As lorroNix.jallaRexCol) As Boolean
        Function bSetLagentrenner2(ByVal sLagentrenner As String) As Boolean
        Sub Clear()
        Function bSetAdresse(ByVal adr As Integer, ByVal kunde As Boolean) As Boolean
        Function bSetKunde(ByVal kto As String) As Boolean
        Function bSetLieferant(ByVal kto As String) As Boolean
        Sub SetSollmenge(ByVal menge As Decimal, ByVal nMengeart As OLSysIInterop90.AbfMengenEnum)
        Sub SetSollmengeArt(ByVal nMengeart As OLSysIInterop90.AbfMengenEnum)
        Sub SetMenge(ByVal menge As Decimal, ByVal nMengeart As OLSysIInterop90.AbfMengenEnum)
        Sub SetMengeArt(ByVal nMengeart As OLSysIInterop90.AbfMengenEnum)
        Sub SetMengeartHandelseinheit(ByVal nMengeart As OLSysIInterop90.AbfMengenEnum)
        ''' <summary>
        ''' MengenUmrechnung is ByRef, so the implementation can write a conversion factor back into
        ''' the caller's Double variable. The other four arguments are passed by value.
        ''' </summary>
        Sub SetMengeVerbrauchereinheit(ByVal menge As Decimal, ByVal mengeart As Short, ByVal Mengeneinheit As String, ByVal MengeVerbrauchereinheitenJeHandelseinheit As Decimal, ByRef MengenUmrechnung As Double)
        ''' <summary>
        ''' Here every argument after mengeart is optional and passed by value. A call that gives
        ''' only mengeart passes an empty unit, 0 units per trade unit and a 0 factor, and nothing
        ''' comes back to the caller.
        ''' </summary>
        Sub SetMengeartVerbrauchereinheit(ByVal mengeart As Short, Optional ByVal Mengeneinheit As String = "", Optional ByVal MengeVerbrauchereinheitenJeHandelseinheit As Decimal = 0, Optional ByVal MengenUmrechnung As Double = 0)
        Sub RefreshSollmengen()
        Sub RefreshSollmengen2()
        Sub Recalc()
        Sub RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
        Sub RecalcPackschema()
        ''' <summary>
        ''' Returns a Boolean. cancelOnWarnings and mitApplikator are the only inputs; everything
        ''' else must already be set on the job.
        ''' </summary>
        Function Freigeben(ByVal cancelOnWarnings As Boolean, ByVal mitApplikator As Boolean) As Boolean
        Sub Speren()
        Sub Beenden()
        Function bSave2Stammdaten(ByVal bericht As String, ByVal printer As String, ByVal anzahl As Integer, ByVal istVk As Boolean) As Boolean
        ''' <summary>
        ''' Optional beleg, pos and lagerPos default to Nothing, so a caller may give the article
        ''' alone. lAdminMode uses the PAL_ETI_ASSIST_MODES enum, the same type as lAdminModeTmp.
        ''' </summary>
        Function bInitJobForAdmin(ByVal artikel As String, ByVal auspraegungId As Integer, ByVal lAdminMode As belviMex.PAL_ETI_ASSIST_MODES, Optional ByVal beleg As OLAbfIBeleg90.AbfBeleg = Nothing, Optional ByVal pos As OLAbfIBeleg90.AbfBelegPosition = Nothing, Optional ByVal lagerPos As OLAbfILager90.clsAbfLagerPosition = Nothing) As Boolean
        Sub RefreshKundenArtikel(ByVal vk As Boolean, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal kunde As String)
        Sub gFAGetEmpfaenger()
        Sub mApplikatorDruckjobFreigeben()
        Property bIstBeendet() As Boolean
        Property bIstFreigegeben() As Boolean
        Property bIstTemporaer() As Boolean
        Property bMehrprodZulaessig() As Boolean
        Property bMitChargenTmp() As Boolean
        Property bMitLagerfuehrungTmp() As Boolean
        Property bMitSerienNrTmp() As Boolean
        Property dtFreigabedatum() As Date
        Property dtStatusDatum() As Date
        Property lAdminModeTmp() As belviMex.PAL_ETI_ASSIST_MODES
        Property lAnzahlIEKartonProLage() As Integer
        Property lAnzahlLagen() As Integer
        Property lBelIDEK() As Integer
        Property lBelIDVK() As Integer
        Property lKundeAdressNr() As Integer
        Property lLieferantAdressNr() As Integer
        Property lVorIDEK() As Integer
        Property lVorIDVK() As Integer
        Property lZielLagerplatzID() As Integer
        Property sArbeitsplatz() As String
        Property sArbeitsplatzAktiv() As String
        Property sBelegnummerEK() As String
        Property sBelegnummerVK() As String
        Property sBezeichnung1() As String
        Property sBezeichnung2() As String
        Property sEANHandelseinheit() As String
        Property sEANHandelseinheitIndustrie() As String
        Property sEANVerbrauchereinheit() As String
        Property sFreigegebenVon() As String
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
        Property sMEHandelseinheit() As String
        Property sMEVerbrauchereinheit() As String
        Property sNVENummernkreis() As String
        Property sReferenzArtikelnummer() As String
        Property sRestpaletten() As String
        Property sStatusBearbeiter() As String
        Property sZiellager() As String
        ''' <summary>
        ''' anzahl is Int16, so at most 32767 empty pallets can be asked for in one call. The result
        ''' is an abaPaletten collection rather than a success flag.
        ''' </summary>
        Function CreateLeerePaletten(ByVal lagerPlatzId As Integer, ByVal anzahl As Int16, ByVal oLadungstraeger As lorroNix.jallaRexPos) As lorroNix.abaPaletten
        ''' <summary>
        ''' CreateVaterPalette returns an abaPalette, and oVaterPalette is a read-only property of
        ''' the same type next to it.
        ''' </summary>
        Function CreateVaterPalette() As lorroNix.abaPalette
        ReadOnly Property oVaterPalette() As lorroNix.abaPalette
        ''' <summary>
        ''' sNVE and nBelegJahr are Optional ByRef, so a caller who passes variables can get back
        ''' the values the implementation writes. If they are omitted, Visual Basic passes
        ''' temporaries and anything written is lost. The two defaults for running numbers differ:
        ''' sLfdNummerInCharge defaults to an empty string and sLfdNummerInFA to "0". The quantity
        ''' and layer counts ending in Manuell default to 0. The collection and object arguments
        ''' default to Nothing.
        ''' </summary>
        Function CreatePalette(ByVal bNichtAktiveDruckjobs As Boolean, ByVal bUpdatePalette As Boolean, Optional ByRef sNVE As String = "", Optional ByRef nBelegJahr As Short = 0, Optional ByVal dtHerstellungsdatum As Date = #1/1/1900 12:00:00 PM#, Optional ByVal oChargen As lorroNix.abaChargen = Nothing, Optional ByVal oSerienNr As OLAbfILager90.SeriennummernEintraege = Nothing, Optional ByVal cMengeBasisManuell As Decimal = 0, Optional ByVal lAnzahlIEKartonProLageManuell As Integer = 0, Optional ByVal lAnzahlLagenManuell As Integer = 0, Optional ByVal bIstAnbruchPalette As Boolean = False, Optional ByVal sLfdNummerInCharge As String = "", Optional ByVal sLfdNummerInFA As String = "0", Optional ByVal lSchichtID As Integer = 0, Optional ByVal oLadungstraeger As lorroNix.jallaRexPos = Nothing, Optional ByVal colLagentrenner As lorroNix.jallaRexCol = Nothing, Optional ByVal colUserDefinedPropertiesPal As OLSysIInterop90.UserPropertyCollection = Nothing, Optional ByVal colUserDefinedPropertiesPalPos As OLSysIInterop90.UserPropertyCollection = Nothing) As Boolean
        ReadOnly Property bMengenAufteilungManuell() As Boolean
        Sub SetTan()
        Function oGetMaterialChargenPalettenBestand() As lorroNix.abaPalPosReferenzen
        Property bSilentMode() As Boolean
        ReadOnly Property oPalettenManager() As lorroNix.PalettenManager
        ''' <summary>
        ''' Optional lAuspraegungId As Integer = Nothing compiles to 0 in Visual Basic.
        ''' sArtikelnummer = Nothing leaves the string as a null reference, not an empty string. The
        ''' caller supplies the ErrorCollection, unlike Initialize, which has the job expose its own
        ''' through oErrors.
        ''' </summary>
        Function bInitJobForAdminFA(ByVal lFaID As Integer, ByVal lFaBelPosId As Integer, ByVal sVarianteProduktion As String, ByVal oErrors As OLSysIInterop90.ErrorCollection, Optional ByVal sArtikelnummer As String = Nothing, Optional ByVal lAuspraegungId As Integer = Nothing) As Boolean
        ''' <summary>
        ''' Same parameters as bInitJobForAdminFA, plus a clsAbfLagerPosition placed before oErrors.
        ''' Positional callers of the two overloads therefore differ from the fourth argument on.
        ''' </summary>
        Function bInitJobForAdminFAWithLagerpos(ByVal lFaID As Integer, ByVal lFaBelPosId As Integer, ByVal sVarianteProduktion As String, ByVal oLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal oErrors As OLSysIInterop90.ErrorCollection, Optional ByVal sArtikelnummer As String = Nothing, Optional ByVal lAuspraegungId As Integer = Nothing) As Boolean
        Property sMitarbeiter() As String
        Property lSchichID() As Integer
    End Interface

    Public Interface __EtikettenJob_Event
        ''' <summary>
        ''' The handler receives a shipping-unit string and a document year as Int16. This is the
        ''' same pair that IPaletteKey.Initialize takes and that CreatePalette can return through
        ''' sNVE and nBelegJahr.
        ''' </summary>
        Event PaletteCreated As belviMex.__EtikettenJob_PaletteCreatedEventHandler
    End Interface

    Public Interface IPaletteKey
        Inherits _IPaletteKey
        ''' <summary>
        ''' IPaletteKey is made from the two values passed to Initialize and exposes them only
        ''' through read-only properties. Initialize is the only member shown that takes them in.
        ''' </summary>
        ReadOnly Property belegJahr() As System.Int16
        Sub Initialize(ByVal versandeinheit As System.String, ByVal belegJahr As System.Int16)
        ''' <summary>
        ''' Declaring ToString on the interface means a call through an IPaletteKey reference binds
        ''' to this interface member and not to Object.ToString.
        ''' </summary>
        Function ToString() As System.String
        ReadOnly Property versandeinheit() As System.String
    End Interface

    Public Interface _IPaletteKey
    End Interface

    Public Interface IPalettenKeys
        Inherits _IPalettenKeys, System.Collections.IEnumerable
        ''' <summary>
        ''' IPalettenKeys can be looked up two ways: by string key here, or by Int32 position
        ''' through Item. Item is not declared Default, so the keys(i) shorthand is not available
        ''' and callers must write .Item(i).
        ''' </summary>
        Function oItemByKey(ByVal sKey As System.String) As belviMex.IPaletteKey
        ReadOnly Property Item(ByVal Index As System.Int32) As belviMex.IPaletteKey
        ''' <summary>
        ''' Shadows hides the GetEnumerator inherited from System.Collections.IEnumerable under the
        ''' same signature. A call through an IPalettenKeys reference therefore reaches this
        ''' declaration.
        ''' </summary>
        Shadows Function GetEnumerator() As System.Collections.IEnumerator
        ReadOnly Property Count() As System.Int32
        Sub Add(ByVal oItem As belviMex.IPaletteKey)
        Sub Remove(ByVal index As System.Int32)
        ''' <summary>
        ''' A read-only property that returns the concrete PalettenKeys class. It lets a holder of
        ''' the interface get at members that the interface does not declare.
        ''' </summary>
        ReadOnly Property GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys
    End Interface

    Public Interface _IPalettenKeys
    End Interface

    Public Interface IPalRueckmeldung
        Inherits _IPalRueckmeldung
        Function bSave() As Boolean
        Function bSetArtikel(ByVal sArtikel As System.String, ByVal lAuspraegungId As System.Int32) As Boolean
        Property Chargen() As OLAbfILager90.ChargenEintraege
        Property cLagerbestand() As System.Decimal
        Property cMengeBasis() As System.Decimal
        Property cMengeLager() As System.Decimal
        ''' <summary>
        ''' Read-only, unlike most members here. The key cannot be set through the interface.
        ''' </summary>
        ReadOnly Property CollectionKey() As System.String
        Property cUmrechnungsFaktorLME() As System.Decimal
        Sub Delete()
        ReadOnly Property HatVarianten() As Boolean
        ''' <summary>
        ''' Takes the Mandant, the production document ID and its parent, the position ID and the
        ''' label-job ID together. lFaBelId, lParentFaBelId and lFaBelPosId are read-only
        ''' afterwards, so Initialize is the only shown way to set them.
        ''' </summary>
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lFaBelId As System.Int32, ByVal lParentFaBelId As System.Int32, ByVal lFaBelPosId As System.Int32, ByVal lEtikettenJobId As System.Int32)
        ReadOnly Property lFaBelId() As System.Int32
        ReadOnly Property lFaBelPosId() As System.Int32
        Property lPalettenRueckmeldungID() As System.Int32
        ReadOnly Property lParentFaBelId() As System.Int32
        Property lPlatzId() As System.Int32
        Property lRueckmeldungID() As System.Int32
        Property lStID() As System.Int32
        Property nBelegJahr() As System.Int16
        Property nDezimalstellenBasis() As System.Int16
        Property nDezimalstellenLager() As System.Int16
        Property PosType() As System.Int32
        Property sArtikelnummer() As System.String
        ''' <summary>
        ''' AuspraegungId and lAuspraegungId (declared further down) are two separate read-write
        ''' members. Nothing in the interface links them, so a caller cannot assume that setting one
        ''' changes the other.
        ''' </summary>
        Property AuspraegungId() As System.Int32
        Property sBezeichnung1() As System.String
        Property sBezeichnung2() As System.String
        Property SerienNrn() As OLAbfILager90.SeriennummernEintraege
        Property sLagermengeneinheit() As String
        Property sVersandeinheit() As System.String
        ReadOnly Property Kurzbezeichnung() As String
        Property lAuspraegungId() As Integer
        ReadOnly Property cReserviert() As Decimal
        ReadOnly Property cVerfuegbar() As Decimal
        Property lEtikettenJobId() As Integer
        ''' <summary>
        ''' The three reservation amounts cReserviert, cReserviertAndereProdAuftraege and
        ''' cReserviertUrsprung, along with cVerfuegbar, are read-only. RefreshReservierung is the
        ''' only member here that can bring them up to date.
        ''' </summary>
        Sub RefreshReservierung()
        ReadOnly Property cReserviertAndereProdAuftraege() As Decimal
        ReadOnly Property cReserviertUrsprung() As Decimal
    End Interface

    Public Interface _IPalRueckmeldung
    End Interface

    Public Interface IPalRueckmeldungen
        Inherits _IPalRueckmeldungen, System.Collections.IEnumerable
        ''' <summary>
        ''' Item is not Default here either, so callers index with .Item(index).
        ''' </summary>
        ReadOnly Property Item(ByVal index As System.Int32) As belviMex.IPalRueckmeldung
        Shadows Function GetEnumerator() As System.Collections.IEnumerator
        ReadOnly Property Count() As System.Int32
        Sub Add(ByVal Item As belviMex.IPalRueckmeldung)
        Sub Remove(ByVal index As System.Int32)
        ''' <summary>
        ''' Returns the concrete PalettenRueckmeldungen class behind the interface, the same pattern
        ''' as IPalettenKeys.GetRealObject.
        ''' </summary>
        ReadOnly Property GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen
        ''' <summary>
        ''' Takes an ErrorCollection from the caller and returns a Boolean, while the collection
        ''' also exposes its own read-only Errors property. The two are separate members.
        ''' </summary>
        Function bProcessRueckmeldungen(ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function bSave() As Boolean
        Property gbModeEinzelPalete() As Boolean
        ''' <summary>
        ''' Sets the Mandant, the production document ID, a storage quantity and a base quantity, a
        ''' flag for sub-assemblies and the label-job ID in one call.
        ''' SetRueckmeldungenEtikettenJobId and the lEtikettenJobId property offer other ways to
        ''' change the job ID later.
        ''' </summary>
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lFaBelId As System.Int32, ByVal cMengeLager As System.Decimal, ByVal cMengeBasis As System.Decimal, ByVal bMitUnterbaugruppen As System.Boolean, ByVal lEtikettenJobId As System.Int32)
        ''' <summary>
        ''' Takes the same shipping-unit and Int16 document-year pair that identifies a pallet in
        ''' IPaletteKey and PaletteCreated.
        ''' </summary>
        Sub InitRueckmeldungenForPalette(ByVal sVersandeinheit As System.String, ByVal nBelegJahr As System.Int16)
        Sub SetRueckmeldungenEtikettenJobId(ByVal lEtikettenJobId As System.Int32)
        Property lEtikettenJobId() As System.Int32
        Property nBelegJahr() As System.Int16
        ''' <summary>
        ''' Returns the new IPalRueckmeldung, so the caller can fill it in directly. Add is the
        ''' other way to put an item in.
        ''' </summary>
        Function oAddPalettenRueckmeldung() As belviMex.IPalRueckmeldung
        Sub RueckmeldungenVerarbeiten2(ByVal lFaBelId As System.Int32)
        ''' <summary>
        ''' nAnzahlPaletten is Int16, and both quantities are in base units. The pallet keys arrive
        ''' as an IPalettenKeys collection, and the document year is passed separately as Short.
        ''' </summary>
        Sub Split(ByVal nAnzahlPaletten As System.Int16, ByVal cMengeProPaletteBasis As System.Decimal, ByVal cAnbrPalRestMengeBasis As System.Decimal, ByVal PalettenKeys As belviMex.IPalettenKeys, ByVal nBelegJahr As Short)
        Property sVersandeinheit() As System.String
        Sub InitRueckmeldungenDefault()
        ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection
    End Interface

    Public Interface _IPalRueckmeldungen
    End Interface

    Public Interface IVerarbeitenJob
        Inherits _IVerarbeitenJob, __IVerarbeitenJob_Event
        ''' <summary>
        ''' Takes only a production-order ID and a variant string. The Mandant, logging and
        ''' silent-mode choices come from Initialize.
        ''' </summary>
        Sub Execute2(faId As Integer, varianteProduktion As String)
        Sub Initialize(Man As OLSysIInterop90.Mandant, protokoll As Boolean, silentMode As Boolean)
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ''' <summary>
        ''' bSilentMode is writable after Initialize, which also takes silentMode.
        ''' </summary>
        Property bSilentMode() As Boolean
    End Interface

    Public Interface _IVerarbeitenJob
    End Interface

    Public Interface __IVerarbeitenJob_Event
        ''' <summary>
        ''' The handler gets the current and total tick counts and a text. bCancel is ByRef, so a
        ''' handler can set it and the raising code sees the new value after RaiseEvent returns.
        ''' With several handlers attached, all of them share that one variable.
        ''' </summary>
        Event Progress As __IVerarbeitenJob_ProgressEventHandler
    End Interface

End Namespace
