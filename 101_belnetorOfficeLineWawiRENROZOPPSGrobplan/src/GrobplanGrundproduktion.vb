' Basic production per interval: the work stations' capacity as producible quantity (capacity / unit time x
' factor), the recommended quantity to reach the minimum stock, and the stock carried from interval to interval.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.GrobplanGrundproduktion

    Public Class GrobplanIntervallGrundproduktion
        ''' <summary>
        ''' These three fields are written through Setzen, so their setters mark the interval dirty
        ''' only on a real change.
        ''' </summary>
        Private _bestand, _mindestbestand, _zugangFeinplan As Decimal
        Private _memo As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The Mandant is kept so that the work stations can query their details from the host
        ''' database (see SetArbeitsplatz).
        ''' </summary>
        Public Sub New(man As Mandant, intervall As GrobplanIntervall, anzahlWerktage As Short, mengeneinheit As String, dezimalstellen As Short)
            Mandant = man
            Me.Intervall = intervall
            Me.AnzahlWerktage = anzahlWerktage
            Me.Mengeneinheit = mengeneinheit
            MengeneinheitDezimalstellen = dezimalstellen
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property Intervall As GrobplanIntervall
        Public ReadOnly Property AnzahlWerktage As Short = 5
        Public ReadOnly Property Mengeneinheit As String = ""
        Public ReadOnly Property MengeneinheitDezimalstellen As Short
        Public Property Dirty As Boolean
        ''' <summary>
        ''' Both lists hold the same kind of work station. The totals below add them together
        ''' through AlleAp.
        ''' </summary>
        Public ReadOnly Property GrobplanIntervallGrundproduktionApCollection As New GrobplanIntervallGrundproduktionApCollection
        Public ReadOnly Property GrobplanIntervallGrundproduktionApIndustrieCollection As New GrobplanIntervallGrundproduktionApCollection

        ''' <summary>
        ''' Passing the field ByRef lets one helper serve all three quantity properties while
        ''' keeping the compare-then-mark rule in one place.
        ''' </summary>
        Private Sub Setzen(ByRef feld As Decimal, value As Decimal)
            If feld = value Then Return
            feld = value
            Dirty = True
        End Sub

        Public Property BestandIntervallanfang As Decimal
            Get
                Return _bestand
            End Get
            Set(value As Decimal)
                Setzen(_bestand, value)
            End Set
        End Property
        Public Property Mindestbestand As Decimal
            Get
                Return _mindestbestand
            End Get
            Set(value As Decimal)
                Setzen(_mindestbestand, value)
            End Set
        End Property
        Public Property ZugangFeinplan As Decimal
            Get
                Return _zugangFeinplan
            End Get
            Set(value As Decimal)
                Setzen(_zugangFeinplan, value)
            End Set
        End Property
        Public Property Memo As String
            Get
                Return _memo
            End Get
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so switching between them
                ' does not mark the interval dirty.
                If value = _memo Then Return
                _memo = value
                Dirty = True
            End Set
        End Property

        Private ReadOnly Property AlleAp As IEnumerable(Of GrobplanIntervallGrundproduktionAp)
            Get
                Return GrobplanIntervallGrundproduktionApCollection.Concat(GrobplanIntervallGrundproduktionApIndustrieCollection)
            End Get
        End Property

        ''' <summary>Quantity the work stations can make in the interval.</summary>
        Public ReadOnly Property Grundproduktionsmenge As Decimal
            Get
                ' Only the sum is rounded, to the unit's decimal places. The individual work
                ' station quantities stay unrounded.
                Return Math.Round(AlleAp.Sum(Function(a) a.Grundproduktionsmenge), MengeneinheitDezimalstellen)
            End Get
        End Property
        ''' <summary>Capacity (minutes) of the work stations in the interval.</summary>
        Public ReadOnly Property Produktionskapazitaet As Decimal
            Get
                Return AlleAp.Sum(Function(a) a.Produktionskapazitaet)
            End Get
        End Property
        ''' <summary>What is needed to reach the minimum stock from the stock at the interval's start.</summary>
        Public ReadOnly Property GrundproduktionsmengeEmpfohlen As Decimal
            Get
                ' For example, minimum 1000 and start stock 700 give 300, while a start stock of
                ' 1200 gives 0, never a negative value.
                Return Math.Max(0D, Mindestbestand - BestandIntervallanfang)
            End Get
        End Property
        Public ReadOnly Property DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen As Decimal
            Get
                ' A negative result means the detailed plan delivers less than recommended. For
                ' example, receipts of 250 against 300 recommended give -50.
                Return ZugangFeinplan - GrundproduktionsmengeEmpfohlen
            End Get
        End Property
        ''' <summary>What the work stations can still make beside the detailed plan's receipts.</summary>
        Public ReadOnly Property ProduktionskapazitaetVerfuegbarMenge As Decimal
            Get
                Return Grundproduktionsmenge - ZugangFeinplan
            End Get
        End Property
    End Class

    Public Class GrobplanIntervallGrundproduktionAp
        Private _stueckzeit As Decimal
        Private _umrechnungsfaktor As Decimal = 1D

        Public Sub New()
        End Sub

        Public Sub New(arbeitsplatz As String, parent As GrobplanIntervallGrundproduktion, loadDetails As Boolean)
            Me.Parent = parent
            ' Parent is set first because SetArbeitsplatz reads Parent.Mandant for its query.
            ' Without loadDetails only the number is stored, and the matchcode and daily capacity
            ' stay empty.
            If loadDetails Then SetArbeitsplatz(arbeitsplatz) Else Me.Arbeitsplatz = arbeitsplatz
        End Sub

        Public Property Parent As GrobplanIntervallGrundproduktion
        Public ReadOnly Property PosType As Integer = 1
        Public ReadOnly Property Arbeitsplatz As String = ""
        Public ReadOnly Property ArbeitsplatzMatchcode As String = ""
        Public Property Arbeitsgangnummer As String = ""
        Public Property KapazitaetTag As Decimal
        Public Property Industrie As Boolean

        Public Property Stueckzeit As Decimal
            Get
                Return _stueckzeit
            End Get
            Set(value As Decimal)
                _stueckzeit = value
                ' The null check lets an object initializer set this before, or without, a parent.
                If Parent IsNot Nothing Then Parent.Dirty = True
            End Set
        End Property
        Public Property Umrechnungsfaktor As Decimal
            Get
                Return _umrechnungsfaktor
            End Get
            Set(value As Decimal)
                _umrechnungsfaktor = value
                If Parent IsNot Nothing Then Parent.Dirty = True
            End Set
        End Property

        ''' <summary>The work station's name and daily capacity from the host.</summary>
        Public Sub SetArbeitsplatz(arbeitsplatz As String)
            _Arbeitsplatz = arbeitsplatz
            ' If no row is found, the matchcode and KapazitaetTag keep their previous values.
            Using r = SqlGrobplan.Command(Parent.Mandant, "SELECT Bezeichnung, KapazitaetTag FROM KHKPpsArbeitsplaetze WHERE Mandant = @Mandant AND Arbeitsplatznummer = @Ap", "Ap", arbeitsplatz).ExecuteReader()
                If r.Read() Then
                    _ArbeitsplatzMatchcode = r.GetString("Bezeichnung")
                    KapazitaetTag = r.GetDecimal("KapazitaetTag")
                End If
            End Using
        End Sub

        Public ReadOnly Property Produktionskapazitaet As Decimal
            Get
                Return KapazitaetTag * Parent.Intervall.Werktage(Parent.AnzahlWerktage)
            End Get
        End Property
        Public ReadOnly Property Grundproduktionsmenge As Decimal
            Get
                ' A unit time of 0 gives 0 instead of a division by zero. For example, 2400
                ' minutes at 0.5 minutes per unit and factor 1 give 4800.
                Return If(Stueckzeit = 0, 0D, Produktionskapazitaet / Stueckzeit * Umrechnungsfaktor)
            End Get
        End Property
    End Class

    Public Class GrobplanIntervallGrundproduktionApCollection
        Inherits List(Of GrobplanIntervallGrundproduktionAp)
        ''' <summary>Copies of the work stations into the list, for the new parent.</summary>
        Public Sub CopyTo(ziel As GrobplanIntervallGrundproduktionApCollection, parent As GrobplanIntervallGrundproduktion)
            For Each ap In Me
                ' Parent comes first in the initializer, so the Stueckzeit and Umrechnungsfaktor
                ' setters already mark the new parent dirty.
                ziel.Add(New GrobplanIntervallGrundproduktionAp With {.Parent = parent, .Arbeitsgangnummer = ap.Arbeitsgangnummer, .KapazitaetTag = ap.KapazitaetTag, .Industrie = ap.Industrie, .Stueckzeit = ap.Stueckzeit, .Umrechnungsfaktor = ap.Umrechnungsfaktor})
                ' Queries the host once for each copied work station. A found row replaces the
                ' KapazitaetTag copied just above.
                ziel.Last().SetArbeitsplatz(ap.Arbeitsplatz)
            Next
            ' Marks the target dirty even when there was nothing to copy.
            parent.Dirty = True
        End Sub
    End Class

    Public Class GrobplanIntervallGrundproduktionCollection
        Inherits List(Of GrobplanIntervallGrundproduktion)

        ''' <summary>The work stations that can take part in the basic production.</summary>
        Public ReadOnly Property Arbeitsplatze As New GrobplanIntervallGrundproduktionApCollection

        Public ReadOnly Property Dirty As Boolean
            Get
                Return Me.Any(Function(g) g.Dirty)
            End Get
        End Property

        ''' <summary>Sets the stock at the interval's start and carries it on: each next interval starts with the stock plus the receipts before it.</summary>
        Public Sub RecalcBestandIntervallanfang(intervall As Date, bestandWochenanfang As Decimal)
            Dim bestand = bestandWochenanfang
            ' Intervals before the given day keep their stock. The rest are processed in date
            ' order, because each one starts from the previous one's result.
            For Each g In Me.Where(Function(x) x.Intervall.Intervall >= intervall.Date).OrderBy(Function(x) x.Intervall.Intervall)
                g.BestandIntervallanfang = bestand
                ' For example, 500 with receipts of 200, 0 and 100 gives start stocks of 500, 700
                ' and 700. Only receipts from the detailed plan are carried forward.
                bestand += g.ZugangFeinplan
            Next
        End Sub
    End Class

End Namespace
