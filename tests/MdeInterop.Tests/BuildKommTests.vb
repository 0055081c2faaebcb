''' <summary>Picking documents from an MDE document (MdeBuildKomm).</summary>
Public Class BuildKommTests
    Inherits BuildTestBase

    ''' <summary>
    ''' bInitialize answers False behind the refused licence. The real object's document is then
    ''' prepared here, so each test starts at BelegAnlegen.
    ''' </summary>
    Private Function Bauen() As belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildKomm
        Dim mdeBeleg = Laden()
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildKomm()
        Assert.False(build.bInitialize(Man, 2026S, mdeBeleg, New Sagede.OfficeLine.Interop90.ErrorCollection(), True))
        Assert.True(belnetor.OfficeLine.Wawi.MDE.MdeBuildBase.Vorbereiten(build.GetRealObject().MdeBeleg, build.GetRealObject().Errors))
        Return build
    End Function

    <Fact>
    Public Sub PickedQuantitiesOfOneOrderLineMakeOneLineOfTheDocumentMadeFromTheOrder()
        ' The order 500 to pick from, with its own recipient D20000.
        Ausfuehren("INSERT INTO KHKVKBelege (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (1, 500, 2026, 'VVA', 17, '2026-12-01', 'D20000')")
        Seed("KO", "IstKommissionierung", "VVL", "ReferenzBelID=500", "A100 2 SollbelegBelPosId=501 LagerplatzID=10", "B200 1 SollbelegBelPosId=502", "A100 3 SollbelegBelPosId=501 LagerplatzID=11")
        Dim build = Bauen()
        Dim engine = build.GetRealObject()
        Assert.True(engine.BelegAnlegen())
        For Each pos In engine.MdeBeleg.MdePositionen
            Assert.True(engine.PositionUebernehmen(pos))
        Next
        Assert.True(engine.BelegSpeichern())
        ' The two A100 picks merge into one line of 2 + 3 = 5, so there are two lines in all.
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
        Assert.Equal(5D, CDec(Wert("SELECT Menge FROM KHKVKBelegePositionen WHERE Artikelnummer = 'A100'")))
        ' The recipient is taken from the order, not from the D10000 of the MDE head.
        Assert.Equal("D20000", CStr(Wert("SELECT A0Empfaenger FROM KHKVKBelege WHERE Belegkennzeichen = 'VVL'")))
        Assert.Equal(500, build.lReferenzBelId)
        Assert.NotNull(build.oKomBeleg)
        Assert.Equal(1, build.oMdeProtokoll.Count)
        Assert.True(Verarbeitet())
    End Sub

    <Fact>
    Public Sub MissingOrderToPickIsAnError()
        ' Reference 999 names no order, so BelegAnlegen fails and the last error mentions that
        ' number.
        Seed("KO", "IstKommissionierung", "VVL", "ReferenzBelID=999", "A100 2")
        Dim build = Bauen()
        Assert.False(build.GetRealObject().BelegAnlegen())
        Dim errors = DirectCast(build.oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject()
        Assert.Contains("999", errors(errors.Count - 1).Description)
    End Sub

End Class
