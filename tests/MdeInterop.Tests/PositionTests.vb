Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>Positions of an MDE document (MdeBelegPosition): added, saved, loaded, compared, deleted, with their references; copies of a document.</summary>
Public Class PositionTests
    Inherits BuildTestBase

    <Fact>
    Public Sub AddedPositionIsSavedUnderItsDocumentLoadsEqualAndIsDeletedWithItsReferences()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        ' The new position joins the seeded document, which already holds position 1, so it is
        ' saved as position 2. That id is used in the reference row and the load below.
        Dim pos = Laden().addPosition()
        pos.cMenge = 4D
        pos.sBezeichnung1 = "Schraube"
        Assert.True(pos.Save(belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU, 0))
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID) VALUES (1, 'MDE01', 7, 1001, 2, 9)")

        Dim geladen As New MdeBelegPosition()
        geladen.bInitialize(Man)
        Assert.True(geladen.bLoad("MDE01", 7, "1001", 2, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Assert.True(geladen.bEqual(pos))
        ' Deleting with False removes the position together with its reference row while the
        ' seeded position 1 stays, so the reload that follows fails.
        Assert.True(geladen.bDelete(False))

        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelegePositionenReferenz")))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelegePositionen")))
        Assert.False(geladen.bLoad("MDE01", 7, "1001", 2, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
    End Sub

    <Fact>
    Public Sub ComponentAddedToALinesBillOfMaterialsFindsThatLineAsItsHead()
        Seed("VL", "IstVKBeleg", "VVL", "", "SET 1", "A100 2", "B200 3")
        Dim beleg = Laden()
        Dim kopf = beleg.oMdePositionen(0)
        ' Only the second line (A100) is attached to the SET line as a component. The third line
        ' (B200) stays outside, so it has no head and the lookup returns Nothing.
        Assert.True(kopf.addMdePositionStuecklistenItem(beleg.oMdePositionen(1)))

        Assert.Equal("SET", beleg.oGetStuecklistenParentForItem(beleg.oMdePositionen(1)).sArtikelnummer)
        Assert.Null(beleg.oGetStuecklistenParentForItem(beleg.oMdePositionen(2)))
    End Sub

    <Fact>
    Public Sub CopyOfTheRecordedValuesEqualsTheDocumentUntilAPositionDiffers()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2", "B200 3")
        Dim beleg = Laden()
        Dim kopie As New MdeBeleg()
        kopie.bInitialize(Man, 2026S, "VL")

        ' The copy compares equal to the original but carries MdeBelID 0 instead of the source's
        ' id. Changing the quantity of its second position breaks equality, which shows that
        ' bEqual also compares positions.
        kopie.CopyValues(beleg, True, True)

        Assert.True(kopie.bEqual(beleg))
        Assert.Equal(0L, kopie.GetRealObject().MdeBelID)
        kopie.GetRealObject().MdePositionenAll(1).Menge = 4D
        Assert.False(kopie.bEqual(beleg))
    End Sub

    <Fact>
    Public Sub ReferenceLoadsByItsBomLineAndIsDeletedWithItsPallets()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID, Menge, MengeBasis, ReferenzBelID, ReferenzTyp, ReferenzBelPosStID) VALUES (1, 'MDE01', 7, 1001, 1, 9, 2, 2, 500, 'VK', 3)")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenzPal (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, ReferenzBelPosID, Versandeinheit, Belegjahr) VALUES (1, 'MDE01', 7, 1001, 1, 1, 9, 1001, 2026)")
        Dim ref As New MdePositionReferenz()
        ref.bInitialize(Man)

        ' The sixth argument is the BOM line id of the reference. With 0 the load fails; with 3,
        ' the ReferenzBelPosStID seeded above, it finds the row.
        Assert.False(ref.bLoad("MDE01", 7, "1001", 1, 9, 0, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Assert.True(ref.bLoad("MDE01", 7, "1001", 1, 9, 3, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Assert.Equal(500, ref.GetRealObject().ReferenzBelId)
        ' Deleting the reference also deletes its pallet rows, so both tables end up empty.
        Assert.True(ref.bDelete(False))

        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelegePositionenReferenzPal")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelegePositionenReferenz")))
    End Sub

    <Fact>
    Public Sub PalletAddedToAReferenceIsStoredUnderItsNumberAndLoadsEqualWithTheNvesLeadingZero()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID) VALUES (1, 'MDE01', 7, 1001, 1, 9)")
        Dim ref As New MdePositionReferenz()
        ref.bInitialize(Man)
        Assert.True(ref.bLoad("MDE01", 7, "1001", 1, 9, 0, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))

        ' The first pallet of the reference gets MdeBelPosPalID 1. The NVE's leading zero does not
        ' survive in the numeric Versandeinheit column (34012345000000017), yet the loaded pallet
        ' still compares equal to the one added.
        Dim pal = ref.addMdePositionPalette("034012345000000017", 2026)
        Assert.True(pal.bSave(belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU, 0))

        Assert.Equal(34012345000000017L, CLng(Wert("SELECT Versandeinheit FROM abaMdeBelegePositionenReferenzPal WHERE MdeBelPosPalID = 1 AND ReferenzBelPosID = 9")))
        Dim geladen As New MdePositionRefPal()
        geladen.bInitialize(Man)
        Assert.True(geladen.bLoad("MDE01", 7, "1001", 1, 1, 9, 0, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Assert.True(geladen.bEqual(pal))
    End Sub

    <Fact>
    Public Sub ArticleIsTakenByNumberOrByTheEanOfAVariant()
        Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Basismengeneinheit, Chargenpflicht) VALUES (1, 'A100', 'Schraube', 'Stk', -1)")
        Ausfuehren("INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'A100', 3, '4012345000016')")
        Dim pos As New MdeBelegPosition()
        pos.bInitialize(Man)

        ' An EAN that is no article number is resolved through KHKArtikelVarianten to article A100
        ' with variant 3, and the description is taken from KHKArtikel.
        Assert.True(pos.bInitArtikel("4012345000016", 0, False))
        Assert.Equal("A100", pos.sArtikelnummer)
        Assert.Equal(3, pos.lAuspraegungID)
        Assert.Equal("Schraube", pos.sBezeichnung1)
        ' With the third argument True the same EAN no longer resolves. The plain article number
        ' still does, and the variant falls back to 0.
        Assert.False(pos.bInitArtikel("4012345000016", 0, True))
        Assert.True(pos.bInitArtikel("A100", 0, True))
        Assert.Equal(0, pos.lAuspraegungID)
    End Sub

End Class
