''' <summary>Production feedback from an MDE document (MdeBuildPps).</summary>
Public Class BuildPpsTests
    Inherits BuildTestBase

    ''' <summary>
    ''' Behind the refused licence bInitialize answers False, so the document is prepared on the
    ''' real object before each test drives AuftragLaden.
    ''' </summary>
    Private Function Bauen() As belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildPps
        Dim mdeBeleg = Laden()
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildPps()
        Assert.False(build.bInitialize(Man, 2026S, mdeBeleg, New Sagede.OfficeLine.Interop90.ErrorCollection(), True))
        Assert.True(belnetor.OfficeLine.Wawi.MDE.MdeBuildBase.Vorbereiten(build.GetRealObject().MdeBeleg, build.GetRealObject().Errors))
        Return build
    End Function

    <Fact>
    Public Sub OrderArticleIsFinishedQuantityOtherArticlesAreMaterialIssues()
        ' Production order 700 makes 10 of FERTIG.
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge) VALUES (1, 700, 'FERTIG', 0, 10)")
        ' The FERTIG line is the order's own article and carries bin 5. ROH is another article
        ' with no bin.
        Seed("RM", "IstPpsRueckmeldung", "RM", "FaBelID=700", "FERTIG 10 LagerplatzID=5", "ROH 4")
        Dim build = Bauen()
        Dim engine = build.GetRealObject()
        Assert.True(engine.AuftragLaden())
        For Each pos In engine.MdeBeleg.MdePositionen
            Assert.True(engine.PositionUebernehmen(pos))
        Next
        Assert.True(engine.RueckmeldungenSpeichern())
        ' The order's article is reported with type 1 on its bin, and the other article with type
        ' 2. Each keeps its scanned quantity.
        Assert.Equal(1, CInt(Wert("SELECT RueckmeldungTyp FROM KHKPpsRueckmeldungen WHERE FaBelID = 700 AND Artikelnummer = 'FERTIG' AND PlatzID = 5 AND Menge = 10")))
        Assert.Equal(2, CInt(Wert("SELECT RueckmeldungTyp FROM KHKPpsRueckmeldungen WHERE FaBelID = 700 AND Artikelnummer = 'ROH' AND Menge = 4")))
        Assert.Equal(2, build.oRueckmeldungen.Count)
        Assert.True(Verarbeitet())
    End Sub

    <Fact>
    Public Sub MissingProductionOrderIsAnError()
        ' Order 701 does not exist, so loading fails before anything is reported back.
        Seed("RM", "IstPpsRueckmeldung", "RM", "FaBelID=701", "FERTIG 10")
        Dim build = Bauen()
        Assert.False(build.GetRealObject().AuftragLaden())
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKPpsRueckmeldungen")))
    End Sub

End Class
