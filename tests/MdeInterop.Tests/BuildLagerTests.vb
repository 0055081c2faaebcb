''' <summary>Stock bookings from an MDE document (MdeBuildLager).</summary>
Public Class BuildLagerTests
    Inherits BuildTestBase

    ''' <summary>
    ''' Initialisation fails behind the refused licence. Preparing the document and creating the
    ''' booking job here leaves the build ready to take positions.
    ''' </summary>
    Private Function Bauen(errors As Sagede.OfficeLine.Interop90.ErrorCollection) As belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildLager
        Dim mdeBeleg = Laden()
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildLager()
        Assert.False(build.bInitialize(Man, 2026S, mdeBeleg, errors, True))
        Assert.True(belnetor.OfficeLine.Wawi.MDE.MdeBuildBase.Vorbereiten(build.GetRealObject().MdeBeleg, errors.GetRealObject()))
        Assert.True(build.GetRealObject().JobAnlegen())
        Return build
    End Function

    <Fact>
    Public Sub TransferMovesBaseQuantityFromSourceToTargetBinBehindRefusedLicence()
        Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'A100', 0, 10, 5)")
        ' 3 units from bin 10, which holds 5, to bin 20.
        Seed("LU", "IstLagerUmbuchung", "LU", "", "A100 3 HerkunftsLPKennung=10 ZielLPKennung=20")
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Dim build = Bauen(errors)
        For Each pos In build.GetRealObject().MdeBeleg.MdePositionen
            Assert.True(build.GetRealObject().PositionUebernehmen(pos))
        Next
        Assert.True(build.GetRealObject().BuchungenSpeichern())
        ' A base quantity of 3 leaves bin 10 with 5 − 3 = 2 and puts 3 on bin 20.
        Assert.Equal(2D, CDec(Wert("SELECT Bestand FROM KHKLagerplatzbestaende WHERE PlatzID = 10")))
        Assert.Equal(3D, CDec(Wert("SELECT Bestand FROM KHKLagerplatzbestaende WHERE PlatzID = 20")))
        ' The transfer writes two bookings, both typed LU and referenced by the document's
        ' MdeBelID 1001.
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKLagerplatzbuchungen WHERE Bewegungsart = 'LU' AND Referenz = 'MDE 1001'")))
        Assert.Equal(1, build.oMdeProtokoll.Count)
        Assert.True(Verarbeitet())
    End Sub

    <Fact>
    Public Sub PositionWithoutAnyBinIsRefusedAndNothingIsSaved()
        ' A stock movement line without any bin column.
        Seed("LZ", "IstLagerbewegung", "LZ", "", "A100 3")
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Dim build = Bauen(errors)
        ' The refused line leaves nothing to save, so BuchungenSpeichern fails and the document
        ' stays unprocessed.
        Assert.False(build.GetRealObject().PositionUebernehmen(build.GetRealObject().MdeBeleg.MdePositionen(0)))
        Assert.False(build.GetRealObject().BuchungenSpeichern())
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKLagerplatzbuchungen")))
        Assert.False(Verarbeitet())
        ' SaveErrors writes the collected error into one log entry.
        build.SaveErrors()
        Assert.Equal(1, build.oMdeProtokoll.Count)
    End Sub

End Class
