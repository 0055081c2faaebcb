' Own COM type library selveZo as plain .NET interfaces, from the members the classes implement.
Namespace Global.selveZo

    Public Interface GrobplAp
        Inherits _GrobplAp
    End Interface

    Public Interface GrobplApArtikel
        Inherits _GrobplApArtikel
    End Interface

    Public Interface GrobplApArtikelIv
        Inherits _GrobplApArtikelIv
    End Interface

    ''' <summary>
    ''' Combines the list interface with System.Collections.IEnumerable, so COM and .NET callers can
    ''' walk the entries with For Each.
    ''' </summary>
    Public Interface GrobplApArtikelIvCol
        Inherits _GrobplApArtikelIvCol, System.Collections.IEnumerable
    End Interface

    Public Interface GrobplApArtikelIvFa
        Inherits _GrobplApArtikelIvFa
    End Interface

    Public Interface GrobplApArtikelIvFaCol
        Inherits _GrobplApArtikelIvFaCol, System.Collections.IEnumerable
    End Interface

    ''' <summary>
    ''' The list members sit on this interface itself, because _GrobplApCol adds nothing beyond
    ''' IEnumerable. Entries are reached by Integer position through Item or by String key through
    ''' ItemByKey.
    ''' </summary>
    Public Interface GrobplApCol
        Inherits _GrobplApCol, System.Collections.IEnumerable
        ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplAp
        Sub Add(ByVal oItem As selveZo.GrobplAp)
        ReadOnly Property Count As Integer
        Sub Remove(ByVal index As Integer)
        ''' <summary>
        ''' FertigungsmengeGesamt, RestmengeGesamt and FertigungsmengeFaMengeneinheitGesamt are
        ''' parameterized read-only properties. Each read takes a workplace string, so each
        ''' workplace can give its own Decimal result.
        ''' </summary>
        ReadOnly Property FertigungsmengeGesamt(ByVal Arbeitsplatz As String) As Decimal
        ReadOnly Property Dirty() As Boolean
        ReadOnly Property RestmengeGesamt(ByVal Arbeitsplatz As String) As Decimal
        Sub RefreshStuecklistenArtikelInklElemente(ByVal grobPlanApArtikelIvFaPslElement As selveZo.GrobplApArtikelIvFa)
        ReadOnly Property ItemByKey(ByVal Key As String) As selveZo.GrobplAp
        ''' <summary>
        ''' Takes a GrobplApArtikelIvFa element and returns one of the same type.
        ''' RefreshStuecklistenArtikelInklElemente takes the same element type but returns nothing.
        ''' </summary>
        Function InitStuecklistenArtikelByElement(ByVal grobPlanApArtikelKwFaPslElement As selveZo.GrobplApArtikelIvFa) As selveZo.GrobplApArtikelIvFa
        ReadOnly Property FertigungsmengeFaMengeneinheitGesamt(ByVal arbeitsplatz As String) As Decimal
    End Interface

    Public Interface GrobplDProvider
        Inherits _GrobplDProvider
    End Interface

    Public Interface GrobplFaVerschiebung
        Inherits _GrobplFaVerschiebung
    End Interface

    ''' <summary>
    ''' Beyond positional Item, Add, Count and Remove, this list offers Exists by String key,
    ''' RemoveByItem by object and Clear.
    ''' </summary>
    Public Interface GrobplFaVerschiebungCol
        Inherits _GrobplFaVerschiebungCol, System.Collections.IEnumerable
        ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplFaVerschiebung
        Sub Add(ByVal oItem As selveZo.GrobplFaVerschiebung)
        ReadOnly Property Count() As Integer
        Sub Remove(ByVal index As Integer)
        Function Exists(ByVal key As String) As Boolean
        Sub RemoveByItem(ByVal oItem As selveZo.GrobplFaVerschiebung)
        Sub Clear()
    End Interface

    Public Interface GrobplIvGrundprod
        Inherits _GrobplIvGrundprod
    End Interface

    Public Interface GrobplIvGrundprodAp
        Inherits _GrobplIvGrundprodAp
    End Interface

    Public Interface GrobplIvGrundprodApCol
        Inherits _GrobplIvGrundprodApCol, System.Collections.IEnumerable
    End Interface

    Public Interface GrobplIvGrundprodCol
        Inherits _GrobplIvGrundprodCol, System.Collections.IEnumerable
    End Interface

    Public Interface GrobplManager
        Inherits _GrobplManager
    End Interface

    Public Interface GrobplanIntervall
        Inherits _GrobplanIntervall
    End Interface

    Public Interface GrobplanIntervallCol
        Inherits _GrobplanIntervallCol, System.Collections.IEnumerable
    End Interface

    ''' <summary>
    ''' The conversion functions and the unit and factor properties are declared here because
    ''' _MengenUmrechnung is empty. All of them are read-only or functions, so nothing on this
    ''' interface changes the conversion setup.
    ''' </summary>
    Public Interface MengenUmrechnung
        Inherits _MengenUmrechnung
        Function BasismengeToGrobplanMenge(ByVal menge As Decimal) As Decimal
        Function LagermengeToGrobplanMenge(ByVal menge As Decimal) As Decimal
        Function LagermengeToGrobplanAnzahlPaletten(ByVal menge As Decimal) As Decimal
        Function GrobplanmengeToLagerMenge(ByVal menge As Decimal) As Decimal
        Function GrobplanAnzahlPalettenToLagermenge(ByVal anzahlPal As Decimal) As Decimal
        ''' <summary>
        ''' GetMengeBasis and GetMenge both take a GrobplanMengenart. It chooses which quantity kind
        ''' the Decimal is converted from or to.
        ''' </summary>
        Function GetMengeBasis(ByVal menge As Decimal, ByVal Mengenart As selveZo.GrobplanMengenart) As Decimal
        Function GetMenge(ByVal mengeBasis As Decimal, ByVal Mengenart As selveZo.GrobplanMengenart) As Decimal
        ReadOnly Property Artikelnummer() As String
        ReadOnly Property AuspraegungId() As Integer
        ReadOnly Property Basismengeneinheit() As String
        ReadOnly Property Lagermengeneinheit() As String
        ReadOnly Property Verkaufsmengeneinheit() As String
        ReadOnly Property Verpackungsmengeneinheit() As String
        ReadOnly Property GrobplanMengenart() As selveZo.GrobplanMengenart
        ReadOnly Property GrobplanMengeneinheit() As String
        ReadOnly Property UmrechnungsfaktorGrobplan() As Decimal
        ReadOnly Property UmrechnungsfaktorLmeGrobplan() As Decimal
        ReadOnly Property GewichtLagermenge() As Decimal
        ReadOnly Property MengeProPalette() As Decimal
    End Interface

    ''' <summary>
    ''' Holds nothing but IEnumerable, so GrobplApCol carries the actual list members.
    ''' </summary>
    Public Interface _GrobplApCol
        Inherits System.Collections.IEnumerable
    End Interface

    Public Interface _GrobplDProvider
        ''' <summary>
        ''' Both functions take the OLSysIInterop90 Mandant first. The first returns a GrobplAp for
        ''' one workplace and one interval with its duration. The second returns a Decimal for one
        ''' article variant given a free capacity, and calcMengeToGrobplanME selects whether that
        ''' value is converted to the plan's unit.
        ''' </summary>
        Function ProduktionsmengeVorschlagFreieKapazitaet(man As OLSysIInterop90.Mandant, arbeitsplatz As String, intervall As Date, intervallDauer As GrobplanIntervallDauer) As GrobplAp
        Function ProduktionsmengeVorschlagFreieKapazitaetArtikel(man As OLSysIInterop90.Mandant, arbeitsplatz As String, artikelnummer As String, auspraegungId As Integer, freiKapazitaet As Decimal, calcMengeToGrobplanME As Boolean) As Decimal
    End Interface

    Public Interface _GrobplFaVerschiebung
        ReadOnly Property FaBelID() As Integer
        ReadOnly Property ID() As Integer
        ''' <summary>
        ''' FaBelID, Istmenge, IstNeuerFa and Parent are read-only on this interface, so through it
        ''' Initialize is the only member that takes them.
        ''' </summary>
        Sub Initialize(ByVal FaBelID As Integer, ByVal Istmenge As Decimal, ByVal IstNeuerFa As Boolean, ByVal Parent As selveZo.GrobplApArtikelIv)
        ReadOnly Property IstNeuerFa() As Boolean
        ReadOnly Property intervall() As System.DateTime
        ReadOnly Property intervallDauer() As selveZo.GrobplanIntervallDauer
        ReadOnly Property Kalenderwoche() As Integer
        Property Fertigungsmenge() As Decimal
        Property AnzahlPaletten() As Decimal
        ReadOnly Property FertigungsmengeFaMengeneinheit() As Decimal
        ReadOnly Property Parent() As selveZo.GrobplApArtikelIv
        ReadOnly Property Sollstarttermin() As Date
        ReadOnly Property Istmenge() As Decimal
        ReadOnly Property Dirty() As Boolean
        ReadOnly Property PosType() As Integer
        Function ToString() As String
        Property Einlasten() As Boolean
        ReadOnly Property FarbeID() As Integer
        Property MitMengenkorrektur() As Boolean
        Property MitMengenkorrekturText() As String
        ''' <summary>
        ''' intervall and intervallDauer are read-only above, so both are changed together through
        ''' this one call.
        ''' </summary>
        Sub SetIntervall(ByVal intervall As System.DateTime, ByVal intervallDauer As selveZo.GrobplanIntervallDauer)
    End Interface

    Public Interface _GrobplFaVerschiebungCol
        Inherits System.Collections.IEnumerable
    End Interface

    Public Interface _GrobplanIntervall
        ''' <summary>
        ''' Initialize is the only member here that takes the interval date and its duration; both
        ''' are read-only afterwards.
        ''' </summary>
        Sub Initialize(intervall As Date, intervallDauer As GrobplanIntervallDauer)
        ReadOnly Property Kalenderwoche As Integer
        ReadOnly Property intervall As Date
        ReadOnly Property intervallDauer As GrobplanIntervallDauer
        Function IntervallToString(useInvariantCulture As Boolean) As String
        ''' <summary>
        ''' An overload with a Boolean parameter rather than Object.ToString. Callers choose between
        ''' invariant and current culture formatting.
        ''' </summary>
        Function ToString(useInvariantCulture As Boolean) As String
    End Interface

    ''' <summary>
    ''' Entries are keyed by Date for Item, RemoveByDate and Exists, and by Integer position for
    ''' ItemByIndex and RemoveAt.
    ''' </summary>
    Public Interface _GrobplanIntervallCol
        Inherits System.Collections.IEnumerable
        ''' <summary>
        ''' Redeclares the IEnumerable member with the same signature. An implementing class must
        ''' bind both, which one method can do by naming both in its Implements clause.
        ''' </summary>
        Function GetEnumerator() As IEnumerator
        ReadOnly Property Item(Index As Date) As selveZo.GrobplanIntervall
        ReadOnly Property ItemByIndex(Index As Integer) As selveZo.GrobplanIntervall
        Sub Add(oItem As selveZo.GrobplanIntervall)
        ReadOnly Property Count As Integer
        Sub RemoveByDate(index As Date)
        Sub RemoveAt(index As Integer)
        Function Exists(key As Date) As Boolean
        ''' <summary>
        ''' The separator string is placed between the texts of the single intervals.
        ''' </summary>
        Function IntervallToString(useInvariantCulture As Boolean, separator As String) As String
        Function ToString(useInvariantCulture As Boolean, separator As String) As String
    End Interface

    Public Interface _MengenUmrechnung
    End Interface

    Public Interface GrobplApArtikelCol
        Inherits _GrobplApArtikelCol
    End Interface

    Public Interface ExportManager
        Inherits _ExportManager
    End Interface

    Public Interface BasicFunctions
        Inherits _BasicFunctions
    End Interface

End Namespace
