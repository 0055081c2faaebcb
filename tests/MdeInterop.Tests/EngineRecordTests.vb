Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>
''' The build steps behind the refused licence, the link to the ERP document kept with the MDE document, and the
''' rows a position and its reference write: error entries, batches, serial numbers and the scan of a pallet.
''' </summary>
Public Class EngineRecordTests
    Inherits BuildTestBase

    ''' <summary>
    ''' The save mode tells bSave whether to insert (Neu) or update (Aendern). bLoad is given
    ''' Aendern for existing rows.
    ''' </summary>
    Private Const Neu = belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU
    Private Const Aendern = belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN

    ''' <summary>
    ''' The seeded VL document has one position. bInitialize returns False under the refused
    ''' licence, yet the build object is returned so each later step can be shown to refuse as well,
    ''' with errors going into the caller's collection.
    ''' </summary>
    Private Function Bauen(errors As Sagede.OfficeLine.Interop90.ErrorCollection) As MdeBuildAbfBelege
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        Dim build As New MdeBuildAbfBelege()
        Assert.False(build.bInitialize(Man, 2026S, Laden(), errors, True))
        Return build
    End Function

    ''' <summary>A reference (line 9, BOM line 3) of the seeded position 1, loaded through the facade.</summary>
    Private Function Referenz() As MdePositionReferenz
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        ' bLoad below must be given the same ReferenzBelPosID 9 and ReferenzBelPosStID 3 to find
        ' this row.
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID, ReferenzBelPosStID) VALUES (1, 'MDE01', 7, 1001, 1, 9, 3)")
        Dim ref As New MdePositionReferenz()
        ref.bInitialize(Man)
        Assert.True(ref.bLoad("MDE01", 7, "1001", 1, 9, 3, Aendern, 0))
        Return ref
    End Function

    ''' <summary>
    ''' After the refused initialize, every step returns False and the status update changes
    ''' nothing. The newest error still names the missing licence, no KHKVKBelege row exists and the
    ''' MDE document stays unprocessed.
    ''' </summary>
    <Fact>
    Public Sub RefusedLicenceStopsTheBuildStepsAndNothingIsBuilt()
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Dim build = Bauen(errors)
        Assert.False(build.bMdeBelegVorbereiten())
        Assert.False(build.bInitBeleg(Nothing))
        Assert.False(build.bAddPosition(build.oMdeBeleg.oMdePositionen.Item(0), True))
        Assert.False(build.bSaveBeleg(True, True))
        build.UpdateBelegStatus(True)
        Assert.Contains("keine Lizenz", errors.GetRealObject()(errors.Count - 1).Description)
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelege")))
        Assert.False(Verarbeitet())
    End Sub

    <Fact>
    Public Sub ErpDocumentBuiltBehindTheCheckIsStoredWithTheMdeDocumentAndLoadsBack()
        ' Here the steps run on the engine directly, where the refused licence does not stop them.
        ' After BelegStatusSetzen, the new BelID is written to BelIdKHK of MDE document 1001.
        ' Loading again returns it together with the ERP document number.
        Dim engine = Bauen(New Sagede.OfficeLine.Interop90.ErrorCollection()).GetRealObject()
        Assert.True(engine.BelegAnlegen())
        Assert.True(engine.PositionUebernehmen(engine.MdeBeleg.MdePositionen(0), False))
        Assert.True(engine.BelegSpeichern())
        engine.BelegStatusSetzen(True)
        Dim belId = CInt(Wert("SELECT BelID FROM KHKVKBelege"))
        Assert.Equal(belId, CInt(Wert("SELECT BelIdKHK FROM abaMdeBelege WHERE MdeBelID = 1001")))
        Dim geladen = Laden()
        Assert.Equal(belId, geladen.lBelIdKHK)
        Assert.Equal(CStr(Wert("SELECT Belegnummer FROM KHKVKBelege")), geladen.sBelegnummerKHK)
    End Sub

    ''' <summary>
    ''' Only positions 1 and 2 carry errors. The second SaveFehler of position 1 (overwrite True)
    ''' replaces its own entry and leaves position 2's. Position 3 has none and writes nothing, so
    ''' two entries remain. Each text is prefixed with the 1-based position and its article.
    ''' </summary>
    <Fact>
    Public Sub ErrorsOfAPositionAreSavedForItsDocumentAndOnlyItsOwnEntryIsReplaced()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2", "B200 1", "C300 1")
        Dim beleg = Laden()
        beleg.GetRealObject().MdePositionen(0).Errors.AppendError(2, "Artikel gesperrt")
        beleg.GetRealObject().MdePositionen(1).Errors.AppendError(2, "Menge fehlt")
        Dim positionen = beleg.oMdePositionen
        Assert.True(positionen.Item(0).SaveFehler(False))
        Assert.True(positionen.Item(1).SaveFehler(False))
        Assert.True(positionen.Item(0).SaveFehler(True))
        Assert.True(positionen.Item(2).SaveFehler(True))
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM abaMdeProtokoll WHERE ProtokollTyp = 3 AND MdeBelID = 1001 AND MdeBelegKennzeichen = 'VL'")))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM abaMdeProtokoll WHERE FehlerText = 'MDE-Position 1 (A100): Artikel gesperrt'")))
    End Sub

    ''' <summary>
    ''' The batch is inserted with 2.5 and updated to 2. The loaded batch equals the updated object,
    ''' so the second save changed the row instead of adding one. Loading serial id 2 fails because
    ''' only id 1 was saved.
    ''' </summary>
    <Fact>
    Public Sub BatchAndSerialNumberOfAReferenceAreSavedAndLoadedBack()
        Dim ref = Referenz()
        Dim ch = ref.addMdePositionCharge("CH-7")
        ch.cMenge = 2.5D
        Assert.True(ch.bSave(Neu, 0))
        ch.cMenge = 2D
        Assert.True(ch.bSave(Aendern, 0))
        Assert.True(ref.addMdePositionSeriennummer("SN-1").bSave(Neu, 0))

        Dim charge As New MdePositionRefCh()
        charge.bInitialize(Man)
        Assert.True(charge.bLoad("MDE01", 7, "1001", 1, 1, 9, 3, Aendern, 0))
        Assert.True(charge.bEqual(ch))
        Assert.Equal(3, charge.lReferenzBelPosStId)
        Dim sn As New MdePositionRefSn()
        sn.bInitialize(Man)
        Assert.True(sn.bLoad("MDE01", 7, "1001", 1, 1, 9, 3, Aendern, 0))
        Assert.Equal("SN-1", sn.sSeriennummer)
        Assert.Equal(9, sn.lReferenzBelPosId)
        Assert.False(sn.bLoad("MDE01", 7, "1001", 1, 2, 9, 3, Aendern, 0))
    End Sub

    ''' <summary>
    ''' Both known pallets start on bin 10. A scan with bin 20 moves 1001; bin 0 keeps 1002 where it
    ''' was. Pallet 1003 has no row: it is flagged istFehler and no row is created, so only two
    ''' pallets carry the transport unit and scan date.
    ''' </summary>
    <Fact>
    Public Sub ScannedPalletTakesDateAndTransportUnitAndKeepsItsBinWithoutANewOne()
        For Each ve In {1001L, 1002L}
            Ausfuehren("INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, LagerplatzID) VALUES (1, @p0, 2026, @p0, 10)", ve)
        Next
        Dim ref = Referenz()
        ref.addMdePositionPalette("1001", 2026).RueckmeldungGescannt(#12/14/2026#, "LKW-1", 20)
        ref.addMdePositionPalette("1002", 2026).RueckmeldungGescannt(#12/14/2026#, "LKW-1", 0)
        Dim unbekannt = ref.addMdePositionPalette("1003", 2026)
        unbekannt.RueckmeldungGescannt(#12/14/2026#, "LKW-1", 0)
        Assert.Equal(20, CInt(Wert("SELECT LagerplatzID FROM abaPaletten WHERE Versandeinheit = 1001")))
        Assert.Equal(10, CInt(Wert("SELECT LagerplatzID FROM abaPaletten WHERE Versandeinheit = 1002")))
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM abaPaletten WHERE Transporteinheit = 'LKW-1' AND GescanntDatum IS NOT NULL")))
        Assert.True(unbekannt.istFehler)
    End Sub

End Class
