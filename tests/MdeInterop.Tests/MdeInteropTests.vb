''' <summary>
''' SQL Server stand-in in this process with the host's and the MDE tables; an MDE delivery document is
''' seeded per test as the handheld saves it and turned into an ERP document through the belteBex facade.
''' </summary>
Public Class MdeInteropTests
    Inherits BuildTestBase

    ''' <summary>
    ''' Drives the build engine step by step through GetRealObject, because the facade's bInitialize
    ''' reports False under the refused licence. The order is: prepare, create the header, take over
    ''' each position, save, then set the MDE document's status. The flag decides whether positions
    ''' of the same article are merged.
    ''' </summary>
    Private Function Bauen(zusammenfassen As Boolean) As belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildAbfBelege
        Dim mdeBeleg As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg()
        mdeBeleg.bInitialize(Man, 2026S, "VL")
        ' Loads the document under the machine, session and document id that the seeded rows use
        ' (MDE01, 7, 1001).
        Assert.True(mdeBeleg.bLoad("MDE01", 7, "1001", belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildAbfBelege()
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Assert.False(build.bInitialize(Man, 2026S, mdeBeleg, errors, True))
        Dim engine = build.GetRealObject()
        Assert.True(belnetor.OfficeLine.Wawi.MDE.MdeBuildBase.Vorbereiten(engine.MdeBeleg, engine.Errors))
        Assert.True(engine.BelegAnlegen())
        For Each pos In engine.MdeBeleg.MdePositionen
            engine.PositionUebernehmen(pos, zusammenfassen)
        Next
        Assert.True(engine.BelegSpeichern())
        engine.BelegStatusSetzen(True)
        Return build
    End Function

    <Fact>
    Public Sub SalesDocumentBuiltFromMdeDocumentBehindRefusedLicence()
        ' The positions are article and quantity. With merging, A100 2 and A100 3 become one line
        ' of 5 next to B200, which gives the two lines and the quantity 5 checked below.
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2", "B200 1", "A100 3")
        Dim build = Bauen(True)
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
        Assert.Equal(5D, CDec(Wert("SELECT Menge FROM KHKVKBelegePositionen WHERE Artikelnummer = 'A100'")))
        Assert.Equal("D10000", CStr(Wert("SELECT A0Empfaenger FROM KHKVKBelege")))
        Assert.Equal(1, build.oMdeProtokoll.Count)
        Assert.True(Verarbeitet())
    End Sub

    <Fact>
    Public Sub PurchaseTypeAndLinesKeptApartWithoutMerge()
        ' A type flagged IstEKBeleg is built into the purchase tables. Without merging, the two
        ' A100 lines stay two lines.
        Seed("WE", "IstEKBeleg", "VVL", "", "A100 2", "A100 3")
        Bauen(False)
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKEKBelegePositionen")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
    End Sub

    <Fact>
    Public Sub ProcessedMdeDocumentIsNotBuiltAgain()
        Seed("VL", "IstVKBeleg", "VVL", "", "A100 2")
        Bauen(True)
        Dim mdeBeleg As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg()
        mdeBeleg.bInitialize(Man, 2026S, "VL")
        mdeBeleg.bLoad("MDE01", 7, "1001", belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0)
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildAbfBelege()
        build.bInitialize(Man, 2026S, mdeBeleg, New Sagede.OfficeLine.Interop90.ErrorCollection(), True)
        ' After the first build the same MDE document is loaded again, and Vorbereiten returning
        ' False is what keeps it from being built a second time.
        Assert.False(belnetor.OfficeLine.Wawi.MDE.MdeBuildBase.Vorbereiten(build.GetRealObject().MdeBeleg, build.GetRealObject().Errors))
    End Sub

    <Fact>
    Public Sub ErpDocumentBuiltForTheReferencedDocumentIsFoundByTypeAndReference()
        Seed("VL", "IstVKBeleg", "VVL", "ReferenzBelID=500", "A100 2")
        Dim protokoll = Bauen(True).oMdeProtokoll
        ' The protocol returned by the build is initialized and saved before glGetOLZielbelegID is
        ' asked for the target document.
        protokoll.bInitialize(Man)
        Assert.True(protokoll.bSave())
        Dim f As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBasicFunctions()

        Assert.Equal(CInt(Wert("SELECT BelID FROM KHKVKBelege")), CInt(f.glGetOLZielbelegID(Man, "VL", 500)))
        ' Another reference id or another document type yields 0, so the lookup matches on both
        ' the type and the reference.
        Assert.Equal(0, CInt(f.glGetOLZielbelegID(Man, "VL", 501)))
        Assert.Equal(0, CInt(f.glGetOLZielbelegID(Man, "WE", 500)))
    End Sub

End Class
