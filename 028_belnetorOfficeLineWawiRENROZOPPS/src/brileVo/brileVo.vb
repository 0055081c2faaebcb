' Own COM type library brileVo as plain .NET interfaces, from the members the classes implement.
Namespace Global.brileVo

    Public Interface ArtikelRueckmeldung
        Inherits _ArtikelRueckmeldung
    End Interface

    Public Interface ArtikelRueckmeldungCh
        Inherits _ArtikelRueckmeldungCh
    End Interface

    ''' <summary>
    ''' String-keyed collection of ArtikelRueckmeldung. Items are reached by Integer position
    ''' through the default Item or by text through ItemByKey, and AddWithKey is the member that
    ''' attaches a key.
    ''' </summary>
    Public Interface ArtikelRueckmeldungCol
        Inherits System.Collections.IEnumerable
        ''' <summary>
        ''' Redeclares the enumerator that IEnumerable already supplies, so VB treats it as
        ''' shadowing. An implementing class must satisfy both, which one method can do by naming
        ''' both members in its Implements clause.
        ''' </summary>
        Function GetEnumerator() As System.Collections.IEnumerator
        ''' <summary>
        ''' Default makes col(i) shorthand for col.Item(i). The index base is whatever the
        ''' implementation uses.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldung
        Sub Add(ByVal artikelRueckmeldung As brileVo.ArtikelRueckmeldung)
        Sub AddWithKey(ByVal ArtikelRueckmeldung As brileVo.ArtikelRueckmeldung, ByVal key As String)
        ReadOnly Property Count As Integer
        Function ItemByKey(ByVal key As String) As brileVo.ArtikelRueckmeldung
        Sub Remove(ByVal index As Integer)
        Sub Clear()
    End Interface

    Public Interface ArtikelRueckmeldungFa
        Inherits _ArtikelRueckmeldungFa
    End Interface

    ''' <summary>
    ''' Same shape as ArtikelRueckmeldungCol, but AddWithKey and ItemByKey use an Integer key. A key
    ''' stored as 7 is therefore found with ItemByKey(7), not with a text key.
    ''' </summary>
    Public Interface ArtikelRueckmeldungFaCol
        Inherits System.Collections.IEnumerable
        Function GetEnumerator() As System.Collections.IEnumerator
        Default ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldungFa
        Sub Add(ByVal item As brileVo.ArtikelRueckmeldungFa)
        Sub AddWithKey(ByVal item As brileVo.ArtikelRueckmeldungFa, ByVal key As Integer)
        ReadOnly Property Count As Integer
        Function ItemByKey(ByVal key As Integer) As brileVo.ArtikelRueckmeldungFa
        Sub Remove(ByVal index As Integer)
        ''' <summary>
        ''' Takes no argument and returns one Decimal for the whole collection, not a value per
        ''' item.
        ''' </summary>
        Function GesamtmengeRM() As Decimal
        ''' <summary>
        ''' Declared on the interface, so callers holding this type reach whatever member the class
        ''' maps to it. A class can map its Object.ToString override here through an Implements
        ''' clause.
        ''' </summary>
        Function ToString() As String
        Sub Clear()
    End Interface

    Public Interface ArtikelRueckmeldungSn
        Inherits _ArtikelRueckmeldungSn
    End Interface

    ''' <summary>
    ''' All members sit on the coclass-named interface while _BasicFunctions declares none, so code
    ''' typed as _BasicFunctions can call nothing. Each method takes a Mandant or a Rueckmeldung as
    ''' its context.
    ''' </summary>
    Public Interface BasicFunctions
        Inherits _BasicFunctions
        Sub SetLagerplatzEntnahme(oMan As OLSysIInterop90.Mandant, oFa As OLPpsIFa90.FaBeleg, lLagerplatzID As Integer)
        Sub SaveLagerbestaendeHistorisch(oMan As OLSysIInterop90.Mandant)
        ''' <summary>
        ''' Takes an ArtikelRueckmeldung and also returns one, so callers should keep the returned
        ''' reference rather than assume oArtRM was filled in place.
        ''' </summary>
        Function GetArtikelRueckmeldung(oRM As OLPpsIRueck90.Rueckmeldung, oArtRM As brileVo.ArtikelRueckmeldung) As brileVo.ArtikelRueckmeldung
        Sub LagerbestaendHistSave(oMan As OLSysIInterop90.Mandant, oRM As OLPpsIRueck90.Rueckmeldung)
        Sub ResetGesamtFmKennzeichen(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer)
        ''' <summary>
        ''' Receives an article-number range and a delivery-date range, each as a Von and Bis pair,
        ''' plus one Boolean switch.
        ''' </summary>
        Sub UebernahmeIFAuftraegeInFaBelege(oMan As OLSysIInterop90.Mandant, sArtikelnummerVon As String, sArtikelnummerBis As String, dtLieferdatumVon As Date, dtLieferdatumBis As Date, bNurArtikelMitRessListe As Boolean)
        Sub UpdateFaIstMengeGesamtFM(oMan As OLSysIInterop90.Mandant, lFaBelId As Integer, cMenge As Decimal)
    End Interface

    ''' <summary>
    ''' Initialize and Clear take no arguments. Every other call passes the Mandant and FA document
    ''' id again, so nothing on this interface hands the manager a Mandant ahead of time.
    ''' </summary>
    Public Interface FaBelegManager
        Inherits _FaBelegManager
        Sub Initialize()
        Sub Clear()
        Function oFaBeleg(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer) As OLPpsIFa90.FaBeleg
        ''' <summary>
        ''' Returns a GesamtFm, whose interface has its own bMitUnterbaugruppenFertigmelden and
        ''' bMitFertigungsauftragBeenden properties. The ForFaBeenden variant below takes neither
        ''' cMenge nor bMitFertigungsauftragBeenden.
        ''' </summary>
        Function PrepareGesamtRueckmeldung(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer, cMenge As Decimal, bMitUnterbaugruppen As Boolean, bMitFertigungsauftragBeenden As Boolean) As brileVo.GesamtFm
        Function PrepareGesamtRueckmeldungMaterialForFaBeenden(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer, bMitUnterbaugruppen As Boolean) As brileVo.GesamtFm
    End Interface

    Public Interface FertigungsauftragSplitter
        Inherits _FertigungsauftragSplitter
    End Interface

    Public Interface GesamtFm
        Inherits _GesamtFm
    End Interface

    ''' <summary>
    ''' The only Mandant parameter here is Initialize's; the Process and Validate calls take only
    ''' ids and flags. ProcessGesamtFertigMeldung covers a from/to range of FA ids, while
    ''' ProcessGesamtFM handles one id with its two flags.
    ''' </summary>
    Public Interface GesamtFmRetrograd
        Inherits _GesamtFmRetrograd
        ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection
        Sub Initialize(ByVal Man As OLSysIInterop90.Mandant)
        Sub ProcessGesamtFertigMeldung(ByVal faBelIdFrom As Integer, ByVal faBelIdTo As Integer)
        Sub ValidateGesamtMA(ByVal faBelId As Integer, ByVal mitUnterbaugruppen As Boolean)
        Sub ProcessGesamtFM(ByVal faBelID As Integer, ByVal mitUnterbaugruppen As Boolean, ByVal faBeenden As Boolean)
    End Interface

    ''' <summary>
    ''' Declares its members directly, with no underscore base. Initialize receives the Mandant,
    ''' Lagerkennung and AktuelleLeerung; AktuelleLeerung stays settable afterwards, while
    ''' Lagerkennung and LetzteLeerung are read-only. Execute takes the whole ArtikelRueckmeldungCol
    ''' in one call.
    ''' </summary>
    Public Interface LagerAktualisierenManager
        ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection
        Sub Initialize(ByVal Man As OLSysIInterop90.Mandant, ByVal Lagerkennung As String, ByVal AktuelleLeerung As Date)
        Sub Execute(ByVal artikelRueckmeldungen As brileVo.ArtikelRueckmeldungCol)
        Sub SetAbbuchungsArt(ByVal abbuchungsart As Short)
        Property AktuelleLeerung() As Date
        ReadOnly Property Lagerkennung() As String
        ReadOnly Property LetzteLeerung() As Date
    End Interface

    Public Interface LagerbestHistBuchung
        Inherits _LagerbestHistBuchung
    End Interface

    ''' <summary>
    ''' Item is not Default here, so col(0) does not compile through this interface and callers
    ''' write col.Item(0). GesamtmengeLager and GesamtmengeBasis each return a single Decimal for
    ''' the collection.
    ''' </summary>
    Public Interface LagerbestHistBuchungCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Item(ByVal index As Integer) As brileVo.LagerbestHistBuchung
        Sub Add(ByVal item As brileVo.LagerbestHistBuchung)
        Sub AddWithKey(ByVal item As brileVo.LagerbestHistBuchung, ByVal key As String)
        ReadOnly Property Count() As Integer
        Function ItemByKey(ByVal key As String) As brileVo.LagerbestHistBuchung
        Sub Remove(ByVal index As Integer)
        Function GesamtmengeLager() As Decimal
        Function GesamtmengeBasis() As Decimal
    End Interface

    Public Interface _BasicFunctions
    End Interface

    Public Interface _FaBelegManager
    End Interface

    ''' <summary>
    ''' Initialize takes FaBelID and MitUnterbaugruppen ByRef, so the implementation can write back
    ''' into the caller's variables. mitUnterbaugruppen also exists as a read/write property.
    ''' </summary>
    Public Interface _FertigungsauftragSplitter
        Property Einlasten() As Boolean
        ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection
        Sub Execute()
        Sub AddNewFa(ByVal fertigungsmenge As Decimal)
        ''' <summary>
        ''' teilerModus is ByRef as well, so the callee can change the caller's split-mode variable.
        ''' </summary>
        Sub SplitPrepare(ByVal Factor As Decimal, ByRef teilerModus As abaIRueckBasic90.FertigungsauftragSplitModus)
        ''' <summary>
        ''' Returns rendaTroCol, whose rendaTro items expose FaBelID, Artikelnummer and Menge, all
        ''' read-only.
        ''' </summary>
        ReadOnly Property FaBelege() As brileVo.rendaTroCol
        ReadOnly Property Dezimalstellen() As Short
        Property mitUnterbaugruppen() As Boolean
        Sub Initialize(ByVal Man As OLSysIInterop90.Mandant, ByRef FaBelID As Integer, ByRef MitUnterbaugruppen As Boolean)
    End Interface

    ''' <summary>
    ''' Prepare takes an FA document and a Lager quantity, and Execute takes nothing. Execute
    ''' therefore works only on what Initialize, Prepare and the property setters supplied.
    ''' </summary>
    Public Interface _GesamtFm
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Sub Initialize(ByVal Man As OLSysIInterop90.Mandant)
        Sub Prepare(ByVal oFa As OLPpsIFa90.FaBeleg, ByVal cMengeLager As Decimal)
        Sub Execute()
        ReadOnly Property lBatchId() As Integer
        Property bMitUnterbaugruppenFertigmelden() As Boolean
        Property bMitFertigungsauftragBeenden() As Boolean
        Property cIstMenge() As Decimal
        ReadOnly Property oFaBeleg() As OLPpsIFa90.FaBeleg
        ''' <summary>
        ''' lAnzahlRueckmeldungen gives the count to loop against when reading
        ''' oRueckmeldung(lIndex). Whether the index starts at 0 or 1 is up to the implementation.
        ''' </summary>
        ReadOnly Property lAnzahlRueckmeldungen() As Integer
        ReadOnly Property oRueckmeldung(ByVal lIndex As Integer) As OLPpsIRueck90.Rueckmeldung
    End Interface

    Public Interface _GesamtFmRetrograd
    End Interface

    ''' <summary>
    ''' Initialize receives BuchungsID, Modus and the owning ArtikelRueckmeldung. Every property is
    ''' read-only, so these values and the quantities can come only from Initialize or from inside
    ''' the implementation.
    ''' </summary>
    Public Interface _LagerbestHistBuchung
        ReadOnly Property BuchungsID() As Integer
        Sub Initialize(ByVal BuchungsID As Integer, ByVal Modus As Short, ByVal Parent As brileVo.ArtikelRueckmeldung)
        ReadOnly Property MengeBasis() As Decimal
        ReadOnly Property MengeLager() As Decimal
        ReadOnly Property Parent() As brileVo.ArtikelRueckmeldung
        ReadOnly Property Chargen() As OLAbfILager90.ChargenEintraege
        ReadOnly Property Seriennummern() As OLAbfILager90.SeriennummernEintraege
    End Interface

    ''' <summary>
    ''' Item is not Default, so callers index with .Item(i).
    ''' </summary>
    Public Interface _abaFAMaterialCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Item(ByVal index As Integer) As brileVo.rendaTroMaterial
        Sub Add(ByVal item As brileVo.rendaTroMaterial)
        Sub AddWithKey(ByVal Item As brileVo.rendaTroMaterial, ByVal key As String)
        ReadOnly Property Count() As Integer
        Function ItemByKey(ByVal key As Integer) As brileVo.rendaTroMaterial
        Sub Remove(ByVal index As Integer)
    End Interface

    Public Interface _rendaTroCol
        Inherits System.Collections.IEnumerable
    End Interface

    Public Interface _rendaTroMaterial
    End Interface

    Public Interface abaFAMaterialCol
        Inherits _abaFAMaterialCol, System.Collections.IEnumerable
    End Interface

    ''' <summary>
    ''' Item is Default here, so col(i) works. There is no keyed access and no Clear.
    ''' </summary>
    Public Interface rendaTroCol
        Inherits _rendaTroCol, System.Collections.IEnumerable
        Sub Add(Item As brileVo.rendaTro)
        ReadOnly Property Count As Integer
        Sub Remove(index As Integer)
        Default ReadOnly Property Item(index As Integer) As brileVo.rendaTro
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

    ''' <summary>
    ''' Every member is read-only, so callers cannot fill a material line through this interface.
    ''' </summary>
    Public Interface rendaTroMaterial
        Inherits _rendaTroMaterial
        ReadOnly Property Bestand As Decimal
        ReadOnly Property Bezeichnung As String
        ReadOnly Property Errors As OLSysIInterop90.ErrorCollection
        ReadOnly Property Fehlmenge As Decimal
        ReadOnly Property Fertigungsmenge As Decimal
        ReadOnly Property LagerplatzKurzbezeichnung As String
        ReadOnly Property Ressourcennummer As String
        ReadOnly Property FarbeId As Integer
    End Interface

    ''' <summary>
    ''' Offers only Count and a Default Item, like ArtikelRueckmeldungSnCol below. Both collections
    ''' are read-only through their interfaces, with no Add or Remove.
    ''' </summary>
    Public Interface ArtikelRueckmeldungChCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldungCh
    End Interface

    Public Interface ArtikelRueckmeldungSnCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldungSn
    End Interface

    ''' <summary>
    ''' Has no underscore base and only read-only members; these are the items that rendaTroCol
    ''' holds.
    ''' </summary>
    Public Interface rendaTro
        ReadOnly Property FaBelID As Integer
        ReadOnly Property Artikelnummer As String
        ReadOnly Property Menge As Decimal
    End Interface

End Namespace
