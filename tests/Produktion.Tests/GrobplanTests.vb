''' <summary>046: rough planning through the selveZo facade (weeks of January 2027, work station ABF1 with 480 minutes a day).</summary>
<Collection("Produktion")>
Public Class GrobplanTests

    Private ReadOnly f As ProduktionFixture
    ''' <summary>
    ''' Monday 11 January 2027 starts calendar week 2 and Monday 18 January starts week 3; any date
    ''' within a week stands for that week.
    ''' </summary>
    Private Shared ReadOnly Kw2 As New Date(2027, 1, 11)
    Private Shared ReadOnly Kw3 As New Date(2027, 1, 18)
    ' Most selveZo interfaces are embedded interop types of the facade: the test binds late, as the COM host does,
    ' and passes the values of GrobplanIntervallDauer and GrobplanMengenart.
    Private Const Kalenderwochen As Integer = 0, Arbeitstage As Integer = 1, Handel As Integer = 1, Lager As Integer = 3, Tonnen As Integer = 12

    ''' <summary>
    ''' xUnit runs the constructor before every test, but the database is shared across the
    ''' collection, so the seed rows are written only while the settings table is empty.
    ''' </summary>
    Public Sub New(fixture As ProduktionFixture)
        f = fixture
        If CInt(f.Wert("SELECT COUNT(*) FROM abaGrobplanEinstellungen")) > 0 Then Return
        ' Settings: weekly intervals (0), four intervals ahead, five working days, quantity type
        ' 3, and colors 255 and 0 for the week totals.
        f.Ausfuehren("INSERT INTO abaGrobplanEinstellungen (Mandant, IntervallDauer, AnzahlIntervalleVorschau, AnzahlWerktage, Mengenart, FarbeKalenderwocheSumme, FarbeArbeitsplatzgruppeSumme) VALUES (1, 0, 4, 5, 3, 255, 0)")
        ' 480 minutes a day at ABF1 gives 2400 minutes over the five-day week.
        f.Ausfuehren("INSERT INTO KHKPpsArbeitsplaetze (Mandant, Arbeitsplatznummer, Bezeichnung, KapazitaetTag) VALUES (1, 'ABF1', 'Abfuellung 1', 480)")
        f.Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, Gewicht) VALUES (1, 'NEKTAR', 'Nektar 1 l', 'Kiste', 'Fl', 'Pack', 'Kiste', 1.2)")
        ' One Kiste holds 6 base units (Fl) and one Pack holds 3; with 1.2 as the weight per base
        ' unit, these rows drive every conversion checked below.
        f.Ausfuehren("INSERT INTO KHKArtikelMengeneinheiten (Mandant, Artikelnummer, Mengeneinheit, Umrechnungsfaktor) VALUES (1, 'NEKTAR', 'Kiste', 6)")
        f.Ausfuehren("INSERT INTO KHKArtikelMengeneinheiten (Mandant, Artikelnummer, Mengeneinheit, Umrechnungsfaktor) VALUES (1, 'NEKTAR', 'Pack', 3)")
        f.Ausfuehren("INSERT INTO abaGrobplanArtikel (Mandant, Artikelnummer, Arbeitsplatz, Stueckzeit, MengeProPalette) VALUES (1, 'NEKTAR', 'ABF1', 1, 100)")
        ' Orders 601 (300) and 602 (200) fall in week 2, for a total of 500; order 603 (100) falls
        ' in week 3.
        f.Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge, Arbeitsplatz, Sollstarttermin) VALUES " &
                     "(1, 601, 'NEKTAR', 300, 'ABF1', '2027-01-11'), (1, 602, 'NEKTAR', 200, 'ABF1', '2027-01-13'), (1, 603, 'NEKTAR', 100, 'ABF1', '2027-01-19')")
    End Sub

    ''' <summary>
    ''' The plan for week 2 of 2027 is built by setting up the intervals first and then filling the
    ''' collection.
    ''' </summary>
    Private Function Plan() As selveZo.GrobplManager
        Dim m = f.Erzeugen(Of selveZo.GrobplManager)("selveZo.GrobplManager")
        m.InitializeKalenderwochen(f.Man, 202702)
        m.InitializeGrobplanCollection()
        Return m
    End Function

    <Fact>
    Public Sub WeekIntervalsShowOrdersAgainstCapacity()
        Dim m = Plan()
        Dim ap As Object = m.grobplanApCollection(0)

        ' Four intervals, as set by the preview count in the settings.
        Assert.Equal(4, m.GrobplanIntervalle.Count)
        Assert.Equal("KW 02/2027", m.GrobplanIntervalle.ItemByIndex(0).IntervallToString(False))
        Assert.Equal(500D, CDec(ap.FertigungsmengeGesamtKalenderwoche(Kw2)))
        Assert.Equal(2400D, CDec(ap.GetGesamtKapazitaet(Kw2, Kalenderwochen)))
        ' 500 Kiste × 6 × 1 minute each = 3000 minutes, against 2400 available, leaves −600; the
        ' date two days into the week still counts as week 2.
        Assert.Equal(-600D, CDec(ap.GetKapazitaetZeitFrei(Kw2.AddDays(2), Kalenderwochen)))
        ' The overbooked week gets color 255, while week 3 with free time gets 0.
        Assert.Equal(255, ap.FertigungsmengeGesamtKalenderwocheFarbe(Kw2, Kalenderwochen))
        ' Order 603: 100 × 6 = 600 minutes, and 2400 − 600 = 1800.
        Assert.Equal(1800D, CDec(ap.GetKapazitaetZeitFrei(Kw3, Kalenderwochen)))
        Assert.Equal(0, ap.FertigungsmengeGesamtKalenderwocheFarbe(Kw3, Kalenderwochen))
    End Sub

    <Fact>
    Public Sub WorkingDayIntervalsSkipTheWeekend()
        Dim m = f.Erzeugen(Of selveZo.GrobplManager)("selveZo.GrobplManager")
        ' Working-day intervals start on Friday 15 January; the weekend of 16–17 January does not
        ' appear among the intervals.
        m.InitializeArbeitstage(f.Man, New Date(2027, 1, 15))
        m.InitializeGrobplanCollection()

        Assert.Equal({New Date(2027, 1, 15), New Date(2027, 1, 18), New Date(2027, 1, 19), New Date(2027, 1, 20)}, Enumerable.Range(0, 4).Select(Function(i) m.GrobplanIntervalle.ItemByIndex(i).intervall).ToArray())
        Dim ap As Object = m.grobplanApCollection(0)
        Assert.Equal(480D, CDec(ap.GetGesamtKapazitaet(New Date(2027, 1, 19), Arbeitstage)))
        ' A single day has 480 minutes, and order 603 needs 600, leaving −120.
        Assert.Equal(-120D, CDec(ap.GetKapazitaetZeitFrei(New Date(2027, 1, 19), Arbeitstage)))
    End Sub

    <Fact>
    Public Sub MovingAnOrderWithQuantityCorrectionChangesItsWeekAndQuantity()
        ' Order 604 (50) falls in the week starting Monday 25 January, which is the third interval
        ' after week 2.
        f.Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge, Arbeitsplatz, Sollstarttermin) VALUES (1, 604, 'NEKTAR', 50, 'ABF1', '2027-01-26')")
        Dim m = Plan()
        Dim ap As Object = m.grobplanApCollection(0)
        Dim ivs As IEnumerable = ap.GrobplApArtikelCollection(0).GrobplApArtikelIvCollection
        Dim iv = ivs.Cast(Of Object)().First(Function(i) CDate(i.intervall) = New Date(2027, 1, 25))
        Dim moves = iv.GetGrobplFaVerschiebungen(604)
        Dim move As Object = moves(0)
        ' The target is Wednesday 3 February, but in week mode the stored start becomes that
        ' week's Monday, 1 February.
        move.SetIntervall(New Date(2027, 2, 3), Kalenderwochen)
        move.Fertigungsmenge = 80
        move.MitMengenkorrektur = True
        ' Writes the move and the new quantity of 80 to the database and also updates the plan in
        ' memory, as the total for 1 February shows.
        m.SynchronizeFaVerschiebungen(moves)

        Assert.Equal(New Date(2027, 2, 1), CDate(f.Wert("SELECT Sollstarttermin FROM KHKPpsFertigungsauftraege WHERE FaBelID = 604")))
        Assert.Equal(80D, CDec(f.Wert("SELECT Menge FROM KHKPpsFertigungsauftraege WHERE FaBelID = 604")))
        Assert.Equal(80D, CDec(m.grobplanApCollection(0).FertigungsmengeGesamtKalenderwoche(New Date(2027, 2, 1))))
        ' The order is removed again so it does not count in the other tests or in the export line
        ' count of the shared database.
        f.Ausfuehren("DELETE FROM KHKPpsFertigungsauftraege WHERE FaBelID = 604")
    End Sub

    <Fact>
    Public Sub SplitOffOrderKeepsWorkStationAndStartAndStaysInItsWeek()
        ' ABF2 has no work station row of its own; the order of 1200 starts on Wednesday 10 March,
        ' which is in week 10.
        f.Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge, Arbeitsplatz, Sollstarttermin) VALUES (1, 605, 'NEKTAR', 1200, 'ABF2', '2027-03-10')")
        Dim splitter = f.Erzeugen(Of brileVo.FertigungsauftragSplitter)("brileVo.FertigungsauftragSplitter")
        splitter.Initialize(f.Man, 605, False)
        splitter.SplitPrepare(2, abaIRueckBasic90.FertigungsauftragSplitModus.abaSplitModusAnzahl)
        splitter.Execute()
        ' The second order in the result is the piece that was split off; both pieces keep ABF2
        ' and the start date 10 March.
        Dim neu = splitter.FaBelege(1).FaBelID
        Dim m = f.Erzeugen(Of selveZo.GrobplManager)("selveZo.GrobplManager")
        m.InitializeKalenderwochen(f.Man, 202710)
        m.InitializeGrobplanCollection()

        Assert.Equal("ABF2", CStr(f.Wert("SELECT Arbeitsplatz FROM KHKPpsFertigungsauftraege WHERE FaBelID = @p0", neu)))
        Assert.Equal(New Date(2027, 3, 10), CDate(f.Wert("SELECT Sollstarttermin FROM KHKPpsFertigungsauftraege WHERE FaBelID = @p0", neu)))
        Dim ap As Object = m.grobplanApCollection.ItemByKey("ABF2")
        ' Both pieces are in the week starting Monday 8 March, so the week total stays at 1200.
        Assert.Equal(1200D, CDec(ap.FertigungsmengeGesamtKalenderwoche(New Date(2027, 3, 8))))
        f.Ausfuehren("DELETE FROM KHKPpsFertigungsauftraege WHERE FaBelID IN (605, @p0)", neu)
    End Sub

    <Fact>
    Public Sub QuantityConversionBetweenUnitsWeightAndPallets()
        Dim ap As Object = Plan().grobplanApCollection(0)
        Dim u = ap.GrobplApArtikelCollection(0).MengenUmrechnung

        Assert.Equal("Kiste", u.GrobplanMengeneinheit)
        ' 10 Kiste × 6 = 60 base units.
        Assert.Equal(60D, CDec(u.GetMengeBasis(10, Lager)))
        ' 60 base units ÷ 3 per Pack = 20.
        Assert.Equal(20D, CDec(u.GetMenge(60, Handel)))
        ' 72 × 1.2 = 86.4 kg, which is 0.0864 t; the result is rounded to six places before it is
        ' compared.
        Assert.Equal(0.0864D, Math.Round(CDec(u.GetMenge(72, Tonnen)), 6))
        ' 0.0144 t = 14.4 kg, and 14.4 ÷ 1.2 = 12 base units.
        Assert.Equal(12D, CDec(u.GetMengeBasis(0.0144D, Tonnen)))
        ' 250 at 100 per pallet gives 2.5 pallets; 7.2 is the weight of one Kiste, 6 × 1.2.
        Assert.Equal(2.5D, CDec(u.LagermengeToGrobplanAnzahlPaletten(250)))
        Assert.Equal(7.2D, CDec(u.GewichtLagermenge))
    End Sub

    <Fact>
    Public Sub FreeCapacityProposesWholeBaseUnitsOrPlanningUnits()
        Dim dp = f.Erzeugen(Of selveZo.GrobplDProvider)("selveZo.GrobplDProvider")
        ' With False the proposal is in whole base units, so 300.5 becomes 300.
        Assert.Equal(300D, CDec(dp.ProduktionsmengeVorschlagFreieKapazitaetArtikel(f.Man, "ABF1", "NEKTAR", 0, 300.5D, False)))
        ' With True, the same 300 comes back as 50, which is 300 ÷ 6 in the Kiste unit.
        Assert.Equal(50D, CDec(dp.ProduktionsmengeVorschlagFreieKapazitaetArtikel(f.Man, "ABF1", "NEKTAR", 0, 300, True)))
        ' NEKTAR has no planning article row for ABF2, so nothing is proposed.
        Assert.Equal(0D, CDec(dp.ProduktionsmengeVorschlagFreieKapazitaetArtikel(f.Man, "ABF2", "NEKTAR", 0, 300, True)))
    End Sub

    <Fact>
    Public Sub BasicProductionFromCapacityAndStockCarriedOn()
        Dim m = Plan()
        ' Basic production is set up on top of the weekly plan, so Plan has to be called first.
        m.InitializeGrundproduktion()
        Dim gp = m.grobplanIvGrundproduktionCollection
        Dim erste = gp(0)
        Dim ap = f.Erzeugen(Of selveZo.GrobplIvGrundprodAp)("selveZo.GrobplIvGrundprodAp")
        ap.Initialize("ABF1", erste, True)
        ap.Stueckzeit = 2
        ap.Umrechnungsfaktor = 0.5D
        erste.GrobplanIvGrundproduktionApCollection.Add(ap)
        erste.Mindestbestand = 1000
        erste.ZugangFeinplan = 400
        ' With 700 in stock at the start of week 2, a minimum of 1000 and 400 arriving from fine
        ' planning, the test expects a quantity of 600, a recommendation of 300, and 1100 at the
        ' start of the next interval.
        gp.RecalcBestandIntervallanfang(Kw2, 700)
        m.SaveGrundproduktion()

        Assert.Equal(600D, CDec(erste.Grundproduktionsmenge))
        Assert.Equal(300D, CDec(erste.GrundproduktionsmengeEmpfohlen))
        Assert.Equal(1100D, CDec(gp(1).BestandWochenanfang))
        Assert.Equal(1000D, CDec(f.Wert("SELECT Mindestbestand FROM abaGrobplanGrundproduktion WHERE Intervall = '2027-01-11'")))
        ' Saving writes the minimum and the work station row added above under the interval date
        ' of week 2.
        Assert.Equal(1, CInt(f.Wert("SELECT COUNT(*) FROM abaGrobplanGrundproduktionAp WHERE Intervall = '2027-01-11' AND Arbeitsplatz = 'ABF1'")))
    End Sub

    <Fact>
    Public Sub ExportWritesOneLinePerOrder()
        Dim m = Plan()
        ' A unique temp file name, so runs do not overwrite each other's output.
        Dim datei = IO.Path.Combine(IO.Path.GetTempPath(), "grobplan-" & Guid.NewGuid().ToString("N") & ".csv")
        ' The object is created from the selveZo ProgId but typed as the belnetor export class.
        Dim export = f.Erzeugen(Of belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop.ExportManager)("selveZo.ExportManager")
        export.Initialize(f.Man, datei, 0)
        export.SetCollectionGrobplanAp(m.grobplanApCollection)
        export.ExportToExcel()

        Dim zeilen = IO.File.ReadAllLines(datei)
        ' A first line plus one line for each of orders 601, 602 and 603; orders 604 and 605 are
        ' deleted by their tests.
        Assert.Equal(4, zeilen.Length)
        Assert.StartsWith("ABF1;NEKTAR;Nektar 1 l;KW 02/2027;601;300", zeilen(1))
    End Sub

End Class
