''' <summary>028: splitting a production order and the complete finish report, through the brileVo facade.</summary>
<Collection("Produktion")>
Public Class PpsTests

    ''' <summary>
    ''' The fixture shared by the "Produktion" collection; its database keeps rows from every test.
    ''' </summary>
    Private ReadOnly f As ProduktionFixture

    Public Sub New(fixture As ProduktionFixture)
        f = fixture
        ' The guard lets the per-test constructor run again without inserting the SAFT article a
        ' second time.
        f.Ausfuehren("IF NOT EXISTS (SELECT 1 FROM KHKArtikel WHERE Mandant = 1 AND Artikelnummer = 'SAFT') INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'SAFT', 'Apfelsaft', 'Fl')")
    End Sub

    <Fact>
    Public Sub SplitIntoThreeOrdersMovesQuantityAndMaterial()
        f.Fertigungsauftrag(101, "SAFT", 100, "APFEL", 50)
        Dim splitter = f.Erzeugen(Of brileVo.FertigungsauftragSplitter)("brileVo.FertigungsauftragSplitter")
        splitter.Initialize(f.Man, 101, False)
        splitter.SplitPrepare(3, abaIRueckBasic90.FertigungsauftragSplitModus.abaSplitModusAnzahl)
        splitter.Execute()

        Assert.Equal(0, splitter.Errors.Count)
        Dim belege = splitter.FaBelege
        Assert.Equal(3, belege.Count)
        ' Splitting 100 into 3 gives 33 each, and the leftover unit goes to the first order, which
        ' is the original: 34, 33, 33.
        Assert.Equal({34D, 33D, 33D}, Enumerable.Range(0, 3).Select(Function(i) belege(i).Menge).ToArray())
        Dim neu = belege(1).FaBelID
        Assert.Equal(34D, CDec(f.Wert("SELECT Menge FROM KHKPpsFertigungsauftraege WHERE FaBelID = 101")))
        ' The material is split in the same ratio: 50 × 33/100 = 16.5 for a new order, and 50 ×
        ' 34/100 = 17 left on order 101.
        Assert.Equal(16.5D, CDec(f.Wert("SELECT Menge FROM KHKPpsFaPositionen WHERE FaBelID = @p0", neu)))
        Assert.Equal(17D, CDec(f.Wert("SELECT Menge FROM KHKPpsFaPositionen WHERE FaBelID = 101")))
    End Sub

    <Fact>
    Public Sub SplitByQuantityKeepsRestWithOriginal()
        f.Fertigungsauftrag(102, "SAFT", 25, "APFEL", 10)
        Dim splitter = f.Erzeugen(Of brileVo.FertigungsauftragSplitter)("brileVo.FertigungsauftragSplitter")
        splitter.Initialize(f.Man, 102, False)
        splitter.SplitPrepare(10, abaIRueckBasic90.FertigungsauftragSplitModus.abaSplitModusMenge)
        splitter.Execute()

        ' Pieces of 10 from 25 leave the remainder of 5 with the original, which comes first.
        Assert.Equal({5D, 10D, 10D}, Enumerable.Range(0, splitter.FaBelege.Count).Select(Function(i) splitter.FaBelege(i).Menge).ToArray())
    End Sub

    <Fact>
    Public Sub SplitRefusedWhenNothingStaysWithOriginal()
        f.Fertigungsauftrag(103, "SAFT", 20, "APFEL", 10)
        Dim splitter = f.Erzeugen(Of brileVo.FertigungsauftragSplitter)("brileVo.FertigungsauftragSplitter")
        splitter.Initialize(f.Man, 103, False)
        ' 12 + 8 uses up all 20, leaving nothing for the original, so Execute reports one error
        ' and changes nothing.
        splitter.AddNewFa(12)
        splitter.AddNewFa(8)
        splitter.Execute()

        Assert.Equal(1, splitter.Errors.Count)
        Assert.Equal(1, splitter.FaBelege.Count)
        Assert.Equal(20D, CDec(f.Wert("SELECT Menge FROM KHKPpsFertigungsauftraege WHERE FaBelID = 103")))
    End Sub

    <Fact>
    Public Sub TotalCompletionWithFinishFlagReportsQuantityFinishesOrderAndRefusesASecondReport()
        f.Fertigungsauftrag(201, "SAFT", 40, "APFEL", 20)
        Dim manager = f.Erzeugen(Of brileVo.FaBelegManager)("brileVo.FaBelegManager")
        ' Only 20 of the 40 are reported, yet the order is expected to end with status 1.
        Dim fm = manager.PrepareGesamtRueckmeldung(f.Man, 201, 20, False, True)
        fm.Execute()
        ' A second completion for the same order, from a new manager, is expected to be refused
        ' with one error.
        Dim zweite = f.Erzeugen(Of brileVo.FaBelegManager)("brileVo.FaBelegManager").PrepareGesamtRueckmeldung(f.Man, 201, 20, False, True)
        zweite.Execute()

        Assert.Equal(1, fm.lAnzahlRueckmeldungen)
        Assert.Equal(0, fm.oErrors.Count)
        Assert.Equal(1, zweite.oErrors.Count)
        Assert.Equal(20D, CDec(f.Wert("SELECT SUM(Menge) FROM KHKPpsRueckmeldungen WHERE FaBelID = 201 AND RueckmeldungTyp = 1")))
        Assert.Equal(20D, CDec(f.Wert("SELECT Istmenge FROM KHKPpsFertigungsauftraege WHERE FaBelID = 201")))
        Assert.Equal(1, CInt(f.Wert("SELECT Status FROM KHKPpsFertigungsauftraege WHERE FaBelID = 201")))
    End Sub

    <Fact>
    Public Sub RetrogradeCompletionIssuesOpenMaterialAndFinishesOrder()
        f.Fertigungsauftrag(301, "SAFT", 30, "BIRNE", 15)
        ' Bin 7 is the bin of the fixture's material line; 100 in stock covers the 15 needed.
        f.Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, PlatzID, Bestand) VALUES (1, 'BIRNE', 7, 100)")
        Dim retro = f.Erzeugen(Of brileVo.GesamtFmRetrograd)("brileVo.GesamtFmRetrograd")
        retro.Initialize(f.Man)
        ' The full 30 is reported as type 1 and the 15 BIRNE as type 2, and one history booking is
        ' written.
        retro.ProcessGesamtFM(301, False, True)

        Assert.Equal(0, retro.Errors.Count)
        Assert.Equal(30D, CDec(f.Wert("SELECT SUM(Menge) FROM KHKPpsRueckmeldungen WHERE FaBelID = 301 AND RueckmeldungTyp = 1")))
        Assert.Equal(15D, CDec(f.Wert("SELECT SUM(Menge) FROM KHKPpsRueckmeldungen WHERE FaBelID = 301 AND RueckmeldungTyp = 2 AND Artikelnummer = 'BIRNE'")))
        Assert.Equal(1, CInt(f.Wert("SELECT Status FROM KHKPpsFertigungsauftraege WHERE FaBelID = 301")))
        Assert.Equal(1, CInt(f.Wert("SELECT COUNT(*) FROM abaLagerbestaendeHistorieBuchungen WHERE FaBelID = 301")))
    End Sub

    <Fact>
    Public Sub RetrogradeCompletionRefusedWhenStockShort()
        f.Fertigungsauftrag(302, "SAFT", 30, "QUITTE", 15)
        ' Only 5 in stock against 15 needed: nothing at all is written and the status stays 0.
        f.Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, PlatzID, Bestand) VALUES (1, 'QUITTE', 7, 5)")
        Dim retro = f.Erzeugen(Of brileVo.GesamtFmRetrograd)("brileVo.GesamtFmRetrograd")
        retro.Initialize(f.Man)
        retro.ProcessGesamtFM(302, False, True)

        Assert.Equal(1, retro.Errors.Count)
        Assert.Equal(0, CInt(f.Wert("SELECT COUNT(*) FROM KHKPpsRueckmeldungen WHERE FaBelID = 302")))
        Assert.Equal(0, CInt(f.Wert("SELECT Status FROM KHKPpsFertigungsauftraege WHERE FaBelID = 302")))
    End Sub

    <Fact>
    Public Sub StockCountProposesConsumptionOntoOrdersAndBooksIt()
        f.Fertigungsauftrag(701, "SAFT", 100, "ZUCKER", 30)
        f.Fertigungsauftrag(702, "SAFT", 100, "ZUCKER", 10)
        f.Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'ZUCKER', 'Zucker', 'kg')")
        f.Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, PlatzID, Bestand) VALUES (1, 'ZUCKER', 7, 100)")
        Dim basic = f.Erzeugen(Of brileVo.BasicFunctions)("brileVo.BasicFunctions")
        ' Takes a snapshot of the current stock, so that a new count can be compared against it.
        basic.SaveLagerbestaendeHistorisch(f.Man)
        Dim historie = CInt(f.Wert("SELECT HistorieID FROM abaLagerbestaendeHistorie WHERE Artikelnummer = 'ZUCKER'"))

        Dim art = f.Erzeugen(Of brileVo.ArtikelRueckmeldung)("brileVo.ArtikelRueckmeldung")
        art.Initialize(f.Man, "ZUCKER", 0, historie)
        art.BestandNeu = 80
        ' The count drops from 100 to 80, a consumption of 20, which is shared by material
        ' quantity 30:10 as 20 × 30/40 = 15 and 20 × 10/40 = 5.
        art.ProposeFertigungsauftraege(Date.Today.AddDays(-7), Date.Today, False, True)
        Assert.Equal({15D, 5D}, Enumerable.Range(0, 2).Select(Function(i) art.Fertigungsauftraege(i).MengeRM).ToArray())

        Dim liste = f.Erzeugen(Of brileVo.ArtikelRueckmeldungCol)("brileVo.ArtikelRueckmeldungCol")
        liste.Add(art)
        Dim lager = f.Erzeugen(Of brileVo.LagerAktualisierenManager)("brileVo.LagerAktualisierenManager")
        lager.Initialize(f.Man, "", Date.Now)
        ' Books the proposed consumption onto both orders and writes a new history row with stock
        ' 80, with an ID different from the snapshot's.
        lager.Execute(liste)

        Assert.Equal(15D, CDec(f.Wert("SELECT SUM(Menge) FROM KHKPpsRueckmeldungen WHERE FaBelID = 701 AND RueckmeldungTyp = 2")))
        Assert.Equal(5D, CDec(f.Wert("SELECT Istmenge FROM KHKPpsFaPositionen WHERE FaBelID = 702")))
        Assert.Equal(80D, CDec(f.Wert("SELECT Bestand FROM abaLagerbestaendeHistorie WHERE Artikelnummer = 'ZUCKER' AND HistorieID <> @p0", historie)))
    End Sub

End Class
