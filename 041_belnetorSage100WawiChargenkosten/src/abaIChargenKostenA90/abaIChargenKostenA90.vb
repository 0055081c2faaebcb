' Own COM type library abaIChargenKostenA90 (batch and production order costs) as plain .NET interfaces: each
' coclass interface X inherits its default interface _X where the classes implement one.
Namespace Global.abaIChargenKostenA90

    ''' <summary>
    ''' Default interface of the batch cost manager. IChargenKostenMgr adds nothing to it, so new
    ''' members belong here.
    ''' </summary>
    Public Interface _IChargenKostenMgr
        Function GetKosten(sArtikel As String, lAuspraegungId As Integer, sCharge As String) As IChargenKostenItem
        Sub Initialize(oMan As OLSysIInterop90.Mandant)
        ''' <summary>
        ''' Returns Object, so COM sees a Variant and callers must convert the result themselves.
        ''' </summary>
        Function IstChargeProduced(oMan As OLSysIInterop90.Mandant, sArtikel As String, lAuspraegungId As Integer, sCharge As String) As Object
        ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection
        ''' <summary>
        ''' RecalcOptions bundles the ranges and switches for this call; the Integer result reaches
        ''' COM as a 32-bit Long.
        ''' </summary>
        Function RecalcKostenPps(oMan As OLSysIInterop90.Mandant, oRecalcOptions As RecalcOptions) As Integer
        ''' <summary>
        ''' Set and Reset take the IChargenKostenItem type that GetKosten returns, so an item can go
        ''' from read to write without conversion.
        ''' </summary>
        Sub ResetChargeKostenManuell(oItem As IChargenKostenItem)
        Sub SetChargeKostenManuell(oItem As IChargenKostenItem)
        Sub Execute()
        ReadOnly Property FaKostenManager As IFaKostenManager
        Property oMessage As OLAbfIBasic90.AbfMessage
    End Interface
    Public Interface IChargenKostenMgr
        Inherits _IChargenKostenMgr
    End Interface

    ''' <summary>
    ''' AuftrageKosten returns an IAuftragKostenCol of IRMKosten, the same list type that
    ''' IRMKosten.SubAuftrage returns, so cost entries can nest to any depth.
    ''' </summary>
    Public Interface _IFaKostenManager
        Sub CalculateAuftrag(lFaBelId As Integer)
        Sub Initialize(oMan As OLSysIInterop90.Mandant)
        ReadOnly Property AuftrageKosten As IAuftragKostenCol
        Sub SaveClaculations()
        Property CalcChargenMitBestandOnly As Boolean
    End Interface
    Public Interface IFaKostenManager
        Inherits _IFaKostenManager
    End Interface

    ''' <summary>
    ''' Most cost figures are read-only. The writable members are Artikelnummer, AuspraegungId,
    ''' BelId, Charge, ChargeEKPreis, Menge, MinDatumStart, RueckmeldungTyp and Lieferant, and
    ''' Calculate is the only method. All amounts are Decimal.
    ''' </summary>
    Public Interface _IRMKosten
        ReadOnly Property AnzahlStunden As Decimal
        ReadOnly Property AnzahlStundenArbeitsplatz As Decimal
        ReadOnly Property AnzahlStundenStillstand As Decimal
        Property Artikelnummer As String
        Property AuspraegungId As Integer
        Property BelId As Integer
        Sub Calculate()
        Property Charge As String
        Property ChargeEKPreis As Decimal
        ReadOnly Property IstApkostenBetriebGes As Decimal
        ReadOnly Property IstGesamtpreis As Decimal
        ReadOnly Property IstLokostenBetriebGes As Decimal
        ReadOnly Property KostenArbeitsplatzArbeitsplatz As Decimal
        ReadOnly Property KostenArbeitsplatzLohn As Decimal
        ReadOnly Property KostenFremdfertigung As Decimal
        ReadOnly Property KostenGesamt As Decimal
        ReadOnly Property KostenKosten As Decimal
        ReadOnly Property KostenMaterial As Decimal
        ReadOnly Property KostenStillStandArbeitsplatz As Decimal
        ReadOnly Property KostenStillStandLohn As Decimal
        ReadOnly Property KostenVerschnitt As Decimal
        ReadOnly Property KostenWerkzeug As Decimal
        Property Menge As Decimal
        Property MinDatumStart As Date
        ''' <summary>
        ''' Typed with a .NET enum from the Entities namespace, so this interface depends on that
        ''' assembly and COM sees the enum's underlying values.
        ''' </summary>
        Property RueckmeldungTyp As belnetor.Sage100.Wawi.Chargenkosten.Entities.nRueckmeldungsTyp
        ReadOnly Property SubAuftrage As IAuftragKostenCol
        ReadOnly Property IstKostenManuell As Boolean
        ReadOnly Property PreisEK As Decimal
        ReadOnly Property PreisLager As Decimal
        ReadOnly Property PreisVK As Decimal
        ReadOnly Property KostenDifferenz As Decimal
        ReadOnly Property KostenManuell As Decimal
        ReadOnly Property Zusatzkosten As Decimal
        Property Lieferant As String
    End Interface
    Public Interface IRMKosten
        Inherits _IRMKosten
    End Interface

    ''' <summary>
    ''' Unlike IAuftragKostenCol, this list allows Remove by index.
    ''' </summary>
    Public Interface _IRmGroupKostenCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        ''' <summary>
        ''' Shadows hides IEnumerable.GetEnumerator, so an implementing class must cover both
        ''' members; a single method can do that by listing both in its Implements clause.
        ''' </summary>
        Shadows Function GetEnumerator() As System.Collections.IEnumerator
        ReadOnly Property Item(Index As Integer) As IRMKosten
        Sub Remove(lIndex As Integer)
    End Interface
    Public Interface IRmGroupKostenCol
        Inherits _IRmGroupKostenCol
    End Interface

    ''' <summary>
    ''' Von/Bis pairs bound the document date, number and year, the production order number and the
    ''' end date, next to the Boolean switches; the year bounds are Short.
    ''' </summary>
    Public Interface _RecalcOptions
        Property NurChargenMitBestand As Boolean
        Property RecalcChargenkostenEinkauf As Boolean
        Property BelegdatumVon As Date
        Property BelegdatumBis As Date
        Property BelegnummerVon As Integer
        Property BelegnummerBis As Integer
        Property BelegjahrVon As Short
        Property BelegjahrBis As Short
        Property BelegartKennzeichen As String
        Property RecalcChargenkostenPps As Boolean
        Property NichtBeendeteFertigungsauftraege As Boolean
        Property FertigungsauftragVon As Integer
        Property FertigungsauftragBis As Integer
        Property BeendetDatumVon As Date
        Property BeendetDatumBis As Date
    End Interface
    Public Interface RecalcOptions
        Inherits _RecalcOptions
    End Interface

    ''' <summary>The costs of one batch.</summary>
    Public Interface IChargenKostenItem
        ''' <summary>
        ''' This interface has no underscore default interface of its own. KostenManuell is its only
        ''' writable member.
        ''' </summary>
        ReadOnly Property Artikelnummer As String
        ReadOnly Property AuspraegungId As Integer
        ReadOnly Property Charge As String
        ReadOnly Property Menge As Decimal
        ReadOnly Property Preis As Decimal
        ReadOnly Property KostenGesamt As Decimal
        ReadOnly Property IstKostenManuell As Boolean
        Property KostenManuell As Decimal
    End Interface

    ''' <summary>The costs of production orders.</summary>
    Public Interface IAuftragKostenCol
        Inherits System.Collections.IEnumerable
        ''' <summary>
        ''' Offers only Count and Item, with no Remove, unlike _IRmGroupKostenCol.
        ''' </summary>
        ReadOnly Property Count As Integer
        ReadOnly Property Item(Index As Integer) As IRMKosten
    End Interface

End Namespace
