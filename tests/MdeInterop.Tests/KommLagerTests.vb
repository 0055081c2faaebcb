Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>
''' Picking-store refill (MdeKommLagerFuellen) and transfer documents (MdeUmlagerungsBelege): the MDE target
''' documents they write for the handhelds; both jobs start behind the refused licence.
''' </summary>
Public Class KommLagerTests
    Inherits BuildTestBase

    ''' <summary>
    ''' Writes a target document (IstSollBeleg -1) on machine 'OL', session 1. Each "Artikel Menge"
    ''' string becomes a position numbered from 1, with Menge and MengeBasis equal. Pass -1 as
    ''' verarbeitet to mark it processed.
    ''' </summary>
    Private Sub Soll(belId As Integer, kennzeichen As String, verarbeitet As Integer, ParamArray positionen As String())
        Ausfuehren("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, IstSollBeleg, IstVerarbeitet) VALUES (1, 'OL', 1, @p0, @p1, -1, @p2)", belId, kennzeichen, verarbeitet)
        For i = 0 To positionen.Length - 1
            Dim t = positionen(i).Split(" "c)
            Ausfuehren("INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, Artikelnummer, Menge, MengeBasis) VALUES (1, 'OL', 1, @p0, @p1, @p2, @p3, @p3)", belId, i + 1, t(0), CDec(t(1)))
        Next
    End Sub

    ''' <summary>Bins "PlatzID:Lagerkennung" and stock "Artikel@PlatzID=Bestand".</summary>
    Private Sub Lager(plaetze As String, ParamArray bestaende As String())
        For Each p In plaetze.Split(" "c)
            Ausfuehren("INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung) VALUES (1, @p0, @p1)", CInt(p.Split(":"c)(0)), p.Split(":"c)(1))
        Next
        For Each b In bestaende
            ' Splitting on both '@' and '=' gives three parts: "A100@20=50" becomes article A100,
            ' bin 20, stock 50.
            Dim t = b.Split("@"c, "="c)
            Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, PlatzID, Bestand) VALUES (1, @p0, @p1, @p2)", t(0), CInt(t(1)), CDec(t(2)))
        Next
    End Sub

    ''' <summary>The target lines of the MDE document type, sorted, as "Artikel:Menge:Quellplatz>Zielplatz".</summary>
    Private Function Zeilen(kennzeichen As String) As String
        ' STRING_AGG ordered by the line text makes the result independent of insert order. All
        ' documents of the type count, target or not.
        Return CStr(Wert("SELECT STRING_AGG(Zeile, ' ') WITHIN GROUP (ORDER BY Zeile) FROM (" & SollZeilen & ") x", kennzeichen))
    End Function

    ''' <summary>
    ''' MengeBasis is cut to int, and a missing bin or target bin shows as 0, as in "A100:1:0&gt;0".
    ''' </summary>
    Private Const SollZeilen As String = "SELECT p.Artikelnummer + ':' + CONVERT(nvarchar(20), CONVERT(int, p.MengeBasis)) + ':' + CONVERT(nvarchar(20), ISNULL(p.LagerplatzID, 0)) + '>' + CONVERT(nvarchar(20), ISNULL(p.ZielLPKennung, 0)) AS Zeile FROM abaMdeBelegePositionen p JOIN abaMdeBelege b ON b.MachineID = p.MachineID AND b.SessionID = p.SessionID AND b.MdeBelID = p.MdeBelID WHERE b.MdeBelegKennzeichen = @p0"

    ' The jobs behind the facades: their work runs behind the refused licence.
    Private ReadOnly Fuellung As New belnetor.OfficeLine.Wawi.MDE.MdeKommLagerFuellen()
    ''' <summary>
    ''' The facades built below wrap these same instances. Settings made on a facade thus show on
    ''' the engine, and the engine's Errors are those asserted in the licence test.
    ''' </summary>
    Private ReadOnly Umlagerung As New belnetor.OfficeLine.Wawi.MDE.MdeKommLagerUmlagerungsBelege()

    ''' <summary>
    ''' KO is declared as a picking type and NF as a stock-transfer type. bInitialize returns False
    ''' under the refused licence, but the job's properties are still set and used.
    ''' </summary>
    Private Function Fuellen() As MdeKommLagerFuellen
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstKommissionierung) VALUES ('KO', 'Kommissionierung', -1)")
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstLagerUmbuchung) VALUES ('NF', 'Nachfüllen', -1)")
        Dim job As New MdeKommLagerFuellen(Fuellung)
        Assert.False(job.bInitialize(Man, New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(New Sagede.OfficeLine.Wawi.Basic.Message()), New Sagede.OfficeLine.Interop90.ErrorCollection()))
        job.sMdeBelegart = "NF"
        job.sMdeQuellbelegarten = "KO"
        job.sLagerbewegungsart = "UML"
        Return job
    End Function

    ''' <summary>
    ''' Open KO demand for A100 is 8 + 4 = 12; processed document 3 is ignored. Pick bin 10 holds 5,
    ''' so 7 are needed, taken from bin 20 (50) rather than bin 30 (6). B200 needs 3 against 10 on
    ''' bin 10, so it is left out, giving "1 Artikel". The target document takes the movement kind
    ''' UML as BelegKennzeichen.
    ''' </summary>
    <Fact>
    Public Sub RefillProposesOpenPickingDemandLessPickBinStockFromTheFullestBin()
        Dim job = Fuellen()
        Soll(1, "KO", 0, "A100 8", "B200 3")
        Soll(2, "KO", 0, "A100 4")
        Soll(3, "KO", -1, "A100 100")
        Lager("10:K 20:R 30:R", "A100@10=5", "A100@20=50", "A100@30=6", "B200@10=10")
        job.lZiellagerplatzID = 10

        Assert.True(job.bValidate())
        Fuellung.VorschlagBerechnen()
        Assert.StartsWith("1 Artikel", job.sGetStatusText())
        Fuellung.SollbelegeSchreiben()

        Assert.Equal("A100:7:20>10", Zeilen("NF"))
        Assert.Equal(1, job.oMdeSollBelege.Count)
        Assert.Equal("UML", CStr(Wert("SELECT BelegKennzeichen FROM abaMdeBelege WHERE MdeBelegKennzeichen = 'NF' AND IstSollBeleg <> 0")))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM abaMdeProtokoll WHERE ProtokollTyp = 1")))
    End Sub

    ''' <summary>
    ''' A100 and B200 go to their own pick bins 11 and 12. A100 demand 80 is cut to the 50 on bin 20
    ''' by the source stock check. B200 gets 3, so PP's 4 are not counted in this setup. Two devices
    ''' give two NF documents, and open refill 9 is deleted.
    ''' </summary>
    <Fact>
    Public Sub PickBinPerArticleSourceStockLimitPickingKindAndSplitOverDevicesReplacingOpenRefills()
        Dim job = Fuellen()
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, IstPPS) VALUES ('PP', -1)")
        Soll(1, "KO", 0, "A100 80", "B200 3")
        Soll(2, "PP", 0, "B200 4")
        Soll(9, "NF", 0, "A100 1")
        Lager("11:K 12:K 20:R", "A100@20=50", "B200@20=9")
        Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, USER_PickplatzID) VALUES (1, 'A100', 11)")
        Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, USER_PickplatzID) VALUES (1, 'B200', 12)")
        job.bArtikelMitPickplatz = True
        job.bLagerbestandQuellagerPruefen = True
        job.bSollbelegeLoeschen = True
        job.nAnzahlGeraete = 2
        job.sMdeQuellbelegarten = "KO;PP"
        job.bKomSollbelege = True

        Assert.True(job.bValidate())
        Fuellung.VorschlagBerechnen()
        Fuellung.SollbelegeSchreiben()

        Assert.Equal("A100:50:20>11 B200:3:20>12", Zeilen("NF"))
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelege WHERE MdeBelegKennzeichen = 'NF'")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelege WHERE MdeBelID = 9")))
    End Sub

    ''' <summary>
    ''' Validation reports all its findings rather than stopping at the first, giving three errors.
    ''' </summary>
    <Fact>
    Public Sub RefillRefusesUnknownTypeAndMissingTargetBin()
        Dim job = Fuellen()
        job.sMdeBelegart = "XX"

        Assert.False(job.bValidate())
        Assert.Equal(3, job.oErrors.Count)
    End Sub

    ''' <summary>
    ''' Switching the option off again leaves the engine's target-store mode Nothing, not a stored
    ''' value.
    ''' </summary>
    <Fact>
    Public Sub IgnoringUnreleasedBatchesInTheTargetStoreCanBeSwitchedOffAgain()
        Dim job = Fuellen()
        job.bIgnoreNichtFreigegebeneChargenInZiellager = True
        job.bIgnoreNichtFreigegebeneChargenInZiellager = False

        Assert.False(job.bIgnoreNichtFreigegebeneChargenInZiellager)
        Assert.Null(Fuellung.FreigabeStatusZulaessigModusZiellager)
    End Sub

    ''' <summary>
    ''' Source area WE holds bins 20 and 21, target area HL bins 30 and 31; HL already holds A100 on
    ''' 31 and C300 on 30.
    ''' </summary>
    Private Function Umlagern(mitDispo As Boolean) As MdeUmlagerungsBelege
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstLagerUmbuchung) VALUES ('UL', 'Umlagerung', -1)")
        Lager("20:WE 21:WE 30:HL 31:HL", "A100@20=40", "A100@21=15", "B200@21=5", "A100@31=10", "C300@30=3")
        Dim job As New MdeUmlagerungsBelege(Umlagerung)
        Assert.False(job.bInitialize(Man, New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(New Sagede.OfficeLine.Wawi.Basic.Message()), New Sagede.OfficeLine.Interop90.ErrorCollection()))
        job.sMdeBelegart = "UL"
        job.sQuellbereich = "WE"
        job.sZiellbereich = "HL"
        job.sLagerbewegungsart = "UML"
        job.bMitDispoEinkauf = mitDispo
        job.dtBedarfstermin = #12/20/2026#
        Return job
    End Function

    ''' <summary>
    ''' All WE stock moves, one line per bin and article: A100 40 from 20, A100 15 and B200 5 from
    ''' 21. Every line goes to 30, the first HL bin, although 31 already holds A100. The matchcode
    ''' names source and target area.
    ''' </summary>
    <Fact>
    Public Sub TransferMovesTheSourceAreasStockToTheFirstBinOfTheTargetArea()
        Dim job = Umlagern(False)

        Assert.True(job.bValidate())
        Umlagerung.VorschlagBerechnen()
        Umlagerung.SollbelegeSchreiben()

        Assert.Equal("A100:15:21>30 A100:40:20>30 B200:5:21>30", Zeilen("UL"))
        Assert.Equal("WE > HL", CStr(Wert("SELECT Matchcode FROM abaMdeBelege WHERE MdeBelegKennzeichen = 'UL'")))
    End Sub

    ''' <summary>
    ''' Only demand due by the requirement date counts: A100 45, not the later 500. Less the 10
    ''' already on bin 31, 35 remain, all taken from bin 20. C300 needs 2 and HL holds 3, so no line
    ''' is written.
    ''' </summary>
    <Fact>
    Public Sub WithPurchaseMrpOnlyTheDemandDueByTheDateLessTargetStockIsMoved()
        Dim job = Umlagern(True)
        Ausfuehren("INSERT INTO KHKDispoStapel (Mandant, DispoStapelPosId, Artikelnummer, MengeBasis, Bedarfstermin) VALUES (1, 1, 'A100', 45, '2026-12-18')")
        Ausfuehren("INSERT INTO KHKDispoStapel (Mandant, DispoStapelPosId, Artikelnummer, MengeBasis, Bedarfstermin) VALUES (1, 2, 'A100', 500, '2027-01-10')")
        Ausfuehren("INSERT INTO KHKDispoStapel (Mandant, DispoStapelPosId, Artikelnummer, MengeBasis, Bedarfstermin) VALUES (1, 3, 'C300', 2, '2026-12-18')")

        Assert.True(job.bValidate())
        Umlagerung.VorschlagBerechnen()
        Umlagerung.SollbelegeSchreiben()

        Assert.Equal("A100:35:20>30", Zeilen("UL"))
    End Sub

    ''' <summary>
    ''' Prepare and Execute go through the facades, where the refused licence stops both jobs. No
    ''' proposal is counted, open refill 9 survives despite bSollbelegeLoeschen, no UL document is
    ''' written, and both engines report the licence.
    ''' </summary>
    <Fact>
    Public Sub RefusedLicenceStopsRefillAndTransferAndKeepsOpenRefills()
        Dim transfer = Umlagern(False)
        Dim job = Fuellen()
        Soll(1, "KO", 0, "A100 8")
        Soll(9, "NF", 0, "A100 1")
        job.lZiellagerplatzID = 30
        job.bSollbelegeLoeschen = True

        job.Prepare()
        transfer.Prepare()
        Assert.StartsWith("0 Artikel", job.sGetStatusText())
        Assert.StartsWith("0 Positionen", transfer.sGetStatusText())
        job.Execute()
        transfer.Execute()

        Assert.Equal("A100:1:0>0", Zeilen("NF"))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelege WHERE MdeBelegKennzeichen = 'UL'")))
        Assert.Contains("keine Lizenz", Fuellung.Errors.GetDescriptionSummary())
        Assert.Contains("keine Lizenz", Umlagerung.Errors.GetDescriptionSummary())
    End Sub

End Class
