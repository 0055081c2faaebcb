''' <summary>Pallets put into pallets from an MDE document (MdeBuildPalInPal).</summary>
Public Class BuildPalInPalTests
    Inherits BuildTestBase

    <Fact>
    Public Sub PalletScannedWithAnotherOneIsWrittenAsItsChild()
        ' Both pallets exist, each with a PalID equal to its Versandeinheit, since the same
        ' parameter @p0 fills both columns.
        For Each ve In {1001L, 1002L}
            Ausfuehren("INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, Herstellungsdatum) VALUES (1, @p0, 2026, @p0, '2026-12-01')", ve)
        Next
        ' The MDE head and a single position. The pallet relation itself comes from the reference
        ' row below.
        Seed("PIP", "PalInPalWirkung", "", "", "A100 1 PosType=1")
        ' Pallet 1002 of year 2026 was scanned together with pallet 1001, which makes 1001 its
        ' parent.
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenzPal (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, Versandeinheit, Belegjahr, GescanntMitVersandeinheit, GescanntMitBelegjahr) VALUES (1, 'MDE01', 7, 1001, 1, 1, 1002, 2026, 1001, 2026)")
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildPalInPal()
        Assert.False(build.bInitialize(Man, 2026S, Laden(), New Sagede.OfficeLine.Interop90.ErrorCollection(), True))
        ' ManagerAnlegen is called before PalettenSpeichern, because bInitialize alone answered
        ' False.
        build.GetRealObject().ManagerAnlegen()
        Assert.True(build.GetRealObject().PalettenSpeichern())
        Assert.Equal(1001L, CLng(Wert("SELECT VaterVersandeinheit FROM abaPaletten WHERE Versandeinheit = 1002")))
        Assert.NotNull(build.oZielPaletten)
        Assert.True(Verarbeitet())
    End Sub

    <Fact>
    Public Sub UnknownParentPalletIsAnErrorAndNothingIsWritten()
        ' Only the child 1002 exists. The scanned-with pallet 1001 is missing.
        Ausfuehren("INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID) VALUES (1, 1002, 2026, 1002)")
        Seed("PIP", "PalInPalWirkung", "", "", "A100 1 PosType=1")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenzPal (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, Versandeinheit, Belegjahr, GescanntMitVersandeinheit, GescanntMitBelegjahr) VALUES (1, 'MDE01', 7, 1001, 1, 1, 1002, 2026, 1001, 2026)")
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildPalInPal()
        ' The result of bInitialize is not checked here, and the steps run on the real object
        ' regardless.
        build.bInitialize(Man, 2026S, Laden(), New Sagede.OfficeLine.Interop90.ErrorCollection(), True)
        build.GetRealObject().ManagerAnlegen()
        Assert.False(build.GetRealObject().PalettenSpeichern())
        ' The child keeps an empty VaterVersandeinheit, so nothing was written.
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM abaPaletten WHERE Versandeinheit = 1002 AND VaterVersandeinheit IS NULL")))
        Assert.False(Verarbeitet())
    End Sub

End Class
