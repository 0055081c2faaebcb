' The rough plan's objects: work stations with their capacity, the articles they make, the articles'
' intervals and the production orders in them (planning unit of the company), and order moves.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.Grobplan

    ''' <summary>A work station of the plan: its daily capacity (minutes) and the articles it makes.</summary>
    Public Class GrobplanAp
        ''' <summary>
        ''' Arbeitsplatz identifies the work station: GrobplanApCollection.ItemByKey and
        ''' FertigungsmengeGesamt(arbeitsplatz) look it up by this value.
        ''' </summary>
        Public Property Arbeitsplatz As String = ""
        Public Property ArbeitsplatzMatchcode As String = ""
        ''' <summary>
        ''' Orders are grouped by this value in GrobplanApCollection: the per-line totals add up
        ''' every work station with the same Verpackungslinie.
        ''' </summary>
        Public Property Verpackungslinie As String = ""
        Public Property KapazitaetTag As Decimal
        ''' <summary>
        ''' GetGesamtKapazitaet passes this value to GrobplanIntervall.Werktage to count the working
        ''' days that carry KapazitaetTag.
        ''' </summary>
        Public Property AnzahlWerktage As Short = 5
        Public Property AnzeigeGrobplan As Boolean = True
        Public Property AnzeigeGrundproduktion As Boolean
        ''' <summary>
        ''' FertigungsmengeGesamtKalenderwocheFarbe returns FarbeUeberlast when the interval's free
        ''' capacity is below zero, and FarbeNormal otherwise.
        ''' </summary>
        Public Property FarbeUeberlast As Integer
        Public Property FarbeNormal As Integer
        Public ReadOnly Property GrobplanApArtikelCollection As New GrobplanApArtikelCollection

        ''' <summary>
        ''' Walks article → interval → order, so every total on the work station is computed fresh
        ''' from the current order objects and nothing is cached.
        ''' </summary>
        Private Function Fas() As IEnumerable(Of GrobplanApArtikelIntervallFa)
            Return GrobplanApArtikelCollection.SelectMany(Function(a) a.GrobplanApArtikelIntervallCollection).SelectMany(Function(i) i.FaCollection)
        End Function

        ''' <summary>
        ''' Matches on the owning article's number only, so orders of all variants (AuspraegungId)
        ''' of that article are added together.
        ''' </summary>
        Private Function FasArtikel(artikelnummer As String) As IEnumerable(Of GrobplanApArtikelIntervallFa)
            Return Fas().Where(Function(f) f.Parent.Parent.Artikelnummer = artikelnummer)
        End Function

        ''' <summary>
        ''' Drops the time of day of the argument before comparing, so any time on the same day
        ''' selects the orders of the interval that starts that day.
        ''' </summary>
        Friend Function FasIntervall(intervall As Date) As IEnumerable(Of GrobplanApArtikelIntervallFa)
            Return Fas().Where(Function(f) f.Parent.Intervall.Intervall = intervall.Date)
        End Function

        Public Function IstmengeGesamtArtikelnummer(artikelnummer As String) As Decimal
            Return FasArtikel(artikelnummer).Sum(Function(f) f.IstMenge)
        End Function
        Public Function RestmengeGesamtArtikelnummer(artikelnummer As String) As Decimal
            Return FasArtikel(artikelnummer).Sum(Function(f) f.Restmenge)
        End Function
        Public Function AnzahlPalettenGesamtArtikelnummer(artikelnummer As String) As Decimal
            Return FasArtikel(artikelnummer).Sum(Function(f) f.AnzahlPaletten)
        End Function
        Public Function FertigungsmengeFaMengeneinheitGesamtArtikelnummer(artikelnummer As String) As Decimal
            Return FasArtikel(artikelnummer).Sum(Function(f) f.FertigungsmengeFaMengeneinheit)
        End Function
        Public Function FertigungsmengeGesamtKalenderwoche(intervall As Date) As Decimal
            Return FasIntervall(intervall).Sum(Function(f) f.Fertigungsmenge)
        End Function
        Public Function IstmengeGesamtKalenderwoche(intervall As Date) As Decimal
            Return FasIntervall(intervall).Sum(Function(f) f.IstMenge)
        End Function
        Public Function RestmengeGesamtKalenderwoche(intervall As Date) As Decimal
            Return FasIntervall(intervall).Sum(Function(f) f.Restmenge)
        End Function
        Public Function AnzahlPalettenGesamtKalenderwoche(intervall As Date) As Decimal
            Return FasIntervall(intervall).Sum(Function(f) f.AnzahlPaletten)
        End Function

        ''' <summary>Capacity (minutes) of the interval: the daily capacity on each working day.</summary>
        Public Function GetGesamtKapazitaet(intervall As Date, intervallDauer As Integer) As Decimal
            ' For example, KapazitaetTag 480 with Werktage returning 5 gives 2400 minutes.
            Return KapazitaetTag * New GrobplanIntervall(intervall, intervallDauer).Werktage(AnzahlWerktage)
        End Function

        ''' <summary>Capacity (minutes) left in the interval after the orders planned in it (negative when overloaded).</summary>
        Public Function GetKapazitaetZeitFrei(intervall As Date, intervallDauer As Integer) As Decimal
            ' The GrobplanIntervall is built from the arguments, and its Intervall date is used to
            ' select the orders. The capacity is computed from the same two arguments, so both
            ' sides of the subtraction refer to one interval.
            Dim gpi As New GrobplanIntervall(intervall, intervallDauer)
            ' Subtracts the minutes the unfinished rest of each order still needs
            ' (KapazitaetBenoetigt). For example, 2400 available minus 2600 needed gives -200.
            Return GetGesamtKapazitaet(intervall, intervallDauer) - FasIntervall(gpi.Intervall).Sum(Function(f) f.KapazitaetBenoetigt)
        End Function

        ''' <summary>The colour of the interval's total: the overload colour when the orders need more than the capacity.</summary>
        Public Function FertigungsmengeGesamtKalenderwocheFarbe(intervall As Date, intervallDauer As Integer) As Integer
            ' Exactly zero free minutes still counts as normal; only a negative value selects the
            ' overload colour.
            Return If(GetKapazitaetZeitFrei(intervall, intervallDauer) < 0, FarbeUeberlast, FarbeNormal)
        End Function
    End Class

    ''' <summary>An article made on a work station, with its intervals.</summary>
    Public Class GrobplanApArtikel
        ''' <summary>
        ''' The parent, the article identity and the quantity conversion are fixed at construction.
        ''' The orders below reach the work station and Stueckzeit through Parent, and they reach
        ''' their unit conversions through MengenUmrechnung.
        ''' </summary>
        Public Sub New(parent As GrobplanAp, artikelnummer As String, auspraegungId As Integer, mengenUmrechnung As MengenUmrechnung)
            Me.Parent = parent
            Me.Artikelnummer = artikelnummer
            Me.AuspraegungId = auspraegungId
            Me.MengenUmrechnung = mengenUmrechnung
        End Sub
        Public ReadOnly Property Parent As GrobplanAp
        Public ReadOnly Property Artikelnummer As String
        Public ReadOnly Property AuspraegungId As Integer
        Public ReadOnly Property MengenUmrechnung As MengenUmrechnung
        Public Property ArtikelnummerMatchcode As String = ""
        Public Property Artikelvariante As String = ""
        ''' <summary>Minutes per base unit.</summary>
        Public Property Stueckzeit As Decimal
        Public Property DezimalstellenLager As Short
        Public Property MengeneinheitDezimalstellen As Short
        Public ReadOnly Property GrobplanApArtikelIntervallCollection As New GrobplanApArtikelIntervallCollection

        Public ReadOnly Property Mengeneinheit As String
            Get
                ' The planning unit's name comes from the conversion object, so it always matches
                ' the unit that the orders' Fertigungsmenge is converted into.
                Return MengenUmrechnung.GrobplanMengeneinheit
            End Get
        End Property

        ''' <summary>
        ''' The totals below sum over all intervals of this article and are recomputed on every
        ''' read.
        ''' </summary>
        Private ReadOnly Property Fas As IEnumerable(Of GrobplanApArtikelIntervallFa)
            Get
                Return GrobplanApArtikelIntervallCollection.SelectMany(Function(i) i.FaCollection)
            End Get
        End Property
        Public ReadOnly Property Fertigungsmenge As Decimal
            Get
                Return Fas.Sum(Function(f) f.Fertigungsmenge)
            End Get
        End Property
        Public ReadOnly Property Istmenge As Decimal
            Get
                Return Fas.Sum(Function(f) f.IstMenge)
            End Get
        End Property
        Public ReadOnly Property Restmenge As Decimal
            Get
                Return Fas.Sum(Function(f) f.Restmenge)
            End Get
        End Property
        Public ReadOnly Property AnzahlPaletten As Decimal
            Get
                Return Fas.Sum(Function(f) f.AnzahlPaletten)
            End Get
        End Property
        Public ReadOnly Property FertigungsmengeFaMengeneinheit As Decimal
            Get
                Return Fas.Sum(Function(f) f.FertigungsmengeFaMengeneinheit)
            End Get
        End Property
        ''' <summary>"KW nn/yyyy: order, order; ..." of the intervals with orders.</summary>
        Public ReadOnly Property ToStringKalenderwochenFaBelege As String
            Get
                ' Intervals without orders are skipped. For example, two intervals with orders
                ' 1001, 1002 and 1010 give "A: 1001, 1002; B: 1010", where A and B are the
                ' intervals' IntervallToString(False) texts.
                Return String.Join("; ", GrobplanApArtikelIntervallCollection.Where(Function(i) i.FaCollection.Count > 0).Select(Function(i) i.Intervall.IntervallToString(False) & ": " & String.Join(", ", i.FaCollection.Select(Function(f) CStr(f.FaBelId)))))
            End Get
        End Property
    End Class

    Public Class GrobplanApArtikelCollection
        Inherits List(Of GrobplanApArtikel)
        ''' <summary>
        ''' Builds the composite key, for example "4711|3". ItemByKey below compares the two fields
        ''' directly and does not use this string.
        ''' </summary>
        Public Shared Function MakeKey(artikelnummer As String, auspraegungId As Integer) As String
            Return artikelnummer & "|" & auspraegungId
        End Function
        Public Function ItemByKey(artikelnummer As String, auspraegungId As Integer) As GrobplanApArtikel
            ' On duplicates, the first matching article in list order wins. If none matches, the
            ' result is Nothing.
            Return Me.FirstOrDefault(Function(a) a.Artikelnummer = artikelnummer AndAlso a.AuspraegungId = auspraegungId)
        End Function
    End Class

    ''' <summary>An interval of an article on a work station with its production orders.</summary>
    Public Class GrobplanApArtikelIntervall
        ''' <summary>
        ''' The parameterless constructor leaves Parent and Intervall as Nothing, so Key and the
        ''' move methods below must not be used on such an instance.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(parent As GrobplanApArtikel, intervall As GrobplanIntervall)
            Me.Parent = parent
            Me.Intervall = intervall
        End Sub
        Public ReadOnly Property Parent As GrobplanApArtikel
        Public ReadOnly Property Intervall As GrobplanIntervall
        Public ReadOnly Property FaCollection As New GrobplanApArtikelIntervallFaCollection
        Public Property Memo As String = ""
        Public Property FarbeID As Integer
        ''' <summary>The moves and new orders noted for this article and interval, carried out by the manager.</summary>
        Public Property FaVerschiebungen As New Global.belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection

        Public ReadOnly Property Fertigungsmenge As Decimal
            Get
                Return FaCollection.Sum(Function(f) f.Fertigungsmenge)
            End Get
        End Property
        Public ReadOnly Property Istmenge As Decimal
            Get
                Return FaCollection.Sum(Function(f) f.IstMenge)
            End Get
        End Property
        Public ReadOnly Property Restmenge As Decimal
            Get
                Return FaCollection.Sum(Function(f) f.Restmenge)
            End Get
        End Property
        Public ReadOnly Property AnzahlPaletten As Decimal
            Get
                Return FaCollection.Sum(Function(f) f.AnzahlPaletten)
            End Get
        End Property
        Public ReadOnly Property FertigungsmengeFaMengeneinheit As Decimal
            Get
                Return FaCollection.Sum(Function(f) f.FertigungsmengeFaMengeneinheit)
            End Get
        End Property
        Public ReadOnly Property ToStringFaBelege As String
            Get
                Return String.Join(", ", FaCollection.Select(Function(f) CStr(f.FaBelId)))
            End Get
        End Property

        ''' <summary>A move of the order, to edit and hand back (SynchronizeFaVerschiebungen).</summary>
        Public Function GetFaVerschiebungen(faBelId As Integer) As Global.belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection
            ' The collection is empty when the order is not in this interval, so callers can
            ' iterate it without a null check.
            Dim col As New Global.belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection
            Dim fa = FaCollection.FirstOrDefault(Function(f) f.FaBelId = faBelId)
            ' The move starts from the order's current quantity, start date and scheduling flag,
            ' which the GrobplanFaVerschiebung constructor copies, and it is not yet dirty.
            If fa IsNot Nothing Then col.Add(New GrobplanFaVerschiebung(faBelId, fa.IstMenge, False, Me))
            Return col
        End Function

        ''' <summary>Notes a new order of the article: quantity (planning unit), start (its interval), scheduled or not, with quantity correction unless the mode is 0.</summary>
        Public Sub AddNewFa(fertigungsmenge As Decimal, sollstarttermin As Date, einlasten As Boolean, modusMengenAenderung As Short, intervalle As Global.belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanIntervallCollection)
            ' FaBelId 0 and IstMenge 0 mark a new order. The initializer runs after the
            ' constructor has reset Dirty, so the new move ends up dirty. Any non-zero mode turns
            ' on the quantity correction.
            Dim neu As New GrobplanFaVerschiebung(0, 0D, True, Me) With {.Fertigungsmenge = fertigungsmenge, .Einlasten = einlasten, .MitMengenkorrektur = modusMengenAenderung <> 0}
            ' The start date picks the existing interval from the list when the list has one.
            ' Otherwise, or when the list is Nothing, a new interval with this interval's duration
            ' is built. SetIntervall then replaces the start date with that interval's start.
            neu.SetIntervall(If(intervalle?.Finden(sollstarttermin), New Global.belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanIntervall(sollstarttermin, Intervall.IntervallDauer)))
            FaVerschiebungen.Add(neu)
        End Sub
        Public ReadOnly Property Key As String
            Get
                ' The key depends only on the start day. Two intervals starting on the same day
                ' produce the same key, and ItemByKey returns the first of them.
                Return Intervall.Intervall.ToString("yyyyMMdd")
            End Get
        End Property
    End Class

    Public Class GrobplanApArtikelIntervallCollection
        Inherits List(Of GrobplanApArtikelIntervall)
        ''' <summary>The interval by its key (yyyyMMdd of its start).</summary>
        Public Function ItemByKey(key As String) As GrobplanApArtikelIntervall
            Return Me.FirstOrDefault(Function(i) i.Key = key)
        End Function
    End Class

    ''' <summary>A production order in an interval; quantities in the planning unit unless named otherwise.</summary>
    Public Class GrobplanApArtikelIntervallFa
        ''' <summary>
        ''' The stock-unit quantity is the single stored value. Fertigungsmenge, AnzahlPaletten and
        ''' FertigungsmengeFaMengeneinheit are all derived from it on each read.
        ''' </summary>
        Private _mengeLager As Decimal
        Private _reihenfolgeNeu As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Setting the field directly keeps a freshly loaded order from being marked dirty.
        ''' </summary>
        Public Sub New(parent As GrobplanApArtikelIntervall, faBelId As Integer, mengeLager As Decimal, istmengeLager As Decimal)
            Me.Parent = parent
            Me.FaBelId = faBelId
            _mengeLager = mengeLager
            IstmengeLager = istmengeLager
        End Sub

        Public ReadOnly Property Parent As GrobplanApArtikelIntervall
        Public ReadOnly Property FaBelId As Integer
        Public ReadOnly Property IstmengeLager As Decimal
        Public Property Dirty As Boolean
        ''' <summary>
        ''' Status 1 is read as finished (IstBeendet) and status 2 as blocked (IstGesperrt).
        ''' </summary>
        Public Property Status As Short
        Public Property IstEingelastet As Boolean
        Public Property Sollstarttermin As Date
        Public Property Reihenfolge As Integer
        ''' <summary>
        ''' Points to the order this order is a component of. RefreshStuecklistenArtikelInklElemente
        ''' finds sub-orders by comparing this reference.
        ''' </summary>
        Public Property StuecklistenArtikelFa As GrobplanApArtikelIntervallFa
        Public Property StuecklistenTyp As Integer = 1
        Public Property StuecklistenMenge As Decimal
        Public Property FarbeID As Integer

        Private ReadOnly Property Umrechnung As MengenUmrechnung
            Get
                Return Parent.Parent.MengenUmrechnung
            End Get
        End Property

        ''' <summary>The order quantity in stock units (the order's unit).</summary>
        Public Property MengeLager As Decimal
            Get
                Return _mengeLager
            End Get
            Set(value As Decimal)
                ' An unchanged value leaves Dirty as it is, so the Fertigungsmenge and
                ' AnzahlPaletten setters, which route through here, only mark real changes.
                If value = _mengeLager Then Return
                _mengeLager = value
                Dirty = True
            End Set
        End Property

        Public Property Fertigungsmenge As Decimal
            Get
                Return Umrechnung.LagermengeToGrobplanMenge(_mengeLager)
            End Get
            Set(value As Decimal)
                ' Converts the value back to stock units before storing it. A value read back
                ' afterwards is the converted stock quantity turned into planning units again.
                MengeLager = Umrechnung.GrobplanmengeToLagerMenge(value)
            End Set
        End Property

        Public Property AnzahlPaletten As Decimal
            Get
                Return Umrechnung.LagermengeToGrobplanAnzahlPaletten(_mengeLager)
            End Get
            Set(value As Decimal)
                MengeLager = Umrechnung.GrobplanAnzahlPalettenToLagermenge(value)
            End Set
        End Property

        Public ReadOnly Property FertigungsmengeFaMengeneinheit As Decimal
            Get
                Return _mengeLager
            End Get
        End Property

        Public ReadOnly Property IstMenge As Decimal
            Get
                Return Umrechnung.LagermengeToGrobplanMenge(IstmengeLager)
            End Get
        End Property

        Public ReadOnly Property Restmenge As Decimal
            Get
                ' Clamped at zero, so an over-produced order adds nothing to the rest. For
                ' example, planned 100 and actual 120 give 0, not -20.
                Return Math.Max(0D, Fertigungsmenge - IstMenge)
            End Get
        End Property

        Public ReadOnly Property IstBegonnen As Boolean
            Get
                ' Any positive actual quantity counts as started, independent of Status.
                Return IstmengeLager > 0
            End Get
        End Property

        Public ReadOnly Property IstBeendet As Boolean
            Get
                Return Status = 1
            End Get
        End Property

        Public Property IstGesperrt As Boolean
            Get
                Return Status = 2
            End Get
            Set(value As Boolean)
                ' True sets status 2. False clears only a block, back to 0, and leaves any other
                ' status unchanged, for example a finished order keeps 1.
                Status = If(value, 2S, If(Status = 2, 0S, Status))
                ' Unlike MengeLager, this marks the order dirty even when the value does not
                ' change.
                Dirty = True
            End Set
        End Property

        Public Property ReihenfolgeNeu As Integer
            Get
                Return _reihenfolgeNeu
            End Get
            Set(value As Integer)
                _reihenfolgeNeu = value
                ' Any assignment marks the order dirty, even when the value is the same.
                Dirty = True
            End Set
        End Property

        ''' <summary>Minutes the rest of the order needs on the work station.</summary>
        Public ReadOnly Property KapazitaetBenoetigt As Decimal
            Get
                ' The rest is taken in stock units and clamped at zero, converted to base units
                ' and multiplied by the article's minutes per base unit. For example, 500 ordered
                ' and 200 made leave 300. If one stock unit is 10 base units, that gives 3000 ×
                ' 0.5 = 1500 minutes.
                Return Umrechnung.GetMengeBasis(Math.Max(0D, _mengeLager - IstmengeLager), MengenUmrechnung.LAGER) * Parent.Parent.Stueckzeit
            End Get
        End Property

        ''' <summary>Takes the order into the work station's capacity.</summary>
        Public Sub Einlasten()
            IstEingelastet = True
            Dirty = True
        End Sub
    End Class

    Public Class GrobplanApArtikelIntervallFaCollection
        Inherits List(Of GrobplanApArtikelIntervallFa)
        Public Function ItemByKey(key As String) As GrobplanApArtikelIntervallFa
            ' Compares the order number as text, so the key must be the plain number, for example
            ' "1001".
            Return Me.FirstOrDefault(Function(f) CStr(f.FaBelId) = key)
        End Function
    End Class

    ''' <summary>A move of a production order (or a new one) into another interval, optionally with a new quantity.</summary>
    Public Class GrobplanFaVerschiebung
        ''' <summary>
        ''' A counter shared by all instances and incremented atomically. Ids start at 1 and are
        ''' unique within the running process, not across runs.
        ''' </summary>
        Private Shared _letzteId As Integer

        Public Sub New()
        End Sub

        Public Sub New(faBelId As Integer, istMenge As Decimal, istNeuerFa As Boolean, parent As GrobplanApArtikelIntervall)
            Id = Threading.Interlocked.Increment(_letzteId)
            Me.FaBelId = faBelId
            Me.IstMenge = istMenge
            Me.IstNeuerFa = istNeuerFa
            Me.Parent = parent
            ' The target interval starts as the order's current one until SetIntervall moves it.
            Intervall = parent.Intervall
            Dim fa = parent.FaCollection.FirstOrDefault(Function(f) f.FaBelId = faBelId)
            If fa IsNot Nothing Then
                Fertigungsmenge = fa.Fertigungsmenge
                Sollstarttermin = fa.Sollstarttermin
                Einlasten = fa.IstEingelastet
            End If
            ' Setting Fertigungsmenge above has marked the move dirty, so this resets it. A
            ' freshly created move counts as unchanged.
            Dirty = False
        End Sub

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property FaBelId As Integer
        Public ReadOnly Property IstMenge As Decimal
        Public ReadOnly Property IstNeuerFa As Boolean
        Public ReadOnly Property Parent As GrobplanApArtikelIntervall
        Public ReadOnly Property Intervall As GrobplanIntervall
        Public Property Sollstarttermin As Date
        Public Property Einlasten As Boolean
        Public Property MitMengenkorrektur As Boolean
        Public Property MitMengenkorrekturText As String = ""
        Public Property FarbeId As Integer
        Public Property Dirty As Boolean
        Public ReadOnly Property PosType As Integer = 1

        Private _fertigungsmenge As Decimal
        Public Property Fertigungsmenge As Decimal
            Get
                Return _fertigungsmenge
            End Get
            Set(value As Decimal)
                _fertigungsmenge = value
                Dirty = True
            End Set
        End Property

        Public Property AnzahlPaletten As Decimal
            Get
                Dim u = Parent.Parent.MengenUmrechnung
                ' Palettes are derived by converting to stock units first, because the conversion
                ' object offers palettes only from stock quantities.
                Return u.LagermengeToGrobplanAnzahlPaletten(u.GrobplanmengeToLagerMenge(_fertigungsmenge))
            End Get
            Set(value As Decimal)
                Dim u = Parent.Parent.MengenUmrechnung
                ' Goes through the Fertigungsmenge setter, so setting palettes also marks the move
                ' dirty.
                Fertigungsmenge = u.LagermengeToGrobplanMenge(u.GrobplanAnzahlPalettenToLagermenge(value))
            End Set
        End Property

        Public ReadOnly Property FertigungsmengeFaMengeneinheit As Decimal
            Get
                Return Parent.Parent.MengenUmrechnung.GrobplanmengeToLagerMenge(_fertigungsmenge)
            End Get
        End Property

        ''' <summary>Moves to the interval; the start date becomes the interval's start.</summary>
        Public Sub SetIntervall(intervall As GrobplanIntervall)
            ' Writes the backing field because Intervall is read-only from outside.
            _Intervall = intervall
            Sollstarttermin = intervall.Intervall
            Dirty = True
        End Sub

        Public Overrides Function ToString() As String
            ' For example, "neu -> X: 250" for a new order, or "1001 -> X: 250" for a move, where
            ' X is the interval's short text.
            Return If(IstNeuerFa, "neu", CStr(FaBelId)) & " -> " & Intervall.IntervallToString(False) & ": " & _fertigungsmenge
        End Function
    End Class

End Namespace

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan

    Public Class GrobplanApCollection
        Inherits List(Of Entity.Grobplan.GrobplanAp)

        Public Function ItemByKey(arbeitsplatz As String) As Entity.Grobplan.GrobplanAp
            Return Me.FirstOrDefault(Function(a) a.Arbeitsplatz = arbeitsplatz)
        End Function

        ''' <summary>
        ''' Flattens the given work stations down to their orders. All totals in this collection are
        ''' built on this flattening.
        ''' </summary>
        Private Function Fas(auswahl As IEnumerable(Of Entity.Grobplan.GrobplanAp)) As IEnumerable(Of Entity.Grobplan.GrobplanApArtikelIntervallFa)
            Return auswahl.SelectMany(Function(a) a.GrobplanApArtikelCollection).SelectMany(Function(x) x.GrobplanApArtikelIntervallCollection).SelectMany(Function(i) i.FaCollection)
        End Function

        Private Function Linie(verpackungslinie As String, intervall As Date) As IEnumerable(Of Entity.Grobplan.GrobplanApArtikelIntervallFa)
            ' Covers every work station on the packaging line, but only its orders in the interval
            ' that starts on the given day.
            Return Fas(Me.Where(Function(a) a.Verpackungslinie = verpackungslinie)).Where(Function(f) f.Parent.Intervall.Intervall = intervall.Date)
        End Function

        Public ReadOnly Property Dirty As Boolean
            Get
                ' Only the orders' Dirty flags are checked. Moves noted in FaVerschiebungen do not
                ' count.
                Return Fas(Me).Any(Function(f) f.Dirty)
            End Get
        End Property

        Public Function FertigungsmengeGesamt(arbeitsplatz As String) As Decimal
            Return Fas(Me.Where(Function(a) a.Arbeitsplatz = arbeitsplatz)).Sum(Function(f) f.Fertigungsmenge)
        End Function
        Public Function FertigungsmengeGesamt(verpackungslinie As String, intervall As Date) As Decimal
            Return Linie(verpackungslinie, intervall).Sum(Function(f) f.Fertigungsmenge)
        End Function
        Public Function RestmengeGesamt(arbeitsplatz As String) As Decimal
            Return Fas(Me.Where(Function(a) a.Arbeitsplatz = arbeitsplatz)).Sum(Function(f) f.Restmenge)
        End Function
        Public Function RestmengeGesamt(verpackungslinie As String, intervall As Date) As Decimal
            Return Linie(verpackungslinie, intervall).Sum(Function(f) f.Restmenge)
        End Function
        Public Function FertigungsmengeFaMengeneinheitGesamt(arbeitsplatz As String) As Decimal
            Return Fas(Me.Where(Function(a) a.Arbeitsplatz = arbeitsplatz)).Sum(Function(f) f.FertigungsmengeFaMengeneinheit)
        End Function
        Public Function FertigungsmengeFaMengeneinheitGesamt(verpackungslinie As String, intervall As Date) As Decimal
            Return Linie(verpackungslinie, intervall).Sum(Function(f) f.FertigungsmengeFaMengeneinheit)
        End Function

        ''' <summary>The order of the bill-of-materials article the element's order belongs to (Nothing for a top order).</summary>
        Public Function InitStuecklistenArtikelByElement(element As Entity.Grobplan.GrobplanApArtikelIntervallFa) As Entity.Grobplan.GrobplanApArtikelIntervallFa
            ' Returns the stored link as it is. Nothing means the order is not a component of
            ' another order.
            Return element.StuecklistenArtikelFa
        End Function

        ''' <summary>The sub-orders take the order's quantity times their quantity per piece.</summary>
        Public Sub RefreshStuecklistenArtikelInklElemente(element As Entity.Grobplan.GrobplanApArtikelIntervallFa)
            ' Only direct components, found by reference, are updated. Their own components keep
            ' their quantities unless this is called again for them.
            For Each unter In Fas(Me).Where(Function(f) f.StuecklistenArtikelFa Is element)
                ' For example, 100 × 2.5 = 250. A component is marked dirty only when its quantity
                ' actually changes.
                unter.MengeLager = element.MengeLager * unter.StuecklistenMenge
            Next
        End Sub
    End Class

    Public Class GrobplanFaVerschiebungCollection
        Inherits List(Of Entity.Grobplan.GrobplanFaVerschiebung)
        Public Function Exists(key As Integer) As Boolean
            ' Looks up a move by its Id, not by the order number, so several moves of the same
            ' order can coexist.
            Return Me.Any(Function(v) v.Id = key)
        End Function
    End Class

End Namespace
