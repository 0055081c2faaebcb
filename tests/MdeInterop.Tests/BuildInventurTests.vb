''' <summary>Stock-take from an MDE document (MdeBuildInventur).</summary>
Public Class BuildInventurTests
    Inherits BuildTestBase

    <Fact>
    Public Sub DifferenceOfSummedCountsToBinStockIsBookedAndEqualCountsAreNot()
        Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'A100', 0, 10, 7)")
        Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'B200', 0, 10, 3)")
        ' A100 is counted twice on bin 10 (4 + 1 = 5) against a stock of 7. B200 is counted 3
        ' against a stock of 3.
        Seed("INV", "IstInventur", "INV", "", "A100 4 LagerplatzID=10", "B200 3 LagerplatzID=10", "A100 1 LagerplatzID=10")
        Dim facade As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildInventur()
        ' bInitialize answers False behind the refused licence, yet the real object can still be
        ' driven step by step.
        Assert.False(facade.bInitialize(Man, 2026S, Laden(), New Sagede.OfficeLine.Interop90.ErrorCollection(), True))
        Dim build = facade.GetRealObject()
        ' Vorbereiten runs first, then each position is taken over, then the stock-take is saved.
        Assert.True(belnetor.OfficeLine.Wawi.MDE.MdeBuildBase.Vorbereiten(build.MdeBeleg, build.Errors))
        For Each pos In build.MdeBeleg.MdePositionen
            Assert.True(build.PositionUebernehmen(pos))
        Next
        Assert.True(build.InventurSpeichern())
        ' Only A100 differs, so one booking of 5 − 7 = −2 is written and the bin stock drops to 5.
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM KHKLagerplatzbuchungen")))
        Assert.Equal(-2D, CDec(Wert("SELECT Menge FROM KHKLagerplatzbuchungen WHERE Artikelnummer = 'A100' AND PlatzID = 10")))
        Assert.Equal(5D, CDec(Wert("SELECT Bestand FROM KHKLagerplatzbestaende WHERE Artikelnummer = 'A100'")))
        Assert.Equal(1, facade.oMdeProtokoll.Count)
        Assert.True(Verarbeitet())
    End Sub

End Class
