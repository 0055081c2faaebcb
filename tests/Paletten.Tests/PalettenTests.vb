Imports Sagede.OfficeLine.Wawi.BelegEngine

''' <summary>Pallets: created with lines and batches, saved and read back, on a document, stock per bin (facade lorroNix).</summary>
<Collection("Paletten")>
Public Class PalettenTests

    ''' <summary>
    ''' Fixture given to each test instance by xUnit through the "Paletten" collection; it supplies
    ''' the company object `Man`, `Erzeugen` for creating objects by ProgId, and `Ausfuehren` for
    ''' raw SQL.
    ''' </summary>
    Private ReadOnly _f As PalettenFixture

    Public Sub New(f As PalettenFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Builds a fresh manager each time: a BehaviorConfig is created for the company and handed to
    ''' `PalManagerManuell.Initialize` together with True. Because nothing is reused, a second call
    ''' reads pallets back from the database and not from the first manager's memory.
    ''' </summary>
    Private Function NeuerManager() As lorroNix.PalManagerManuell
        Dim verhalten = _f.Erzeugen(Of lorroNix.BehaviorConfig)("lorroNix.BehaviorConfig")
        verhalten.Create(_f.Man)
        Dim manager = _f.Erzeugen(Of lorroNix.PalManagerManuell)("lorroNix.PalManagerManuell")
        manager.Initialize(_f.Man, verhalten, True)
        Return manager
    End Function

    ''' <summary>
    ''' Unwraps an interop batch entry into the LagerEngine object so its `Charge` and `Menge` can
    ''' be read; the DirectCast throws InvalidCastException if the entry is not the Interop90 type.
    ''' </summary>
    Private Shared Function Charge(c As OLAbfILager90.ChargenEintrag) As Sagede.OfficeLine.Wawi.LagerEngine.ChargenEintrag
        Return DirectCast(c, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintrag).GetRealObject()
    End Function

    <Fact>
    Public Sub Palette_mit_Positionen_und_Chargen_wird_gespeichert_und_geladen()
        Dim manager = NeuerManager()
        ' An empty number is passed, and the test later reads the number from `sVersandeinheit`
        ' instead of choosing one itself.
        Dim pal = manager.GetNewPalette("", 0)
        Dim pos = pal.oAddPosition("A-100", 0)
        pos.SetMenge(480D, 0)
        ' The two batches add up to the line quantity (300 + 180 = 480); the test further down
        ' shows that a mismatch stops the save.
        pos.chargen.Add("CH-1", 300D)
        pos.chargen.Add("CH-2", 180D)
        pal.oAddPosition("B-200", 0).SetMenge(24D, 0)
        Assert.True(pal.bSetKunde("D10000"))
        pal.lLagerPlatzID = 7
        ' Failures are collected in `oErrors` rather than thrown, so a clean save has to be
        ' checked by a count of zero.
        manager.ExecuteAfterOL()
        Assert.Equal(0, manager.oErrors.Count)

        ' A second manager is used so the pallet is read from the database rather than from the
        ' first manager.
        Dim geladen = NeuerManager().GetPalette(pal.sVersandeinheit, pal.nBelegjahr)
        Assert.Equal(pal.sVersandeinheit, geladen.sVersandeinheit)
        Assert.Equal("D10000", geladen.sKunde)
        ' `bIstInBestand` is never set by the test; it is expected to be True after the save.
        Assert.True(geladen.bIstInBestand)
        Assert.Equal(7, geladen.lLagerPlatzID)
        Assert.Equal(2, geladen.Positionen.Count)
        Dim erste = geladen.Positionen.Item(0)
        Assert.Equal("A-100", erste.sArtikelnummer)
        Assert.Equal(480D, erste.cMengeBasis)
        ' Batches come back in the order they were added, CH-1 before CH-2.
        Assert.Equal({"CH-1", "CH-2"}, {Charge(erste.chargen(0)).Charge, Charge(erste.chargen(1)).Charge})
        Assert.Equal(180D, Charge(erste.chargen(1)).Menge)
        Assert.Equal(24D, geladen.Positionen.Item(1).cMengeBasis)
    End Sub

    <Fact>
    Public Sub Palette_mit_unbekanntem_Artikel_wird_nicht_gespeichert()
        Dim manager = NeuerManager()
        Dim pal = manager.GetNewPalette("", 0)
        ' X-999 is not a known article, so `ExecuteAfterOL` is expected to report errors and write
        ' nothing.
        pal.oAddPosition("X-999", 0).SetMenge(5D, 0)
        manager.ExecuteAfterOL()
        Assert.True(manager.oErrors.Count > 0)
        ' After the failed save, no pallet can be loaded under the number and year the pallet was
        ' given.
        Assert.Null(NeuerManager().GetPalette(pal.sVersandeinheit, pal.nBelegjahr))
    End Sub

    <Fact>
    Public Sub Fortschritt_und_Rueckfrage_des_Managers_erreichen_den_Host()
        Dim verhalten = _f.Erzeugen(Of lorroNix.BehaviorConfig)("lorroNix.BehaviorConfig")
        verhalten.Create(_f.Man)
        Dim manager = _f.Erzeugen(Of lorroNix.PalManagerManuell)("lorroNix.PalManagerManuell")
        ' Same setup as `NeuerManager`, except that Initialize gets False and the manager is kept
        ' so handlers can be attached before the save.
        manager.Initialize(_f.Man, verhalten, False)
        Dim fortschritt As New List(Of String), meldungen As New List(Of Integer)
        ' The lambdas must repeat every parameter of the event delegates, including the ByRef
        ' ones, or AddHandler will not bind; only the status text is kept.
        AddHandler manager.Progress, Sub(nProcess As Short, nProcesses As Short, lTick As Integer, lTicks As Integer, sCurrentStatus As String, ByRef bAbort As Boolean) fortschritt.Add(sCurrentStatus)
        AddHandler manager.MessageBox, Sub(ByRef lMsg As Integer, ByRef vntData As Object, ByRef nResult As Short) meldungen.Add(lMsg)
        Dim pal = manager.GetNewPalette("", 0)
        pal.oAddPosition("X-999", 0).SetMenge(5D, 0)
        manager.ExecuteAfterOL()
        ' The failing save is expected to raise exactly one progress event, whose status text is
        ' the pallet number, and exactly one message box.
        Assert.Equal({pal.sVersandeinheit}, fortschritt.ToArray())
        Assert.Single(meldungen)
    End Sub

    <Fact>
    Public Sub Palette_ohne_Vater_hat_keine_Hauptpalette()
        Dim pal = NeuerManager().GetNewPalette("", 0)
        ' Without a parent pallet, the main pallet is also Nothing; the pallet is not treated as
        ' its own main pallet.
        Assert.Null(pal.oVaterPalette)
        Assert.Null(pal.oHauptPalette)
    End Sub

    <Fact>
    Public Sub Ladungstraeger_ohne_Palette()
        Dim lt = _f.Erzeugen(Of lorroNix.jallaRexPos)("lorroNix.jallaRexPos")
        ' The load carrier is initialized with Nothing as its parent, so it belongs to no pallet.
        lt.Initialize(_f.Man, Nothing)
        ' Reads the master data of carrier "EUR"; the description asserted next comes from that
        ' record.
        lt.bInitFromStammdaten("EUR", lorroNix.Ladungstraegertyp.Ladungstraeger)
        Assert.Equal("Europalette", lt.sBezeichnung)
        Assert.Equal("", lt.sVersandeinheit)
        ' With no pallet, the number stays empty and the year is the Short 0.
        Assert.Equal(0S, lt.nBelegjahr)
        Assert.Null(lt.oParent)
    End Sub

    <Fact>
    Public Sub Chargen_muessen_die_Menge_der_Position_ergeben()
        Dim manager = NeuerManager()
        Dim pal = manager.GetNewPalette("", 0)
        Dim pos = pal.oAddPosition("A-100", 0)
        pos.SetMenge(100D, 0)
        ' Only 60 of the 100 on the line are assigned to a batch, so the save is expected to fail
        ' and store nothing.
        pos.chargen.Add("CH-1", 60D)
        manager.ExecuteAfterOL()
        Assert.True(manager.oErrors.Count > 0)
        Assert.Null(NeuerManager().GetPalette(pal.sVersandeinheit, pal.nBelegjahr))
    End Sub

    <Fact>
    Public Sub Bestand_je_Lagerplatz()
        Dim manager = NeuerManager()
        ' an NVE with extension digit 0 comes back with its 18 digits
        Dim pal = manager.GetNewPalette("040123450000000993", 0)
        ' 36 of B-200 are placed on bin 31; the stock query for bin 31 must find exactly this
        ' pallet and the one for bin 32 must find nothing.
        pal.oAddPosition("B-200", 0).SetMenge(36D, 0)
        pal.lLagerPlatzID = 31
        manager.ExecuteAfterOL()
        Dim daten = _f.Erzeugen(Of lorroNix.PalettenDataProvider)("lorroNix.PalettenDataProvider")
        ' Filters by article B-200 and bin 31; the remaining filters are left at 0 or Nothing,
        ' with no sorting.
        Dim aufPlatz = daten.GetBestand(_f.Man, "B-200", 0, 31, 0D, Nothing, Nothing, 0, lorroNix.PalettenPosRefSortModeEnum.NONE)
        Assert.Equal(1, aufPlatz.Count)
        Assert.Equal(36D, aufPlatz.Item(0).MengeBasisBestand)
        Assert.Equal(pal.sVersandeinheit, aufPlatz.Item(0).Versandeinheit)
        Assert.Equal(0, daten.GetBestand(_f.Man, "B-200", 0, 32, 0D, Nothing, Nothing, 0, lorroNix.PalettenPosRefSortModeEnum.NONE).Count)
    End Sub

    <Fact>
    Public Sub Paletten_auf_einem_Beleg_werden_gebucht_gefunden_und_entnommen()
        Dim manager = NeuerManager()
        Dim pal = manager.GetNewPalette("", 0)
        pal.oAddPosition("A-100", 0).SetMenge(120D, 0)
        ' The pallet is saved on its own first, so it already exists when it is linked to the
        ' document.
        manager.ExecuteAfterOL()

        ' A sales document of kind VL for customer D10000, with one line whose 120 units match the
        ' 120 on the pallet.
        Dim beleg As New Beleg(_f.Mandant, OLAbfITool90.AbfErfassungsart.olVerkauf) With {.Kennzeichen = "VL", .A0Empfaenger = "D10000"}
        Dim belPos As New BelegPosition(beleg) With {.Artikelnummer = "A-100", .Menge = 120D, .MengeBasis = 120D}
        beleg.Positionen.Add(belPos)
        ' The lorroNix methods take the OLAbfIBeleg90 interfaces, so the document and its line are
        ' wrapped in the Interop90 classes.
        Dim oBeleg As OLAbfIBeleg90.AbfBeleg = New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(beleg)
        Dim oPos As OLAbfIBeleg90.AbfBelegPosition = New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition(belPos)
        Dim basis = _f.Erzeugen(Of lorroNix.BasicFunctions)("lorroNix.BasicFunctions")
        Dim belegManager = basis.goGetPalettenManager(_f.Man, oBeleg)
        ' The pallet is linked, and then the document save is bracketed by ExecuteBeforeOL and
        ' ExecuteAfterOL in that order.
        belegManager.AddPalette2Beleg(pal, oBeleg)
        belegManager.ExecuteBeforeOL()
        beleg.Save()
        belegManager.ExecuteAfterOL()

        Dim daten = _f.Erzeugen(Of lorroNix.PalettenDataProvider)("lorroNix.PalettenDataProvider")
        ' After the save, the pallet can be found through the document, through its line, and as a
        ' reference carrying the full 120 units.
        Assert.Equal(pal.sVersandeinheit, daten.GetPalettenFromBeleg(_f.Man, oBeleg, True).Item(0).sVersandeinheit)
        Assert.Equal(1, daten.GetPalettenFromBelegPosition(_f.Man, oPos).Count)
        Assert.Equal(120D, daten.GetPalRosRefsFromBelegPosition(_f.Man, oPos).Item(0).MengeBasisBestand)

        ' A new manager for the same document takes one pallet off the line; once ExecuteAfterOL
        ' has run, the line has no pallets left.
        Dim entnehmen = basis.goGetPalettenManager(_f.Man, oBeleg)
        entnehmen.ExtractPalette(pal.sVersandeinheit, pal.nBelegjahr, 1, oPos)
        entnehmen.ExecuteAfterOL()
        Assert.Equal(0, daten.GetPalettenFromBelegPosition(_f.Man, oPos).Count)
    End Sub

    <Fact>
    Public Sub Export_einer_Transporteinheit_nimmt_nur_die_Paletten_des_Lagers()
        ' Two bins in different warehouses, 51 in L1 and 52 in L2, so the two pallets below can
        ' share a transport unit while sitting in different warehouses.
        _f.Ausfuehren("INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung) VALUES (1, 51, 'L1'), (1, 52, 'L2')")
        Dim manager = NeuerManager()
        Dim imLager = manager.GetNewPalette("", 0)
        imLager.oAddPosition("A-100", 0).SetMenge(12D, 0)
        imLager.sTransporteinheit = "LKW-51"
        imLager.lLagerPlatzID = 51
        Dim anderesLager = manager.GetNewPalette("", 0)
        anderesLager.oAddPosition("B-200", 0).SetMenge(24D, 0)
        anderesLager.sTransporteinheit = "LKW-51"
        anderesLager.lLagerPlatzID = 52
        manager.ExecuteAfterOL()
        Assert.Equal(0, manager.oErrors.Count)

        Dim export = _f.Erzeugen(Of lorroNix.ExportHelper)("lorroNix.ExportHelper")
        ' Starts empty; the export fills in the path of the file it wrote, which is read next.
        Dim datei As String = ""
        Assert.True(export.TransporteinheitExport(_f.Man, "LKW-51", 0, datei, 0, "L1"))
        Dim zeilen = IO.File.ReadAllLines(datei)
        ' Two lines are expected: a first line, plus one line for the L1 pallet, whose row starts
        ' with its number and a semicolon. The L2 pallet on the same truck is left out.
        Assert.Equal(2, zeilen.Length)
        Assert.StartsWith(imLager.sVersandeinheit & ";", zeilen(1))
    End Sub

End Class
