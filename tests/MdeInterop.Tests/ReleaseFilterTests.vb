Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>
''' Batch release (MdeBelegConverterAbf): which MDE documents a release picks and the sales document it builds
''' from each; the converter starts behind the refused licence.
''' </summary>
Public Class ReleaseFilterTests
    Inherits BuildTestBase

    ''' <summary>
    ''' Seeds one MDE document and its positions. Extra header columns come from spalten through
    ''' BuildTestBase.Spalten: its first two items extend the column and value lists, and its third
    ''' supplies the parameter values. Each position gets a PosIndex equal to its id, counted from
    ''' 1, and quantity 2.
    ''' </summary>
    Private Sub Beleg(belId As Integer, machineId As String, kennzeichen As String, empfaenger As String, spalten As String, ParamArray positionen As String())
        Dim k = BuildTestBase.Spalten(spalten, machineId, belId, kennzeichen, empfaenger)
        Ausfuehren("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, BelegKennzeichen, Empfaenger, Belegdatum" & k.Item1 &
                   ") VALUES (1, @p0, 7, @p1, @p2, 'VVL', @p3, '2026-12-14'" & k.Item2 & ")", k.Item3)
        For i = 0 To positionen.Length - 1
            Ausfuehren("INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Menge, MengeBasis, Mengeneinheit) VALUES (1, @p0, 7, @p1, @p2, @p2, @p3, 2, 2, 'Stk')",
                       machineId, belId, i + 1, positionen(i))
        Next
    End Sub

    ''' <summary>
    ''' Registers the VL, WE and LB types, then initializes the converter for the requested one.
    ''' bInitialize returns False under the refused licence, so most tests call BelegeFreigeben on
    ''' the real object to run the release anyway.
    ''' </summary>
    Private Function Converter(Optional kennzeichen As String = "VL") As MdeBelegConverterAbf
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstVKBeleg) VALUES ('VL', 'Lieferschein', -1)")
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstEKBeleg) VALUES ('WE', 'Wareneingang', -1)")
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstLagerbewegung) VALUES ('LB', 'Umbuchung', -1)")
        Dim conv As New MdeBelegConverterAbf()
        Assert.False(conv.bInitialize(Man, 2026S, kennzeichen, OLAbfITool90.AbfErfassungsart.olVerkauf, belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES.MDE_BELEGFREIGABE_AUTO_IMPORT_AUTO, True,
                                      New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(New Sagede.OfficeLine.Wawi.Basic.Message()), New Sagede.OfficeLine.Interop90.ErrorCollection()))
        Return conv
    End Function

    Private Function Verarbeitet(belId As Integer) As Boolean
        ' IstVerarbeitet is stored as -1 for true, hence the comparison with 0.
        Return CInt(Wert("SELECT IstVerarbeitet FROM abaMdeBelege WHERE MdeBelID = @p0", belId)) <> 0
    End Function

    <Fact>
    Public Sub ReleasePicksOpenDocumentsOfTheTypeAndDeviceAndBuildsOneDocumentEach()
        Dim conv = Converter()
        Beleg(1001, "MDE01", "VL", "D10000", "", "A100", "B200")
        Beleg(1002, "MDE02", "VL", "D10000", "", "A100")
        Beleg(1003, "MDE01", "VL", "D10000", "IstVerarbeitet=-1", "A100")
        Beleg(1004, "MDE01", "VL", "D10000", "IstSollBeleg=-1", "A100")
        Beleg(1005, "MDE01", "WE", "D10000", "", "A100")
        Beleg(1006, "MDE01", "VL", "D20000", "", "C300")
        ' Of the six documents only 1001 passes every criterion. 1002 is on another device, 1003
        ' is already processed, 1004 has IstSollBeleg set, 1005 is of type WE and 1006 has another
        ' recipient. The last argument of BelegeFreigeben restricts the run to MDE01.
        conv.oFilter.Add("Empfaenger", "D10000")

        Assert.True(conv.GetRealObject().BelegeFreigeben("", belteBex.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_ALLE, "", True, "MDE01"))

        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelege")))
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKEKBelege")))
        Assert.True(Verarbeitet(1001))
        Assert.False(Verarbeitet(1002))
        Assert.False(Verarbeitet(1006))
        ' The one released document yields one print entry and one protocol row of type 1.
        Assert.Equal(1, conv.oPrintMdeBelege.Count)
        Assert.Equal(1001L, CLng(Wert("SELECT MdeBelID FROM abaMdeProtokoll WHERE ProtokollTyp = 1")))
    End Sub

    <Fact>
    Public Sub ReleasedDocumentsAreWalkedAsFacadeDocuments()
        Dim conv = Converter()
        Beleg(1001, "MDE01", "VL", "D10000", "", "A100")
        Assert.True(conv.GetRealObject().BelegeFreigeben("", belteBex.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_ALLE, "", True, "MDE01"))
        Assert.Equal({"1001"}, conv.oPrintMdeBelege.Cast(Of belteBex.MdeBeleg)().Select(Function(b) b.sMdeBelID))
    End Sub

    <Fact>
    Public Sub RefusedLicenceStopsTheReleaseAndNothingIsBuilt()
        Dim conv = Converter()
        Beleg(1001, "MDE01", "VL", "D10000", "", "A100")

        ' Unlike BelegeFreigeben on the real object, the facade entry point stops under the
        ' refused licence. It returns False, builds nothing and leaves the licence message in the
        ' errors.
        Assert.False(conv.bBelegFreigabeAbf("", belteBex.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_ALLE, "", True, ""))

        Assert.False(Verarbeitet(1001))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelege")))
        Assert.Contains("keine Lizenz", conv.GetRealObject().Errors.GetDescriptionSummary())
    End Sub

    <Fact>
    Public Sub IdListPicksOnlyListedOpenDocumentsAndPositionChoiceKeepsListedLines()
        Dim conv = Converter()
        Beleg(1001, "MDE01", "VL", "D10000", "", "A100")
        Beleg(1002, "MDE02", "VL", "D10000", "", "A100", "B200", "C300")
        Beleg(1003, "MDE01", "VL", "D10000", "IstVerarbeitet=-1", "A100")

        ' The id list is separated by semicolons. 1003 is listed but already processed and 1001 is
        ' open but not listed, so only 1002 is built. POS_AUSWAHL with "1,3" keeps positions 1 and
        ' 3 (A100, C300) and drops B200.
        Assert.True(conv.GetRealObject().BelegeFreigeben("1002;1003", belteBex.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_AUSWAHL, "1,3", False, ""))

        Assert.False(Verarbeitet(1001))
        Assert.True(Verarbeitet(1002))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelege")))
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen WHERE Artikelnummer = 'B200'")))
    End Sub

    <Fact>
    Public Sub DocumentHeldByAnotherUserStaysOpenAndIsLoggedAsError()
        Dim conv = Converter()
        Beleg(1001, "MDE01", "VL", "D10000", "InBearbeitung=Kollege", "A100")
        Beleg(1002, "MDE01", "VL", "D10000", "", "A100")

        ' The run returns False because 1001 is held by another user, yet it goes on with 1002.
        ' The failure is logged as protocol type 3 under the same job id as the rest of the run.
        Assert.False(conv.GetRealObject().BelegeFreigeben("", belteBex.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_ALLE, "", True, ""))

        Assert.False(Verarbeitet(1001))
        Assert.True(Verarbeitet(1002))
        Assert.Equal(1001L, CLng(Wert("SELECT MdeBelID FROM abaMdeProtokoll WHERE ProtokollTyp = 3")))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(DISTINCT JobID) FROM abaMdeProtokoll")))
    End Sub

    <Fact>
    Public Sub StockTypeRunsThroughItsBuildEngineWhichTheRefusedLicenceStops()
        Dim conv = Converter("LB")
        Beleg(1001, "MDE01", "LB", "", "", "A100")

        ' LB documents go to their own build engine. Its licence refusal is written to the
        ' protocol as type 3, no stock booking is made and the document stays open.
        Assert.False(conv.GetRealObject().BelegeFreigeben("", belteBex.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_ALLE, "", True, ""))

        Assert.False(Verarbeitet(1001))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKLagerplatzbuchungen")))
        Assert.Contains("not licensed", CStr(Wert("SELECT FehlerText FROM abaMdeProtokoll WHERE ProtokollTyp = 3")))
    End Sub

End Class
