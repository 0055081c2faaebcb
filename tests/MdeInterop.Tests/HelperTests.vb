Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>Helpers the build engines and the host rest on: MDE target documents found by reference, the prepared MDE document, column sizes, transport units.</summary>
Public Class HelperTests
    Inherits BuildTestBase

    ''' <summary>
    ''' The row is a target document that is already processed. With the fifth argument False only
    ''' open ones count, so it is missed; with True it is found. The optional MDE type filter and
    ''' the reference type "EK" must both match as well.
    ''' </summary>
    <Fact>
    Public Sub TargetDocumentIsFoundOpenOnlyUnlessAllStatesAndByType()
        Ausfuehren("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, IstSollBeleg, IstVerarbeitet, ReferenzBelID, ReferenzTyp) VALUES (1, 'OL', 1, 1, 'KO', -1, -1, 500, 'VK')")
        Dim f As New MdeBasicFunctions()

        Assert.False(f.gbMdeSollbelegExist(Man, 500, "VK", False, False))
        Assert.True(f.gbMdeSollbelegExist(Man, 500, "VK", False, True))
        Assert.True(f.gbMdeSollbelegExist(Man, 500, "VK", False, True, "KO"))
        Assert.False(f.gbMdeSollbelegExist(Man, 500, "VK", False, True, "NF"))
        Assert.False(f.gbMdeSollbelegExist(Man, 500, "EK", False, True))
    End Sub

    ''' <summary>
    ''' Two A100 lines are merged into one of 2 + 3 = 5, and the four lines become two. Position 4
    ''' is found through its reference row (VK, 500). The loaded document keeps all four positions,
    ''' so preparing leaves it untouched.
    ''' </summary>
    <Fact>
    Public Sub PreparedDocumentMergesEqualLinesAndReferencesPickLines()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2", "A100 3", "B200 0", "C300 1")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID, ReferenzBelID, ReferenzTyp) VALUES (1, 'MDE01', 7, 1001, 4, 9, 500, 'VK')")
        Dim beleg = Laden()
        Dim helper As New MdeBelegHelper()
        helper.Initialize(Man, beleg, True)

        helper.gPrepareMdeBeleg()

        Dim zeilen = helper.oVorbereiteterMdeBeleg.oMdePositionen
        Assert.Equal(2, zeilen.Count)
        Assert.Equal(5D, CType(helper.GetRealObject().VorbereiteterMdeBeleg.MdePositionen(0), belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition).MengeBasis)
        Assert.Equal(4, helper.GetRealObject().GetMdePositionenByReferenz(beleg.GetRealObject(), "VK", 500).Single().MdeBelPosId)
        Assert.Equal(4, beleg.oMdePositionen.Count)
    End Sub

    ''' <summary>
    ''' Empfaenger holds 50 characters: 50 passes and 51 reports an overrun whose message names the
    ''' limit. With the last flag True, the overrun throws instead of returning.
    ''' </summary>
    <Fact>
    Public Sub ValueLongerThanTheColumnIsReportedOrThrown()
        Dim f As New MdeBasicFunctions()
        Dim fehler = ""

        Assert.False(f.gbOverFieldSize(Man, "abaMdeBelege", "Empfaenger", New String("x"c, 50), fehler, False))
        Assert.True(f.gbOverFieldSize(Man, "abaMdeBelege", "Empfaenger", New String("x"c, 51), fehler, False))
        Assert.Contains("50", fehler)
        Assert.Throws(Of Sagede.OfficeLine.Shared.OfficeLineException)(Function() f.gbOverFieldSize(Man, "abaMdeBelege", "Empfaenger", New String("x"c, 51), fehler, True))
    End Sub

    ''' <summary>
    ''' Creating an existing unit again returns False. Closing sets IstGeschlossen to -1, and
    ''' closing an unknown unit returns False.
    ''' </summary>
    <Fact>
    Public Sub TransportUnitIsCreatedOnceAndClosed()
        Dim f As New MdeBasicFunctions()
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()

        Assert.True(f.gbTransporteinheitErstellen(Man, "LKW-7", 0, "B-XY 1", "Meier", errors))
        Assert.False(f.gbTransporteinheitErstellen(Man, "LKW-7", 0, "B-XY 1", "Meier", errors))
        Assert.True(CBool(f.gbTransporteinheitExist(Man, "LKW-7")))
        Assert.True(f.gbTransporteinheitSchliessen(Man, "LKW-7", errors))
        Assert.False(f.gbTransporteinheitSchliessen(Man, "LKW-8", errors))

        Assert.Equal(-1, CInt(Wert("SELECT IstGeschlossen FROM abaTransporteinheiten WHERE Transporteinheit = 'LKW-7' AND Fahrer = 'Meier'")))
    End Sub

    ''' <summary>
    ''' Pallet entry is on for a document code only when a behaviour row exists for it; VVL has one,
    ''' VRE none.
    ''' </summary>
    <Fact>
    Public Sub PalletEntryFollowsThePalletEngineBehaviourOfTheDocumentKind()
        Ausfuehren("INSERT INTO abaPalettenVerhalten (Mandant, EventType, Kennzeichen) VALUES (1, 1, 'VVL')")
        Dim f As New MdeBasicFunctions()

        Assert.True(f.gbHatPalettenverwaltung())
        Assert.True(f.gbBelegartMitPalettenErfassung2(Man, "VVL"))
        Assert.False(f.gbBelegartMitPalettenErfassung2(Man, "VRE"))
    End Sub

    ''' <summary>
    ''' Each originator keeps one date: the later set replaces the earlier for "Nachfuellen". A key
    ''' never set yields Date.MinValue.
    ''' </summary>
    <Fact>
    Public Sub AutomaticProcessingDateIsKeptPerOriginatorAndReplaced()
        Dim f As New MdeBasicFunctions()
        f.gSetDatumAutomatischeVerarbeitung(Man, "Nachfuellen", #12/1/2026#)
        f.gSetDatumAutomatischeVerarbeitung(Man, "Nachfuellen", #12/14/2026#)
        f.gSetDatumAutomatischeVerarbeitung(Man, "Umlagern", #12/10/2026#)

        Assert.Equal(#12/14/2026#, f.gdtGetDatumAutomatischeVerarbeitung(Man, "Nachfuellen"))
        Assert.Equal(Date.MinValue, f.gdtGetDatumAutomatischeVerarbeitung(Man, "Inventur"))
    End Sub

    ''' <summary>
    ''' Document and position errors are joined with CrLf into one entry. The repeated overwriting
    ''' save replaces it, so only one row has the joined text. The third call, with both flags off,
    ''' adds a second entry with different text, giving two.
    ''' </summary>
    <Fact>
    Public Sub ErrorsOfDocumentAndPositionsAreSavedAsOneProtocolEntryReplacedOnOverwrite()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        Dim beleg = Laden()
        beleg.GetRealObject().Errors.AppendError(1, "Empfänger fehlt")
        beleg.GetRealObject().MdePositionenAll(0).Errors.AppendError(2, "Artikel gesperrt")

        Assert.True(beleg.bSaveFehler(True, True))
        Assert.True(beleg.bSaveFehler(True, True))
        Assert.True(beleg.bSaveFehler(False, False))

        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM abaMdeProtokoll WHERE ProtokollTyp = 3 AND MdeBelID = 1001")))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM abaMdeProtokoll WHERE FehlerText = @p0", "Empfänger fehlt" & vbCrLf & "Artikel gesperrt")))
    End Sub

    ''' <summary>
    ''' The last argument of Add is the key. Removing "A" leaves only the entry added under "B".
    ''' </summary>
    <Fact>
    Public Sub ProtocolEntryIsFoundAndRemovedByTheKeyItWasAddedWith()
        Dim protokoll As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeProtokoll()
        protokoll.Add("MDE01", 7, "1001", "Lieferschein", "VL", "", 0D, 0D, 0, 0, "D10000", "", 2026S, Date.Today, 0, "", "VVL", "", "erster", "A")
        protokoll.Add("MDE01", 7, "1002", "Lieferschein", "VL", "", 0D, 0D, 0, 0, "D10000", "", 2026S, Date.Today, 0, "", "VVL", "", "zweiter", "B")
        Assert.Equal("zweiter", protokoll.ItemByKey("B").sFehlerText)
        protokoll.RemoveByKey("A")
        Assert.Equal("zweiter", Assert.Single(protokoll.Cast(Of belteBex.MdeProtokollItem)()).sFehlerText)
    End Sub

End Class
