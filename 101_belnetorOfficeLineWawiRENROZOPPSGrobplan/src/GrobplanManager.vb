' Rough production planning: the intervals from the start week or day, the open production orders of the
' work stations per article and interval with the capacities, order moves, sequence, basic production.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.DataAccess
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.Grobplan
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.GrobplanGrundproduktion
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.BusinessLogic

    Public Class GrobplanManager

        Private ReadOnly _mandant As Mandant

        Public Sub New()
        End Sub

        ''' <summary>Planning by calendar weeks from the week (yyyyww, or ww of this year).</summary>
        Public Sub New(man As Mandant, kalenderwocheStart As Integer)
            Me.New(man, GrobplanIntervall.KalenderwocheStart(kalenderwocheStart), GrobplanIntervall.KALENDERWOCHEN)
        End Sub

        ''' <summary>Planning by working days from the day.</summary>
        Public Sub New(man As Mandant, datumStart As Date)
            Me.New(man, datumStart, GrobplanIntervall.ARBEITSTAGE)
        End Sub

        Private Sub New(man As Mandant, start As Date, dauer As Integer)
            _mandant = man
            IntervallDauer = dauer
            GrobplanDataProvider.EinstellungenLesen(man, Me)
            Dim tag = start.Date
            While IntervallCollection.Count < AnzahlIntervalleVorschau
                If dauer = GrobplanIntervall.KALENDERWOCHEN Then
                    IntervallCollection.Add(New GrobplanIntervall(tag, dauer))
                    tag = tag.AddDays(7)
                Else
                    If BasicFunctions.IstArbeitstag(tag, AnzahlWerktage) Then IntervallCollection.Add(New GrobplanIntervall(tag, dauer))
                    tag = tag.AddDays(1)
                End If
            End While
        End Sub

        Public ReadOnly Property Mandant As Mandant
            Get
                Return _mandant
            End Get
        End Property
        Public ReadOnly Property Errors As New ApplicationStateInfo
        Public ReadOnly Property IntervallDauer As Integer
        Public Property AnzahlIntervalleVorschau As Short = 8
        Public Property AnzahlWerktage As Short = 5
        Public Property Mengenart As Integer = MengenUmrechnung.LAGER
        Public Property MengeneinheitDezimalstellen As Short = 2
        Public Property ArtikelgruppenGrundproduktion As String = ""
        Public Property FarblDarstellungFaBegonnen As Integer
        Public Property FarblDarstellungFaBeendet As Integer
        Public Property FarblDarstellungFaNichtEingelastet As Integer
        Public Property FarblDarstellungFaNeu As Integer
        Public Property FarblDarstellungKalenderwocheMemo As Integer
        Public Property FarblDarstellungKalenderwocheSumme As Integer
        Public Property FarblDarstellungArbeitsplatzgruppeSumme As Integer
        Public ReadOnly Property IntervallCollection As New GrobplanIntervallCollection
        Public ReadOnly Property GrobplanApCollection As New GrobplanApCollection
        Public ReadOnly Property GrobPlanIntervallGrundproduktionCollection As New GrobplanIntervallGrundproduktionCollection

        ''' <summary>The open orders whose start falls into the plan (earlier ones into the first interval), by work station, article and interval.</summary>
        Public Sub InitializeGrobplanCollection()
            GrobplanApCollection.Clear()
            GrobplanDataProvider.GrobplanLesen(Me)
        End Sub

        Public Sub InitializeGrundproduktion()
            GrobPlanIntervallGrundproduktionCollection.Clear()
            GrobplanDataProvider.GrundproduktionLesen(Me)
        End Sub

        ''' <summary>Saves the changed orders (quantity, sequence, scheduled, locked).</summary>
        Public Sub Execute()
            For Each fa In AlleFas().Where(Function(f) f.Dirty)
                GrobplanDataProvider.FaSpeichern(_mandant, fa)
                fa.Dirty = False
            Next
        End Sub

        Friend Function AlleFas() As IEnumerable(Of GrobplanApArtikelIntervallFa)
            Return GrobplanApCollection.SelectMany(Function(a) a.GrobplanApArtikelCollection).SelectMany(Function(x) x.GrobplanApArtikelIntervallCollection).SelectMany(Function(i) i.FaCollection)
        End Function

        ''' <summary>
        ''' Carries out the moves: a moved order gets the interval's start (and its new quantity with
        ''' MitMengenkorrektur); a new order is made for the article on the work station. The plan is read again.
        ''' </summary>
        Public Sub SynchronizeFaVerschiebungen(verschiebungen As GrobplanFaVerschiebungCollection)
            For Each v In verschiebungen
                Dim artikel = v.Parent.Parent
                Dim mengeLager = artikel.MengenUmrechnung.GrobplanmengeToLagerMenge(v.Fertigungsmenge)
                If v.IstNeuerFa Then
                    GrobplanDataProvider.FaAnlegen(_mandant, artikel.Artikelnummer, artikel.AuspraegungId, artikel.Parent.Arbeitsplatz, v.Intervall.Intervall, mengeLager, v.Einlasten)
                Else
                    GrobplanDataProvider.FaVerschieben(_mandant, v.FaBelId, v.Intervall.Intervall, v.MitMengenkorrektur, mengeLager, v.Einlasten)
                End If
            Next
            verschiebungen.Clear()
            InitializeGrobplanCollection()
        End Sub

        ''' <summary>The new sequence of the orders in the interval becomes their sequence.</summary>
        Public Sub SaveReihenfolge(intervall As Date)
            Dim gpi As New GrobplanIntervall(intervall, IntervallDauer)
            For Each fa In AlleFas().Where(Function(f) f.Parent.Intervall.Intervall = gpi.Intervall)
                fa.Reihenfolge = fa.ReihenfolgeNeu
                GrobplanDataProvider.FaSpeichern(_mandant, fa)
                fa.Dirty = False
            Next
        End Sub

        Public Sub SaveGrundproduktion()
            For Each g In GrobPlanIntervallGrundproduktionCollection.Where(Function(x) x.Dirty)
                GrobplanDataProvider.GrundproduktionSpeichern(_mandant, g)
                g.Dirty = False
            Next
        End Sub

    End Class

End Namespace
