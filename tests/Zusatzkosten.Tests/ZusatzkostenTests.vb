Imports Sagede.OfficeLine.Rewe
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports zalreTec
Imports Facade = belnetor.Sage100.Wawi.Zusatzkosten.Interop
Imports OLInt = Sagede.OfficeLine.Interop90
Imports BelegI = Sagede.OfficeLine.Wawi.BelegEngine.Interop90

''' <summary>The jobs of the cost facade (zalreTec) as the host calls them, behind the licence check.</summary>
Public Class ZusatzkostenTests
    Implements IClassFixture(Of ZusatzkostenDatabase)

    Private ReadOnly _db As ZusatzkostenDatabase
    Private ReadOnly _man As OLInt.Mandant

    Public Sub New(db As ZusatzkostenDatabase)
        _db = db
        ' One wrapper per test class instance is passed to every facade call.
        _man = db.OMan
        ' The host asks the licence first; the stand-in holds none, so every job below runs behind a refusal.
        Dim errors As New OLInt.ErrorCollection()
        ' The licence question is expected to fail with exactly one entry in the error collection.
        Assert.False(New Facade.LicenseProvider().LicenseValid(_man, SECURITY_APPS.SECURITY_APP_ZUSATZKOSTEN, True, errors))
        Assert.Equal(1, errors.Count)
    End Sub

    <Fact>
    Public Sub LicencesAreRefusedByTheHost()
        Dim lic As New Facade.LicenseProvider()
        ' The two further licence questions are refused as well.
        Assert.False(lic.HatLizenzZusatzkostenMitPreiskalkulation(_man, True))
        Assert.False(lic.HatLizenzChargenkosten(_man, True))
    End Sub

    <Fact>
    Public Sub DocumentCostIsSplitByValueWithTheRoundingDifferenceOnTheLargestLine()
        ' Lines worth 100, 300 and 200, no weight: total 600, which cGesamtUmlageBasis reports
        ' below.
        Dim beleg = _db.NeuerBeleg({100D, 1D, 0D}, {300D, 3D, 0D}, {200D, 2D, 0D})
        Dim manager As New Facade.ZusatzkostenManager()
        Dim zk = manager.oInitBelegZusatzkosten(_man, New BelegI.AbfBeleg(beleg))
        ' Adding FRACHT at document level fills its creditor from the document's recipient.
        Dim fracht = manager.oAddBelegZusatzkostenItem(_man, New BelegI.AbfBeleg(beleg), "FRACHT", zk)
        Assert.Equal("K70000", fracht.sKreditor)
        fracht.cGesamtBetragEW = 100D
        ' ChangeZusatzkosten is told the total changed, so the split is worked out from it: 100 ×
        ' 100/600 = 16.666 rounds to 16.67, 300 gives 50, and 200 gives 33.333, rounded to 33.33.
        fracht.oKostenCalculator.ChangeZusatzkosten(fracht, ZusatzkostenAenderung.GesamtBetrag)

        Dim split = fracht.oZusatzkostenSplit
        Assert.Equal(3, split.Count)
        Assert.Equal(16.67D, split.cBetrag(beleg.Positionen(0).Handle))
        Assert.Equal(50D, split.cBetrag(beleg.Positionen(1).Handle))
        Assert.Equal(33.33D, split.cBetrag(beleg.Positionen(2).Handle))
        Assert.Equal(100D, split.cSumme)
        Assert.Equal(600D, fracht.cGesamtUmlageBasis)
        ' 16.67 + 50 + 33.33 = 100, so no split difference is left and validation passes.
        Assert.True(manager.bValidateAufteilungsdifferenzen(_man, New BelegI.AbfBeleg(beleg), New OLInt.ErrorCollection()))
        ' The landed unit price of line 2: (300 + 50) / 3.
        Assert.Equal(116.6667D, manager.oBelegCalculator.cEinstandspreis(beleg.Positionen(1).Handle))
    End Sub

    <Fact>
    Public Sub LineCostByQuantityAndPercentageCostFollowTheirChanges()
        Dim beleg = _db.NeuerBeleg({100D, 4D, 0D}, {300D, 2D, 0D})
        Dim manager As New Facade.ZusatzkostenManager()
        Dim zk = manager.oInitBelegZusatzkosten(_man, New BelegI.AbfBeleg(beleg))
        Dim zoll = manager.oAddPosZusatzkostenItem(_man, New BelegI.AbfBelegPosition(beleg.Positionen(0)), "ZOLL", zk)
        zoll.nPreiseinheit = 1
        zoll.cBetrag = 25D
        zoll.oKostenCalculator.ChangeZusatzkosten(zoll, ZusatzkostenAenderung.Betrag)
        ' 25 per 10 pieces on 4 pieces.
        Assert.Equal(10D, zoll.cGesamtBetragEW)
        Assert.Equal(10D, zoll.oZusatzkostenSplit.cBetrag(beleg.Positionen(0).Handle))
        ' A line cost stays on its own line: the second line gets nothing.
        Assert.Equal(0D, zoll.oZusatzkostenSplit.cBetrag(beleg.Positionen(1).Handle))

        Dim prov = manager.oAddBelegZusatzkostenItem(_man, New BelegI.AbfBeleg(beleg), "PROV", zk)
        prov.cProzentsatz = 5D
        prov.oKostenCalculator.ChangeZusatzkosten(prov, ZusatzkostenAenderung.Prozentsatz)
        ' 5 percent of the document value 400 (100 + 300) is 20.
        Assert.Equal(20D, prov.cGesamtBetragEW)

        beleg.Positionen(1).Gesamtpreis = 500D
        ' The stored footprint no longer matches a new one taken from the document, whose second
        ' line is now worth 500.
        Assert.NotEqual(zk.sFootprint, zk.sGetFootprint(_man, New BelegI.AbfBeleg(beleg)))
        Assert.True(manager.bRecalcZusatzkosten(_man, zk, New BelegI.AbfBeleg(beleg)))
        ' After recalculation 5 percent of 600 gives 30.
        Assert.Equal(30D, prov.cGesamtBetragEW)
        ' The line's ZOLL is still there once, not doubled by the recalculation.
        Assert.Equal(1, manager.oGetPositionZusatzkosten(_man, New BelegI.AbfBelegPosition(beleg.Positionen(0))).Count)
    End Sub

    <Fact>
    Public Sub PriceListOfTheCreditorsZoneGivesTheUnitPriceOfTheTierReached()
        ' FRPL uses Preisfindung 2; zone Z1 of K73000 has one list long in force and one starting
        ' far in the future, so only the first applies today, with tiers of 5 from 0 and 4 from
        ' 500.
        _db.Execute("Zusatzkosten", "INSERT INTO abaZkArten (Mandant, Id, Kostenart, Aktiv, MitRueckstellung, Preisfindung, Zuordnungsart, Umlageverfahren) VALUES (1, 0, 'FRPL', 1, 0, 2, 0, 0)")
        _db.Execute("Zusatzkosten", "INSERT INTO abaZkKredZonen (Mandant, Id, Kreditor, Zone) VALUES (1, 901, 'K73000', 'Z1')")
        _db.Execute("Zusatzkosten", "INSERT INTO abaZkKredZonenPreislisten (Mandant, Id, ZonenId, GueltigVon, Preiseinheit) VALUES (1, 901, 901, '2020-01-01', 2), (1, 902, 901, '2099-01-01', 2)")
        _db.Execute("Zusatzkosten", "INSERT INTO abaZkKredZonenPreislistenPos (Mandant, Id, PreislistenId, Kostenart, AbMenge, Einzelpreis) VALUES " &
                    "(1, 901, 901, 'FRPL', 0, 5), (1, 902, 901, 'FRPL', 500, 4), (1, 903, 902, 'FRPL', 0, 9)")
        Dim beleg = _db.NeuerBeleg({100D, 1D, 0D}, {500D, 5D, 0D})
        Dim manager As New Facade.ZusatzkostenManager()
        Dim zk = manager.oInitBelegZusatzkosten(_man, New BelegI.AbfBeleg(beleg))
        Dim fracht = manager.oAddBelegZusatzkostenItem(_man, New BelegI.AbfBeleg(beleg), "FRPL", zk)
        ' K70000 has no zone, so before the creditor changes no price list is found.
        Assert.False(fracht.bMitRahmenvertrag)
        fracht.sKreditor = "K73000"
        Assert.True(manager.bRecalcZusatzkosten(_man, zk, New BelegI.AbfBeleg(beleg)))
        ' Value 600 reaches the tier from 500 of the list valid today: 4 per 100.
        Assert.True(fracht.bMitRahmenvertrag)
        Assert.Equal(4D, fracht.cBetrag)
        Assert.Equal(100, fracht.lPreisquotient)
        ' The quotient 100 goes with the list's Preiseinheit 2; value 600 / 100 × 4 = 24.
        Assert.Equal(24D, fracht.cGesamtBetragEW)
    End Sub

    <Fact>
    Public Sub ValidationFindsSplitDifferencesAndUnknownCreditors()
        ' A single line worth 0.
        Dim beleg = _db.NeuerBeleg({0D, 1D, 0D})
        Dim manager As New Facade.ZusatzkostenManager()
        Dim oBeleg As New BelegI.AbfBeleg(beleg)
        Dim zk = manager.oInitBelegZusatzkosten(_man, oBeleg)
        Dim fracht = manager.oAddBelegZusatzkostenItem(_man, oBeleg, "FRACHT", zk)
        fracht.cGesamtBetragEW = 50D
        fracht.oKostenCalculator.ChangeZusatzkosten(fracht, ZusatzkostenAenderung.GesamtBetrag)
        ' A document without value has no base to split the freight over.
        Dim errors As New OLInt.ErrorCollection()
        ' With no value there is nothing to spread the 50 over, so exactly one error is recorded.
        Assert.False(manager.bValidateAufteilungsdifferenzen(_man, oBeleg, errors))
        Assert.Equal(1, errors.Count)

        ' K70000 passes, an unknown K99999 and an empty creditor fail, and True as third argument
        ' lets the empty creditor pass.
        Assert.True(manager.bValidateKreditoren(_man, oBeleg, False, New OLInt.ErrorCollection()))
        fracht.sKreditor = "K99999"
        Assert.False(manager.bValidateKreditoren(_man, oBeleg, False, New OLInt.ErrorCollection()))
        fracht.sKreditor = ""
        Assert.False(manager.bValidateKreditoren(_man, oBeleg, False, New OLInt.ErrorCollection()))
        Assert.True(manager.bValidateKreditoren(_man, oBeleg, True, New OLInt.ErrorCollection()))
    End Sub

    <Fact>
    Public Sub SaveHookStoresCostsAndAccrualsLoadReadsThemBackDeleteHookRemovesThem()
        Dim beleg = _db.NeuerBeleg({100D, 1D, 0D}, {300D, 3D, 0D})
        Dim oBeleg As New BelegI.AbfBeleg(beleg)
        Dim manager As New Facade.ZusatzkostenManager()
        Dim zk = manager.oInitBelegZusatzkosten(_man, oBeleg)
        Dim fracht = manager.oAddBelegZusatzkostenItem(_man, oBeleg, "FRACHT", zk)
        fracht.cGesamtBetragEW = 40D
        ' 40 by value over 100 and 300 gives 10 and 30; ZOLL on the second line is added without
        ' an amount.
        fracht.oKostenCalculator.ChangeZusatzkosten(fracht, ZusatzkostenAenderung.GesamtBetrag)
        manager.oAddPosZusatzkostenItem(_man, New BelegI.AbfBelegPosition(beleg.Positionen(1)), "ZOLL", zk)

        Dim hooks As New Facade.CommonMethodHelper()
        ' The save hook stores both costs and, as FRACHT carries accrual, an accrual for K70000
        ' that is checked below.
        Assert.True(hooks.ExecuteBelegAfterSave(_man, oBeleg, SaveMode.Neu, True, True, New OLInt.ErrorCollection()))

        Dim geladen As New Facade.ZusatzkostenCollection()
        Dim dp As New Facade.ZusatzkostenDataprovider()
        dp.LoadZusatzkostenBeleg(_man, geladen, oBeleg)
        Assert.Equal(2, geladen.Count)
        ' The stored cost is found by the Uuid it had before saving.
        Dim f = geladen.ItemByKey(fracht.sUuid)
        Assert.Equal(40D, f.cGesamtBetragEW)
        Assert.Equal(30D, f.oZusatzkostenSplit.cBetrag(beleg.Positionen(1).Handle))
        ' The total was entered directly, and that flag survives the round trip.
        Assert.True(f.bIstGesamtBetragManuell)
        Dim positionsKosten As New Facade.ZusatzkostenCollection()
        dp.LoadZusatzkostenPosition(_man, positionsKosten, New BelegI.AbfBelegPosition(beleg.Positionen(1)))
        Assert.Equal("ZOLL", positionsKosten.ItemByIndex(0).sKostenart)

        Dim rueckst As New Facade.ZusatzkostenRueckstellungenDataprovider()
        Assert.True(rueckst.gbKreditorZusatzkostenRueckstellungenExists(_man, "K70000", False))

        ' After the delete hook no costs load for the document and no accrual for K70000 is
        ' reported.
        Assert.True(hooks.ExecuteBelegAfterDelete(_man, oBeleg, True, New OLInt.ErrorCollection()))
        Dim leer As New Facade.ZusatzkostenCollection()
        dp.LoadZusatzkostenBeleg(_man, leer, oBeleg)
        Assert.Equal(0, leer.Count)
        Assert.False(rueckst.gbKreditorZusatzkostenRueckstellungenExists(_man, "K70000", True))
    End Sub

    <Fact>
    Public Sub MasterDataRoundTripAndPriceListCopy()
        Dim dp As New Facade.ZusatzkostenArtItemDataprovider()
        Dim art As New Facade.ZusatzkostenArtItem()
        art.Initialize(1)
        art.sKostenart = "VERP"
        art.sBezeichnung = "Verpackung"
        art.lUmlageverfahren = ZusatzkostenUmlageverfahren.Gewicht
        art.cMindestgewichtVE = 2.5D
        art.sArtikelnummer = "VERP-01"
        ' Round trip of a cost type: saved under VERP, read back, found by its article number,
        ' then deleted, after which LoadKostenartItem returns Nothing.
        dp.SaveKostenartItem(_man, art)
        Dim geladen = dp.LoadKostenartItem(_man, "VERP")
        Assert.Equal("Verpackung", geladen.sBezeichnung)
        Assert.Equal(ZusatzkostenUmlageverfahren.Gewicht, geladen.lUmlageverfahren)
        Assert.Equal(2.5D, geladen.cMindestgewichtVE)
        Assert.Equal("VERP", dp.GetKostenartByArtikelnummer(_man, "VERP-01").sKostenart)
        dp.DeleteKostenartItem(_man, "VERP")
        Assert.Null(dp.LoadKostenartItem(_man, "VERP"))

        Dim listen As New Facade.ZusatzkostenKreditorZonenPreislistenItemDataprovider()
        Dim liste As New Facade.ZusatzkostenKreditorZonenPreislistenItem()
        liste.Initialize(1)
        liste.sBezeichnung = "2027"
        liste.nPreiseinheit = 2
        ' SaveItem gives the list a non-zero lID, which the position below uses as its list.
        listen.SaveItem(_man, liste)
        Assert.NotEqual(0, liste.lID)
        Dim posDp As New Facade.ZusatzkostenKreditorZonenPreislistenPosItemDataprovider()
        Dim pos As New Facade.ZusatzkostenKreditorZonenPreislistenPosItem()
        pos.Initialize(1)
        pos.lPreislistenID = liste.lID
        pos.sKostenart = "FRACHT"
        pos.cEinzelpreis = 12.5D
        posDp.SaveItem(_man, pos)

        ' CopyPreisliste returns the new list's Id; the query below shows its position was copied
        ' too.
        Dim kopieId = listen.CopyPreisliste(_man, liste.lID, "2028")
        Dim kopie = listen.LoadItem(_man, kopieId)
        Assert.Equal("2028", kopie.sBezeichnung)
        Assert.Equal(100, kopie.lPreisquotient)
        ' Read through the company's connection, because the position provider loads by position
        ' Id only.
        Dim cmd = _db.Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Id FROM abaZkKredZonenPreislistenPos WHERE PreislistenId = @Id")
        cmd.AppendInParameter("Id", GetType(Integer), kopieId)
        Dim posKopie = cmd.ExecuteScalar()
        Assert.Equal(12.5D, posDp.LoadItem(_man, CInt(posKopie)).cEinzelpreis)

        Dim bereiche As New Facade.ZusatzkostenBereichItemDataprovider()
        Dim bereich As New Facade.ZusatzkostenBereichItem()
        bereich.Initialize(1)
        bereich.sBereich = "IMPORT"
        bereiche.SaveItem(_man, bereich)
        ' Same round trip for an area: LoadItem gives Nothing after DeleteItem.
        Assert.Equal("IMPORT", bereiche.LoadItem(_man, bereich.lID).sBereich)
        bereiche.DeleteItem(_man, bereich.lID)
        Assert.Null(bereiche.LoadItem(_man, bereich.lID))

        _db.Execute("Zusatzkosten", "INSERT INTO KHKVersandarten (Mandant, Versandart, Versender) VALUES (1, 'SPED', 'K72000')")
        ' The shipping method SPED maps to its sender account K72000.
        Assert.Equal("K72000", New Facade.ZusatzkostenDivDataprovider().LookupVersandartVersender(_man, "SPED"))
    End Sub

    <Fact>
    Public Sub PostcodeRangeSetByAComClientIsSavedWithItsUpperBound()
        ' Late bound, as a COM client sets it.
        Dim plz As Object = New Facade.ZusatzkostenKreditorZonenPlzItem()
        ' Setting members on an Object needs Option Strict Off and goes through late binding; the
        ' upper bound must come back as set.
        plz.Initialize(1)
        plz.lZonenID = 3
        plz.sLand = "D"
        plz.sPlzVon = "70000"
        plz.sPlzBis = "79999"
        Dim dp As New Facade.ZusatzkostenKreditorZonenPlzItemDataprovider()
        dp.SaveItem(_man, plz)
        Assert.Equal("79999", dp.LoadItem(_man, plz.lID).sPlzBis)
    End Sub

    <Fact>
    Public Sub CostChargedFromAnInvoiceToAGoodsReceiptIsReadBackAndLocksAreExclusive()
        Dim rechnung = _db.NeuerBeleg({80D, 1D, 0D})
        ' An invoice of 80 and a goods receipt with two lines of 100, both purchase documents of
        ' K70000.
        Dim wareneingang = _db.NeuerBeleg({100D, 1D, 0D}, {100D, 1D, 0D})
        Dim helper As New Facade.BelegReferenzenHelper()
        Dim quelle As New Facade.ZusatzkostenReferenz()
        ' quelle describes the invoice as the source of the cost charged on.
        helper.FillZusatzkostenReferenz(_man, quelle, New BelegI.AbfBeleg(rechnung))

        Dim msg As String = ""
        Assert.True(helper.LockBeleg(_man, wareneingang.Handle, OLAbfITool90.AbfErfassungsart.olEinkauf, msg))
        Dim anderer As New Facade.BelegReferenzenHelper()
        ' Locks are exclusive between helpers: a second helper cannot lock the same receipt and
        ' gets a message.
        Assert.False(anderer.LockBeleg(_man, wareneingang.Handle, OLAbfITool90.AbfErfassungsart.olEinkauf, msg))
        Assert.NotEqual("", msg)

        ' Charges 80 of ZOLL from the invoice to the receipt, which the helper then holds loaded.
        Assert.True(helper.AddZusatzkostenToBeleg(_man, quelle, wareneingang.Handle, OLAbfITool90.AbfErfassungsart.olEinkauf, "ZOLL", 0, 80D))
        Assert.True(helper.ReferenzBelegLoaded(wareneingang.Handle, OLAbfITool90.AbfErfassungsart.olEinkauf))
        helper.ReleaseBelegLocks()
        ' Once the first helper's locks are released, the other helper gets the lock.
        Assert.True(anderer.LockBeleg(_man, wareneingang.Handle, OLAbfITool90.AbfErfassungsart.olEinkauf, msg))
        anderer.ReleaseBelegLocks()

        helper.ReadZusatzkostenReferenzErfassungByBeleg(_man, New BelegI.AbfBeleg(rechnung))
        Dim erfassung = helper.ZkReferenzErfassungCollection
        Assert.Equal(1, erfassung.Count)
        Dim ziel = DirectCast(erfassung.Item(0), Facade.ZusatzkostenReferenzErfassungItem)
        Assert.Equal(wareneingang.Handle, ziel.lReferenzBelId)
        ' The key joins EK, the receipt handle and 0.
        Assert.Equal("EK|" & wareneingang.Handle & "|0", ziel.GetReferenzKey(ziel))
        Assert.Equal(80D, ziel.oZusatzkosten.Item(0).cGesamtBetrag)
        ' Filtering by the same source finds that one entry.
        Assert.Equal(1, helper.GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelle(erfassung, quelle).Count)

        Dim manager As New Facade.ZusatzkostenManager()
        ' The receipt read fresh carries the cost charged to it from the invoice.
        Dim referenzen = manager.oGetBelegReferenzZusatzkostenLoad(_man, New BelegI.AbfBeleg(wareneingang))
        Assert.Equal(1, referenzen.Count)
        ' The document loaded from its tables carries quantities: the duty (by quantity) splits 1:1.
        Assert.Equal(40D, referenzen.ItemByIndex(0).oZusatzkostenSplit.cBetrag(wareneingang.Positionen(0).Handle))
    End Sub

    <Fact>
    Public Sub ReleaseBookingClosesTheAccrualAndMayNotExceedWhatIsOpen()
        Dim beleg = _db.NeuerBeleg({100D, 1D, 0D})
        Dim oBeleg As New BelegI.AbfBeleg(beleg)
        Dim manager As New Facade.ZusatzkostenManager()
        Dim zk = manager.oInitBelegZusatzkosten(_man, oBeleg)
        Dim fracht = manager.oAddBelegZusatzkostenItem(_man, oBeleg, "FRACHT", zk)
        fracht.sKreditor = "K71000"
        fracht.cGesamtBetragEW = 60D
        fracht.oKostenCalculator.ChangeZusatzkosten(fracht, ZusatzkostenAenderung.GesamtBetrag)
        ' FRACHT of 60 for K71000 is saved with accrual, leaving an open accrual of 60.
        Assert.True(New Facade.CommonMethodHelper().ExecuteBelegAfterSave(_man, oBeleg, SaveMode.Neu, False, False, New OLInt.ErrorCollection()))

        Dim buchung As New Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung(_db.Mandant) With {.Konto = "K71000", .BetragEw = 60D}
        Dim erfassung As New Facade.ZusatzkostenBuchungsErfassung()
        ' Capture 4711 between 1790, FRACHT's Gegenkonto, and K71000 for the same 60 as the
        ' booking.
        erfassung.Initialize(4711, New OLInt.Konto(New Konto("1790")), New OLInt.Konto(New Konto("K71000")), 60D, Date.Today, "Frachtrechnung")
        Dim bm As New Facade.BuchungsManager()
        bm.Initialize(_man, New Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung(buchung), erfassung)
        bm.CreateBuchungsErfassungsId()
        ' Called in this order: a capture id first, then the creditor's open accruals are read.
        bm.ReadKreditorRueckstellungenBuchung(False)
        Dim offen = bm.ToZusatzkostenRueckstellungenCollection()
        Assert.Equal(1, offen.Count)
        Dim rueckstellung = offen.Item(0)
        Assert.Equal(60D, rueckstellung.cBetragOffen)

        ' Releasing more than is open is refused.
        Dim zuViel = bm.oCreateAufloesungsBuchung(rueckstellung.lID, 70D, Date.Today)
        Assert.False(bm.bValidateAufloesungsbuchungenToBuchungserfassung())
        ' The refused release is removed, so the check below sees only the valid 60.
        bm.RemoveRueckstellungsBuchungsItem(zuViel)

        bm.oCreateAufloesungsBuchung(rueckstellung.lID, 60D, Date.Today)
        ' A fresh collection drops the errors of the refused attempt before the check is repeated.
        bm.oErrors = New OLInt.ErrorCollection()
        Assert.True(bm.bValidateAufloesungsbuchungenToBuchungserfassung())
        ' The release is booked on 1790.
        Assert.Equal("1790", DirectCast(bm.oAufloesungen.Item(1).Buchung, Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung).GetRealObject().Konto)
        ' Saved under capture 4711, the id read back below.
        bm.SaveAufloesungsbuchungenToBuchungserfassung(4711)

        Dim item = New Facade.ZusatzkostenRueckstellungenDataprovider().LoadItem(_man, rueckstellung.lID, False)
        Assert.Equal(0D, item.cBetragOffen)
        Assert.True(item.bAusgebucht)
        ' Fully released: nothing open, marked as booked out, and no open accrual left for K71000.
        Assert.False(New Facade.ZusatzkostenRueckstellungenDataprovider().gbKreditorZusatzkostenRueckstellungenExists(_man, "K71000", False))

        Dim wieder As New Facade.BuchungsManager()
        wieder.Initialize(_man, New Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung(buchung), erfassung)
        ' A new manager reads the saved release back by capture 4711.
        wieder.ReadAufloesungsbuchungenFromBuchungserfassung(4711)
        Assert.Equal(1, wieder.ToZusatzkostenRueckstellungsBuchungenCollection().Count)
        ' An accrual already released keeps its document from being cancelled.
        Assert.False(New Facade.CommonMethodHelper().ExecuteBelegBeforeCancel(_man, oBeleg, New OLInt.ErrorCollection()))
    End Sub

End Class
