Imports Sagede.Core.Tools
Imports JobInterop = belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.Interop

''' <summary>Label jobs, label configuration and per-pallet production feedback (facade belviMex).</summary>
<Collection("Paletten")>
Public Class EtikettenTests

    ''' <summary>
    ''' The collection fixture is shared with every class in the Paletten collection, so rows
    ''' written by one test remain visible to the others.
    ''' </summary>
    Private ReadOnly _f As PalettenFixture

    Public Sub New(f As PalettenFixture)
        _f = f
    End Sub

    Private Function NeuerJob() As JobInterop.EtikettenJob
        Dim job = _f.Erzeugen(Of JobInterop.EtikettenJob)("belviMex.EtikettenJob")
        job.Initialize(_f.Man, True)
        ' Sets the job up for article A-100 without variant, whose label configuration the fixture
        ' seeds.
        Assert.True(job.bInitJobForAdmin("A-100", 0, belviMex.PAL_ETI_ASSIST_MODES.PAL_ETI_ASSIST_MODE_ARTIKEL))
        Return job
    End Function

    <Fact>
    Public Sub Etikettenjob_erzeugt_nach_Freigabe_Paletten()
        Dim job = NeuerJob()
        Dim erzeugt As New List(Of String)
        ' PaletteCreated fires once per created pallet with its NVE, in creation order, as the
        ' comparison after the two calls checks.
        AddHandler job.PaletteCreated, Sub(nve, j) erzeugt.Add(nve)
        ' packing scheme of the label configuration: 4 layers x 10 cartons x 12 bottles
        Assert.Equal(480D, job.cMengeBasis)
        ' Before Freigeben the job refuses to create pallets, and after Beenden it refuses again.
        Assert.False(job.CreatePalette(False, False))
        Assert.True(job.Freigeben(False, False))
        Dim nve1 = "", nve2 = "", jahr As Short
        Assert.True(job.CreatePalette(False, False, nve1, jahr))
        Assert.True(job.CreatePalette(False, False, nve2, jahr))
        Assert.Equal({nve1, nve2}, erzeugt.ToArray())
        Assert.NotEqual(nve1, nve2)
        ' The counts are filtered by job id and NVE because the database is shared with the
        ' collection's other tests. Each pallet gets a print row with the report name from the
        ' configuration.
        Assert.Equal(2, ConversionHelper.ToInt32(_f.Wert("SELECT COUNT(*) FROM abaPaletten WHERE Mandant = 1 AND PalettenEtikettenJob = @p0 AND Ladungstraeger = 'EUR'", job.lJobID)))
        Assert.Equal(2, ConversionHelper.ToInt32(_f.Wert("SELECT COUNT(*) FROM abaPalettenDruck WHERE Mandant = 1 AND Bericht = 'Palette.rpt' AND Versandeinheit IN (@p0, @p1)", nve1, nve2)))
        job.Beenden()
        Assert.False(job.CreatePalette(False, False))
    End Sub

    <Fact>
    Public Sub Etikettenkonfiguration_des_Kunden_liegt_ueber_der_des_Artikels()
        Dim daten = _f.Erzeugen(Of belviMex.EtikettenConfigData)("belviMex.EtikettenConfigData")
        ' With an empty account the article's own configuration from the fixture is returned.
        Dim artikel = daten.goGetConfig(_f.Man, "A-100", 0, "", False)
        Assert.Equal("Palette.rpt", artikel.PalettenetikettName)
        Assert.Equal(CShort(4), artikel.Lagen)
        Assert.Equal("EUR", artikel.oLadungstraeger.sKennzeichen)
        Dim kunde = daten.goGetConfig(_f.Man, "A-100", 0, "", False)
        kunde.Kto = "D10000"
        kunde.PalettenetikettName = "PaletteKunde.rpt"
        ' Saving with account D10000 stores a customer configuration. Reading with that account
        ' returns the customer's report, while reading without an account still returns the
        ' article's.
        daten.SaveConfigKto(_f.Man, kunde)
        Assert.Equal("PaletteKunde.rpt", daten.goGetConfig(_f.Man, "A-100", 0, "D10000", False).PalettenetikettName)
        Assert.Equal("Palette.rpt", daten.goGetConfig(_f.Man, "A-100", 0, "", False).PalettenetikettName)
        ' ReadConfig gives Nothing for an account under which nothing is stored.
        Assert.Null(daten.ReadConfig(_f.Man, "A-100", 0, "D99999"))
        Assert.True(daten.bSetLagentrenner2(_f.Man, kunde, "") = False)
        ' The carrier code must exist in abaLadungstraeger: an unknown code is refused, and EUR
        ' from the fixture is accepted.
        Assert.False(daten.bSetLadungstraeger2(_f.Man, kunde, "GIBTSNICHT"))
        Assert.True(daten.bSetLadungstraeger2(_f.Man, kunde, "EUR"))
    End Sub

    <Fact>
    Public Sub Rueckmeldung_wird_auf_Paletten_aufgeteilt_und_verarbeitet()
        _f.Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge) VALUES (1, 900, 'A-100', 0, 1000)")
        Dim job = NeuerJob()
        Assert.True(job.Freigeben(False, False))
        Dim keys = _f.Erzeugen(Of belviMex.IPalettenKeys)("belviMex.IPalettenKeys")
        For i = 1 To 3
            Dim nve = "", jahr As Short
            Assert.True(job.CreatePalette(False, False, nve, jahr))
            Dim key = _f.Erzeugen(Of belviMex.IPaletteKey)("belviMex.IPaletteKey")
            key.Initialize(nve, jahr)
            keys.Add(key)
        Next
        Dim rueck = _f.Erzeugen(Of belviMex.IPalRueckmeldungen)("belviMex.IPalRueckmeldungen")
        rueck.Initialize(_f.Man, 900, 0D, 1000D, False, job.lJobID)
        ' Production order 900 is for 1000 units. Two pallets of 480 plus a remainder of 40 give 2
        ' × 480 + 40 = 1000, spread over three items, one per pallet key, with the remainder last.
        rueck.Split(2, 480D, 40D, keys, 0)
        Assert.Equal(3, rueck.Count)
        Assert.Equal(40D, rueck.Item(2).cMengeBasis)
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Assert.True(rueck.bProcessRueckmeldungen(errors))
        ' Processing books the three items as host feedback of type 6 summing to the order
        ' quantity, and stores a host feedback id on each pallet feedback row.
        Assert.Equal(1000D, ConversionHelper.ToDecimal(_f.Wert("SELECT SUM(Menge) FROM KHKPpsRueckmeldungen WHERE Mandant = 1 AND FaBelID = 900 AND RueckmeldungTyp = 6")))
        Assert.Equal(3, ConversionHelper.ToInt32(_f.Wert("SELECT COUNT(*) FROM abaPalettenRueckmeldungen WHERE Mandant = 1 AND FaBelID = 900 AND RueckmeldungID <> 0")))
        ' too few pallets for the split
        rueck.Split(3, 300D, 100D, keys, 0)
        Assert.Equal(0, rueck.Count)
        Assert.Equal(1, rueck.Errors.Count)
    End Sub

    <Fact>
    Public Sub Rueckmeldung_wird_unter_ihrer_ID_unverbucht_gespeichert()
        Dim item = _f.Erzeugen(Of belviMex.IPalRueckmeldung)("belviMex.IPalRueckmeldung")
        ' The third argument becomes the parent production order (801), as lParentFaBelId shows
        ' after saving.
        item.Initialize(_f.Man, 901, 801, 0, 0)
        Assert.True(item.bSetArtikel("A-100", 0))
        item.cMengeBasis = 50D
        item.lPalettenRueckmeldungID = 4711
        ' The row is stored under the given PalettenRueckmeldungID with RueckmeldungID 0, the
        ' value that processing replaces with a host feedback id.
        Assert.True(item.bSave())
        Assert.Equal(801, item.lParentFaBelId)
        Assert.Equal(801, ConversionHelper.ToInt32(_f.Wert("SELECT ParentFaBelID FROM abaPalettenRueckmeldungen WHERE Mandant = 1 AND PalettenRueckmeldungID = 4711 AND RueckmeldungID = 0")))
    End Sub

End Class
