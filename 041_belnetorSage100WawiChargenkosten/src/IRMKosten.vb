Imports System.Runtime.InteropServices
Imports abaIChargenKostenA90
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities
Imports Sagede.Core.Tools

''' <summary>
''' COM wrapper over one RmKosten. Nullable KostenBaseItem values are returned with
''' GetValueOrDefault. An unset value therefore reads as 0 or False, and COM callers cannot tell
''' it apart from a stored zero.
''' </summary>
<ProgId("abaIChargenKostenA90.IRMKosten")>
<ComDefaultInterface(GetType(_IRMKosten))>
<Guid("e276cda1-14e9-4a12-afc5-caff913fcf1b")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [IRMKosten]
    Implements _IRMKosten

    ''' <summary>
    ''' The only state this wrapper holds. Every getter and setter reads or writes through this
    ''' RmKosten, so changes made here are seen by any other code that shares the same instance.
    ''' </summary>
    Private _realobject As RmKosten

    ''' <summary>
    ''' A COM-created instance starts with an empty RmKosten so the caller can fill it through
    ''' the setters.
    ''' </summary>
    Public Sub New()
        _realobject = New RmKosten()
    End Sub

    ''' <summary>
    ''' Wraps the given RmKosten without copying it, so writes through this wrapper change that same
    ''' entity. A Nothing argument is stored as given, and any later member access then fails with a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal realObject As RmKosten)
        _realobject = realObject
    End Sub

    ''' <summary>
    ''' It has no Implements clause, and the class interface type is None, so COM clients see only
    ''' _IRMKosten and cannot reach this. It lets .NET code get back the entity that the COM caller
    ''' filled or read.
    ''' </summary>
    Public ReadOnly Property GetRealObject As RmKosten
        Get
            Return _realobject
        End Get
    End Property

    Public ReadOnly Property AnzahlStunden As Decimal Implements _IRMKosten.AnzahlStunden
        Get
            ' Read straight from RmKosten without the KostenBaseItem cast and GetValueOrDefault
            ' that the cost fields below use.
            Return _realobject.AnzahlStunden
        End Get
    End Property

    ''' <summary>
    ''' The cast binds to the KostenBaseItem member, so a same-named member declared with
    ''' Shadows in RmKosten would be bypassed.
    ''' </summary>
    Public ReadOnly Property AnzahlStundenArbeitsplatz As Decimal Implements _IRMKosten.AnzahlStundenArbeitsplatz
        Get
            Return DirectCast(_realobject, KostenBaseItem).AnzahlStundenArbeitsplatz.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property AnzahlStundenStillstand As Decimal Implements _IRMKosten.AnzahlStundenStillstand
        Get
            ' Follows the same cast-and-default pattern: when no stoppage hours are stored, COM
            ' receives 0.
            Return DirectCast(_realobject, KostenBaseItem).AnzahlStundenStillstand.GetValueOrDefault
        End Get
    End Property

    ''' <summary>
    ''' String setters pass the value through COMInteropHelper.HandleString before storing it,
    ''' as the other wrappers do with string input.
    ''' </summary>
    Public Property Artikelnummer As String Implements _IRMKosten.Artikelnummer
        Get
            Return _realobject.Artikelnummer
        End Get
        Set(value As String)
            ' This runs before the assignment on the next line, and the next line stores value, so
            ' any effect the helper has on the string must be in place by then.
            COMInteropHelper.HandleString(value)
            _realobject.Artikelnummer = value
        End Set
    End Property

    Public Property AuspraegungId As Integer Implements _IRMKosten.AuspraegungId
        Get
            Return _realobject.AuspraegungId
        End Get
        Set(value As Integer)
            ' Integer ids are stored without range checks, so 0 or negative ids from COM reach the
            ' entity unchanged.
            _realobject.AuspraegungId = value
        End Set
    End Property

    Public Property BelId As Integer Implements _IRMKosten.BelId
        Get
            Return _realobject.BelId
        End Get
        Set(value As Integer)
            _realobject.BelId = value
        End Set
    End Property

    Public Sub Calculate() Implements _IRMKosten.Calculate
    End Sub

    Public Property Charge As String Implements _IRMKosten.Charge
        Get
            Return _realobject.Charge
        End Get
        Set(value As String)
            ' Charge and Artikelnummer are separate strings here, and nothing in this wrapper
            ' checks that they match.
            COMInteropHelper.HandleString(value)
            _realobject.Charge = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes Preis, not PreisEk, which is exposed read-only as PreisEK. A Decimal is
    ''' never Nothing, so once this is set from COM the price cannot go back to unset; setting 0
    ''' stores 0.
    ''' </summary>
    Public Property ChargeEKPreis As Decimal Implements _IRMKosten.ChargeEKPreis
        Get
            ' For example, with Preis unset this returns 0. After ChargeEKPreis = 12.5, it returns
            ' 12.5, while PreisEK still returns whatever PreisEk holds.
            Return DirectCast(_realobject, KostenBaseItem).Preis.GetValueOrDefault
        End Get
        Set(value As Decimal)
            ' The Decimal widens implicitly to Nullable(Of Decimal), so after this assignment
            ' Preis always has a value.
            DirectCast(_realobject, KostenBaseItem).Preis = value
        End Set
    End Property

    Public ReadOnly Property IstApkostenBetriebGes As Decimal Implements _IRMKosten.IstApkostenBetriebGes
        Get
            ' The Ist totals come from RmKosten members directly, so they are not affected by the
            ' KostenBaseItem cast or its null defaulting.
            Return _realobject.IstApkostenBetriebGes
        End Get
    End Property

    Public ReadOnly Property IstGesamtpreis As Decimal Implements _IRMKosten.IstGesamtpreis
        Get
            Return _realobject.IstGesamtpreis
        End Get
    End Property

    Public ReadOnly Property IstLokostenBetriebGes As Decimal Implements _IRMKosten.IstLokostenBetriebGes
        Get
            Return _realobject.IstLokostenBetriebGes
        End Get
    End Property

    ''' <summary>
    ''' Maps to KostenArbeitsplatz; only the COM name repeats Arbeitsplatz.
    ''' </summary>
    Public ReadOnly Property KostenArbeitsplatzArbeitsplatz As Decimal Implements _IRMKosten.KostenArbeitsplatzArbeitsplatz
        Get
            ' Read through KostenBaseItem like the other cost parts, so a missing workplace cost
            ' reads as 0.
            Return DirectCast(_realobject, KostenBaseItem).KostenArbeitsplatz.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenArbeitsplatzLohn As Decimal Implements _IRMKosten.KostenArbeitsplatzLohn
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenArbeitsplatzLohn.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenFremdfertigung As Decimal Implements _IRMKosten.KostenFremdfertigung
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenFremdfertigung.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenGesamt As Decimal Implements _IRMKosten.KostenGesamt
        Get
            ' Returns KostenGesamt as stored. The wrapper does not add up the single cost parts,
            ' so the total matches their sum only if the entity keeps it that way.
            Return DirectCast(_realobject, KostenBaseItem).KostenGesamt.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenKosten As Decimal Implements _IRMKosten.KostenKosten
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenKosten.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenMaterial As Decimal Implements _IRMKosten.KostenMaterial
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenMaterial.GetValueOrDefault
        End Get
    End Property

    ''' <summary>
    ''' Maps to KostenStillstand; only the COM name carries the Arbeitsplatz suffix.
    ''' </summary>
    Public ReadOnly Property KostenStillStandArbeitsplatz As Decimal Implements _IRMKosten.KostenStillStandArbeitsplatz
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenStillstand.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenStillStandLohn As Decimal Implements _IRMKosten.KostenStillStandLohn
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenStillstandLohn.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenVerschnitt As Decimal Implements _IRMKosten.KostenVerschnitt
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenVerschnitt.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenWerkzeug As Decimal Implements _IRMKosten.KostenWerkzeug
        Get
            Return DirectCast(_realobject, KostenBaseItem).KostenWerkzeug.GetValueOrDefault
        End Get
    End Property

    Public Property Menge As Decimal Implements _IRMKosten.Menge
        Get
            ' Menge is passed through in both directions without checks, so zero or negative
            ' quantities are stored exactly as given.
            Return _realobject.Menge
        End Get
        Set(value As Decimal)
            _realobject.Menge = value
        End Set
    End Property

    Public Property MinDatumStart As Date Implements _IRMKosten.MinDatumStart
        Get
            Return _realobject.MinDatumStart
        End Get
        Set(value As Date)
            ' Stored without range checks. Because Date is a value type, the entity always
            ' receives some date, never an empty one.
            _realobject.MinDatumStart = value
        End Set
    End Property

    Public Property RueckmeldungTyp As nRueckmeldungsTyp Implements _IRMKosten.RueckmeldungTyp
        Get
            Return _realobject.RueckmeldungTyp
        End Get
        Set(value As nRueckmeldungsTyp)
            ' The enum is stored as received. A numeric value from COM that is not a defined
            ' nRueckmeldungsTyp member is not rejected here.
            _realobject.RueckmeldungTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list from the SubAuftrage dictionary values on every read, so the returned
    ''' collection is a snapshot.
    ''' </summary>
    Public ReadOnly Property SubAuftrage As abaIChargenKostenA90.IAuftragKostenCol Implements _IRMKosten.SubAuftrage
        Get
            ' Each read creates a new IAuftragKostenCol, so two reads give two separate collection
            ' objects. Adding to or removing from the result leaves the SubAuftrage dictionary
            ' unchanged, and an empty dictionary gives an empty collection.
            Return New IAuftragKostenCol(_realobject.SubAuftrage.Values.ToList())
        End Get
    End Property

    Public ReadOnly Property IstKostenManuell As Boolean Implements _IRMKosten.IstKostenManuell
        Get
            ' A flag that was never set reads as False, the same as one set to False, so COM
            ' callers cannot tell whether manual costs were decided at all.
            Return DirectCast(_realobject, KostenBaseItem).IstKostenManuell.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property PreisEK As Decimal Implements _IRMKosten.PreisEK
        Get
            ' PreisEk is only readable from COM. The ChargeEKPreis setter writes Preis, so it
            ' never changes the value returned here.
            Return DirectCast(_realobject, KostenBaseItem).PreisEk.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property PreisLager As Decimal Implements _IRMKosten.PreisLager
        Get
            ' Returns the stock price as stored, or 0 when it is unset.
            Return DirectCast(_realobject, KostenBaseItem).PreisLager.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property PreisVK As Decimal Implements _IRMKosten.PreisVK
        Get
            Return DirectCast(_realobject, KostenBaseItem).PreisVk.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenDifferenz As Decimal Implements _IRMKosten.KostenDifferenz
        Get
            ' Returns the stored difference. This wrapper does not compute it from KostenGesamt or
            ' KostenManuell.
            Return DirectCast(_realobject, KostenBaseItem).KostenDifferenz.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property KostenManuell As Decimal Implements _IRMKosten.KostenManuell
        Get
            ' Returned as stored even when IstKostenManuell reads False, so callers should check
            ' the flag before relying on this amount.
            Return DirectCast(_realobject, KostenBaseItem).KostenManuell.GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property Zusatzkosten As Decimal Implements _IRMKosten.Zusatzkosten
        Get
            Return DirectCast(_realobject, KostenBaseItem).Zusatzkosten.GetValueOrDefault
        End Get
    End Property

    Public Property Lieferant As String Implements _IRMKosten.Lieferant
        Get
            Return _realobject.Lieferant
        End Get
        Set(value As String)
            ' Handled the same way as Artikelnummer and Charge before the supplier string is
            ' stored.
            COMInteropHelper.HandleString(value)
            _realobject.Lieferant = value
        End Set
    End Property
End Class
