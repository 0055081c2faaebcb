Imports C = belnetor.Sage100.Wawi.Chargenkosten.Interop
Imports OLInt = Sagede.OfficeLine.Interop90

''' <summary>The jobs of the batch costing facade (abaIChargenKostenA90) as the host calls them.</summary>
<Collection("Datenbank")>
Public Class ChargenkostenTests

    ''' <summary>
    ''' These are the RueckmeldungTyp values that Rueckmeldung writes: 1 reports finished goods into
    ''' a batch, and 2 takes material from a batch.
    ''' </summary>
    Private Const Fertigmeldung As Integer = 1
    Private Const Materialentnahme As Integer = 2

    ''' <summary>
    ''' Each test uses its own order and message numbers (101, 201, 301, 401 and up), so rows from
    ''' different tests do not share keys.
    ''' </summary>
    Private ReadOnly _db As TestDatabase
    Private ReadOnly _man As OLInt.Mandant

    Public Sub New(db As TestDatabase)
        _db = db
        _man = db.OMan
    End Sub

    ''' <summary>
    ''' Inserts a production order of quantity 1 with AuspraegungID 0 and status 1 unless another
    ''' status is given; the last test passes 0 for the order it expects to be left out.
    ''' </summary>
    Private Sub Auftrag(faBelId As Integer, artikel As String, Optional status As Integer = 1)
        _db.Execute("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge, Status) VALUES (1, @p0, @p1, 0, 1, @p2)", faBelId, artikel, status)
    End Sub

    ''' <summary>
    ''' Work center and hours are given only with the finished goods report in the first test, where
    ''' they produce the work center costs.
    ''' </summary>
    Private Sub Rueckmeldung(id As Integer, typ As Integer, faBelId As Integer, artikel As String, menge As Decimal, charge As String, Optional arbeitsplatz As String = Nothing, Optional stunden As Decimal = 0D)
        _db.Execute("INSERT INTO KHKPpsRueckmeldungen (Mandant, RueckmeldungID, RueckmeldungTyp, FaBelID, Artikelnummer, Menge, Charge, Arbeitsplatz, Stunden) VALUES (1, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
            id, typ, faBelId, artikel, menge, charge, arbeitsplatz, stunden)
    End Sub

    ''' <summary>
    ''' Calculates one order and returns the first entry of AuftrageKosten.
    ''' </summary>
    Private Function Kalkulation(faBelId As Integer) As abaIChargenKostenA90.IRMKosten
        Dim fa As New C.IFaKostenmanager()
        fa.Initialize(_man)
        fa.CalculateAuftrag(faBelId)
        Return fa.AuftrageKosten.Item(0)
    End Function

    Private Function Manager() As C.IChargenKostenMgr
        Dim mgr As New C.IChargenKostenMgr()
        mgr.Initialize(_man)
        Return mgr
    End Function

    <Fact>
    Public Sub ProductionOrderWithTwoMaterialBatchesGivesItsCostAndItsBatchKeepsIt()
        ' Work center AP1 costs 30 per hour for the place and 20 per hour for labour.
        _db.Execute("INSERT INTO KHKPpsArbeitsplaetze (Mandant, Arbeitsplatznummer, Kostensatz, Lohnkostensatz) VALUES (1, 'AP1', 30, 20)")
        _db.Execute("INSERT INTO abaChargenKosten (Mandant, Artikelnummer, Charge, Preis) VALUES (1, 'M1', 'M-A', 2), (1, 'M1', 'M-B', 3.5)")
        Auftrag(101, "P1")
        Rueckmeldung(1001, Materialentnahme, 101, "M1", 4D, "M-A")
        Rueckmeldung(1002, Materialentnahme, 101, "M1", 6D, "M-B")
        Rueckmeldung(1003, Fertigmeldung, 101, "P1", 10D, "P-1", "AP1", 2D)

        Dim fa As New C.IFaKostenmanager()
        fa.Initialize(_man)
        fa.CalculateAuftrag(101)
        Dim k = fa.AuftrageKosten.Item(0)
        Assert.Equal("P1", k.Artikelnummer)
        Assert.Equal("P-1", k.Charge)
        Assert.Equal(10D, k.Menge)
        ' Material is 4 × 2 + 6 × 3.5 = 29, and two hours at AP1 give 60 and 40. The total of 129
        ' over 10 units gives 12.9 per unit.
        Assert.Equal(29D, k.KostenMaterial)
        Assert.Equal(60D, k.KostenArbeitsplatzArbeitsplatz)
        Assert.Equal(40D, k.KostenArbeitsplatzLohn)
        Assert.Equal(129D, k.KostenGesamt)
        Assert.Equal(12.9D, k.ChargeEKPreis)
        ' Stores the batch price, which the manager reads back below.
        fa.SaveClaculations()

        Dim mgr = Manager()
        Assert.Equal(12.9D, mgr.GetKosten("P1", 0, "P-1").Preis)
        Assert.True(CBool(mgr.IstChargeProduced(_man, "P1", 0, "P-1")))
        ' M-A only appears as taken material, so it is not a produced batch.
        Assert.False(CBool(mgr.IstChargeProduced(_man, "M1", 0, "M-A")))
    End Sub

    <Fact>
    Public Sub MaterialFromAProducedBatchCostsItsOrdersCostAndUnknownBatchesTheHostsPurchasePrice()
        ' M2 has a purchase price of 10 less a 10 % discount, 9 per unit, and its batch M2-X has
        ' no stored cost.
        _db.Execute("INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, Einzelpreis, Rabattsatz) VALUES (1, 'EK', 'M2', 10, 10)")
        Auftrag(201, "H1")
        Rueckmeldung(2001, Materialentnahme, 201, "M2", 5D, "M2-X")
        Rueckmeldung(2002, Fertigmeldung, 201, "H1", 5D, "H-1")
        Auftrag(202, "P2")
        Rueckmeldung(2003, Materialentnahme, 202, "H1", 2D, "H-1")
        Rueckmeldung(2004, Fertigmeldung, 202, "P2", 2D, "P-2")

        Dim k = Kalkulation(202)
        ' Order 201 takes 5 × 9 = 45 and yields 5 units of H-1 at 9 each. Order 202 takes 2 of
        ' them, 18, for 2 units, again 9 each.
        Assert.Equal(18D, k.KostenMaterial)
        Assert.Equal(9D, k.ChargeEKPreis)
        ' Order 201, which produced H-1, shows up as the one sub-order.
        Assert.Equal(1, k.SubAuftrage.Count)
        Assert.Equal(201, k.SubAuftrage.Item(0).BelId)
        Assert.Equal(45D, k.SubAuftrage.Item(0).KostenMaterial)
    End Sub

    <Fact>
    Public Sub AManualBatchCostReplacesTheComputedOneUntilReset()
        _db.Execute("INSERT INTO abaChargenKosten (Mandant, Artikelnummer, Charge, Preis) VALUES (1, 'M3', 'M3-X', 4)")
        Auftrag(301, "P3")
        Rueckmeldung(3001, Materialentnahme, 301, "M3", 2D, "M3-X")
        Rueckmeldung(3002, Fertigmeldung, 301, "P3", 1D, "P-3")

        Dim mgr = Manager()
        Dim item = mgr.GetKosten("M3", 0, "M3-X")
        ' The manual price 5 overrides the stored price 4 for M3-X.
        item.KostenManuell = 5D
        mgr.SetChargeKostenManuell(item)
        Assert.True(mgr.GetKosten("M3", 0, "M3-X").IstKostenManuell)
        ' 2 units at the manual 5 give 10.
        Assert.Equal(10D, Kalkulation(301).KostenMaterial)

        mgr.ResetChargeKostenManuell(mgr.GetKosten("M3", 0, "M3-X"))
        Assert.False(mgr.GetKosten("M3", 0, "M3-X").IstKostenManuell)
        ' After the reset the stored 4 applies again: 2 × 4 = 8.
        Assert.Equal(8D, Kalkulation(301).KostenMaterial)
        Assert.Equal(0, mgr.oErrors.Count)
    End Sub

    <Fact>
    Public Sub RecalcByOptionsCostsPurchaseBatchesAndFinishedOrdersInRangeUnfinishedOnlyOnRequest()
        _db.Execute("INSERT INTO abaChargenKosten (Mandant, Artikelnummer, Charge, Preis) VALUES (1, 'M4', 'M4-A', 7)")
        Auftrag(401, "R1")
        Rueckmeldung(4001, Materialentnahme, 401, "M4", 1D, "M4-A")
        Rueckmeldung(4002, Fertigmeldung, 401, "R1", 1D, "R-1")
        ' With status 0, order 402 is left out until NichtBeendeteFertigungsauftraege is set.
        Auftrag(402, "R2", 0)
        Rueckmeldung(4003, Materialentnahme, 402, "M4", 2D, "M4-A")
        Rueckmeldung(4004, Fertigmeldung, 402, "R2", 1D, "R-2")
        ' Order 499 lies outside the range 401 to 402.
        Auftrag(499, "R9")
        Rueckmeldung(4005, Fertigmeldung, 499, "R9", 1D, "R-9")
        ' Two EWE receipts, numbers 77 and 78; only 77 falls in the range 77 to 77.
        _db.Execute("INSERT INTO KHKEKBelege (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (1, 501, 2026, 'EWE', 77, '2026-12-02', 'L1'), (1, 502, 2026, 'EWE', 78, '2026-12-03', 'L1')")
        _db.Execute("INSERT INTO KHKEKBelegePositionen (Mandant, BelPosID, BelID, Position, Artikelnummer, AuspraegungID, Menge, MengeBasis, Mengeneinheit, Charge, Einzelpreis) VALUES " &
                    "(1, 5011, 501, 1, 'M5', 0, 3, 3, 'Stk', 'M5-A', 2.5), (1, 5021, 502, 1, 'M5', 0, 1, 1, 'Stk', 'M5-B', 9)")

        Dim mgr = Manager()
        Dim opts As New C.RecalcOptions With {.RecalcChargenkostenPps = True, .FertigungsauftragVon = 401, .FertigungsauftragBis = 402,
                                              .RecalcChargenkostenEinkauf = True, .BelegartKennzeichen = "EWE", .BelegnummerVon = 77, .BelegnummerBis = 77}
        ' Two batches are costed: R1's batch and M5-A from receipt 77.
        Assert.Equal(2, mgr.RecalcKostenPps(_man, opts))
        Assert.Equal(7D, mgr.GetKosten("R1", 0, "R-1").Preis)
        ' M5-A costs 3 units at 2.5 = 7.5.
        Assert.Equal(7.5D, mgr.GetKosten("M5", 0, "M5-A").KostenGesamt)
        ' Counts the stored cost rows for a batch through the host's connection.
        Dim gespeichert = Function(charge As String)
                              Dim cmd = _db.Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT COUNT(*) FROM abaChargenKosten WHERE Charge = @Charge")
                              cmd.AppendInParameter("Charge", GetType(String), charge)
                              Return CInt(cmd.ExecuteScalar())
                          End Function
        Assert.Equal(0, gespeichert("R-2"))
        Assert.Equal(0, gespeichert("R-9"))
        Assert.Equal(0, gespeichert("M5-B"))

        opts.NichtBeendeteFertigungsauftraege = True
        ' R-2 now counts as well: 2 units of M4-A at 7 for 1 unit give 14.
        Assert.Equal(3, mgr.RecalcKostenPps(_man, opts))
        Assert.Equal(1, gespeichert("R-2"))
        Assert.Equal(14D, mgr.GetKosten("R2", 0, "R-2").Preis)
    End Sub

End Class
