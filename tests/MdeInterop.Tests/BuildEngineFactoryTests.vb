''' <summary>The build engine for an MDE document by its type (MdeBuildEngineFactory) and the licence check in front of it.</summary>
Public Class BuildEngineFactoryTests
    Inherits BuildTestBase

    ''' <summary>
    ''' The factory's bInitialize answers True even behind the refused licence, and its real object
    ''' carries the engine picked for the type.
    ''' </summary>
    Private Function Engine(errors As Sagede.OfficeLine.Interop90.ErrorCollection) As belnetor.OfficeLine.Wawi.MDE.MdeBuildEngine
        Dim facade As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildEngineFactory()
        Assert.True(facade.bInitialize(Man, 2026S, Laden(), errors, True))
        Return DirectCast(facade.GetRealObject(), belnetor.OfficeLine.Wawi.MDE.MdeBuildEngine)
    End Function

    <Fact>
    Public Sub TypeFlagsPickTheEngineAndTheRefusedLicenceStopsTheBuild()
        Ausfuehren("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'A100', 0, 10, 5)")
        ' A transfer of 3 from bin 10, which holds 5, to bin 20.
        Seed("LU", "IstLagerUmbuchung", "LU", "", "A100 3 HerkunftsLPKennung=10 ZielLPKennung=20")
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Dim e = Engine(errors)
        ' The IstLagerUmbuchung flag selects the stock-booking engine.
        Assert.IsType(Of belnetor.OfficeLine.Wawi.MDE.MdeBuildLager)(e.Engine)
        e.Prepare()
        e.Execute()
        ' The refused licence shows at Execute: errors are reported, no result is produced, no
        ' booking is written and the document stays unprocessed.
        Assert.True(errors.Count > 0)
        Assert.Equal(0, e.BelegResults.Count)
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKLagerplatzbuchungen")))
        Assert.False(Verarbeitet())
    End Sub

    <Fact>
    Public Sub TypeWithoutFlagsIsASalesOrPurchaseDocument()
        ' With only IstVKBeleg set, the sales/purchase document engine is selected.
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 3")
        Assert.IsType(Of belnetor.OfficeLine.Wawi.MDE.MdeBuildAbfBelege)(Engine(New Sagede.OfficeLine.Interop90.ErrorCollection()).Engine)
    End Sub

End Class
