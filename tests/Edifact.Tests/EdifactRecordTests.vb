''' <summary>
''' The host's part for each EDIFACT message library: records and lists are created by ProgId and
''' used through their type-library interfaces, as the converter does.
''' </summary>
Public Class EdifactRecordTests

    ''' <summary>
    ''' Builds the object through the host's ProgId factory and casts it to the type-library
    ''' interface; the cast throws if the object does not implement T.
    ''' </summary>
    Private Shared Function Create(Of T)(progId As String) As T
        Return CType(Sagede.OfficeLine.Interop.ComObjectFactory.CreateObject(progId), T)
    End Function

    ''' <summary>Value of one user-defined field, read from the collection the host gets.</summary>
    Private Shared Function UserField(fields As OLSysIInterop90.UserPropertyCollection, name As String) As Object
        ' Unwraps the collection with GetRealObject and reads the value of the field with that
        ' name. It only works when the collection the host receives is an Interop90
        ' UserPropertyCollection; any other type fails the DirectCast.
        Return DirectCast(fields, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject()(name).Value
    End Function

    ''' <summary>
    ''' Enumerates through the non-generic IEnumerable, the way a COM client sees the list, and
    ''' casts each element to the record interface.
    ''' </summary>
    Private Shared Function Walk(Of T)(list As Object) As List(Of T)
        Return DirectCast(list, IEnumerable).Cast(Of T)().ToList()
    End Function

    <Fact>
    Public Sub Invoice_RG130_TextsStayInListAfterRemove()
        Dim first = Create(Of abaIEdifactRI90.EDI_RG130)("abaIEdifactRI90.EDI_RG130")
        first.TextCode = "SUR" : first.Text1 = "Erster Text"
        Dim second = Create(Of abaIEdifactRI90.EDI_RG130)("abaIEdifactRI90.EDI_RG130")
        second.TextCode = "AAI" : second.Text1 = "Zweiter Text"
        second.UserDefinedProperty("USER_Hinweis") = "H2"
        Dim list = Create(Of abaIEdifactRI90.EDI_RG130col)("abaIEdifactRI90.EDI_RG130col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        Assert.Equal("AAI", list.Item(0).TextCode)
        Assert.Equal("Zweiter Text", list.Item(0).Text1)
        Assert.Equal("H2", UserField(list.Item(0).UserProperties, "USER_Hinweis"))
        Assert.Equal({"Zweiter Text"}, Walk(Of abaIEdifactRI90.EDI_RG130)(list).Select(Function(r) r.Text1))
        first.Clear()
        Assert.Equal("", first.Text1)
    End Sub

    <Fact>
    Public Sub Remittance_ZA200_DocumentsStayInListAfterRemove()
        Dim first = Create(Of zalbeDex.EDI_ZA200)("zalbeDex.EDI_ZA200")
        first.ZA_DOKNR = "RE-1" : first.ZA_BETRAG1 = 10.5
        Dim second = Create(Of zalbeDex.EDI_ZA200)("zalbeDex.EDI_ZA200")
        second.ZA_DOKNR = "RE-2" : second.ZA_BETRAG1 = 20.25
        ' Here the user field is written through the Interop class EDI_ZA200 and read back through
        ' OLSysIInterop90._Stammdaten, not through the zalbeDex interface as the other tests do.
        DirectCast(second, belnetor.OfficeLine.Wawi.Edifact.ZA.Interop.EDI_ZA200).UserDefinedProperty("USER_Kostenstelle") = "K7"
        Dim list = Create(Of zalbeDex.EDI_ZA200Col)("zalbeDex.EDI_ZA200Col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        Assert.Equal("RE-2", list.Item(0).ZA_DOKNR)
        ' 10.5 and 20.25 are exact in binary floating point, so an exact Assert.Equal on Double is
        ' reliable.
        Assert.Equal(20.25, list.Item(0).ZA_BETRAG1)
        Assert.Equal("K7", UserField(DirectCast(list.Item(0), OLSysIInterop90._Stammdaten).UserProperties, "USER_Kostenstelle"))
        Assert.Equal({"RE-2"}, Walk(Of zalbeDex.EDI_ZA200)(list).Select(Function(r) r.ZA_DOKNR))
        first.Clear()
        Assert.Equal("", first.ZA_DOKNR)
        Assert.Equal(0.0, first.ZA_BETRAG1)
    End Sub

    <Fact>
    Public Sub Orders_BE200_LinesStayInListAfterRemove()
        Dim first = Create(Of seltaZo.EDI_BE200)("seltaZo.EDI_BE200")
        first.POS_NR = 1 : first.EAN_NR = "4000000000011"
        Dim second = Create(Of seltaZo.EDI_BE200)("seltaZo.EDI_BE200")
        second.POS_NR = 2 : second.EAN_NR = "4000000000028"
        second.UserDefinedProperty("USER_Lager") = "L2"
        Dim list = Create(Of seltaZo.EDI_BE200col)("seltaZo.EDI_BE200col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        ' POS_NR is a Short, hence the 2S and 0S literals.
        Assert.Equal(2S, list.Item(0).POS_NR)
        Assert.Equal("4000000000028", list.Item(0).EAN_NR)
        Assert.Equal("L2", UserField(list.Item(0).UserProperties, "USER_Lager"))
        Assert.Equal({"4000000000028"}, Walk(Of seltaZo.EDI_BE200)(list).Select(Function(r) r.EAN_NR))
        first.Clear()
        Assert.Equal(0S, first.POS_NR)
    End Sub

    <Fact>
    Public Sub SR120_PartiesStayInListAfterRemove()
        Dim first = Create(Of abaIEdifactSR90.EDI_SR120)("abaIEdifactSR90.EDI_SR120")
        first.ILN = "4012345000009" : first.NAME_1 = "Käufer"
        Dim second = Create(Of abaIEdifactSR90.EDI_SR120)("abaIEdifactSR90.EDI_SR120")
        second.ILN = "4012345000016" : second.NAME_1 = "Lieferant"
        second.UserDefinedProperty("USER_Gruppe") = "G1"
        Dim list = Create(Of abaIEdifactSR90.EDI_SR120col)("abaIEdifactSR90.EDI_SR120col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        Assert.Equal("Lieferant", list.Item(0).NAME_1)
        Assert.Equal("G1", UserField(list.Item(0).UserProperties, "USER_Gruppe"))
        ' The parties are told apart by ILN; only the second one, "Lieferant", remains.
        Assert.Equal({"4012345000016"}, Walk(Of abaIEdifactSR90.EDI_SR120)(list).Select(Function(r) r.ILN))
        first.Clear()
        Assert.Equal("", first.ILN)
    End Sub

    <Fact>
    Public Sub IO200_LinesStayInListAfterRemove()
        Dim first = Create(Of landeZa.EDI_IO200)("landeZa.EDI_IO200")
        first.IO_Positionsnummer = 10 : first.IO_EAN = "4000000000011"
        Dim second = Create(Of landeZa.EDI_IO200)("landeZa.EDI_IO200")
        second.IO_Positionsnummer = 20 : second.IO_EAN = "4000000000028"
        second.UserDefinedProperty("USER_Lager") = "L2"
        Dim list = Create(Of landeZa.EDI_IO200Col)("landeZa.EDI_IO200Col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        Assert.Equal(20, list.Item(0).IO_Positionsnummer)
        Assert.Equal("L2", UserField(list.Item(0).UserProperties, "USER_Lager"))
        Assert.Equal({"4000000000028"}, Walk(Of landeZa.EDI_IO200)(list).Select(Function(r) r.IO_EAN))
        first.Clear()
        Assert.Equal(0, first.IO_Positionsnummer)
    End Sub

    <Fact>
    Public Sub PurchaseOrder_BestPos_LinesStayInListAfterRemove()
        Dim first = Create(Of selviMex.EDI_BestPos)("selviMex.EDI_BestPos")
        first.BE_PosNr = "1" : first.BE_EAN = "4000000000011"
        Dim second = Create(Of selviMex.EDI_BestPos)("selviMex.EDI_BestPos")
        second.BE_PosNr = "2" : second.BE_EAN = "4000000000028"
        second.UserDefinedProperty("USER_Lager") = "L2"
        Dim list = Create(Of selviMex.EDI_BestPosCol)("selviMex.EDI_BestPosCol")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        ' BE_PosNr is a string, so Clear leaves it empty rather than 0.
        Assert.Equal("2", list.Item(0).BE_PosNr)
        Assert.Equal("L2", UserField(list.Item(0).UserProperties, "USER_Lager"))
        Assert.Equal({"4000000000028"}, Walk(Of selviMex.EDI_BestPos)(list).Select(Function(r) r.BE_EAN))
        first.Clear()
        Assert.Equal("", first.BE_PosNr)
    End Sub

    <Fact>
    Public Sub DispatchAdvice_IL200_LinesStayInListAfterRemove()
        Dim first = Create(Of selreLio.EDI_IL200)("selreLio.EDI_IL200")
        first.IL_PosNrAuftrag = 1 : first.IL_EAN = "4000000000011"
        Dim second = Create(Of selreLio.EDI_IL200)("selreLio.EDI_IL200")
        second.IL_PosNrAuftrag = 2 : second.IL_EAN = "4000000000028"
        second.UserDefinedProperty("USER_Lager") = "L2"
        Dim list = Create(Of selreLio.EDI_IL200Col)("selreLio.EDI_IL200Col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        Assert.Equal(2, list.Item(0).IL_PosNrAuftrag)
        Assert.Equal("L2", UserField(list.Item(0).UserProperties, "USER_Lager"))
        Assert.Equal({"4000000000028"}, Walk(Of selreLio.EDI_IL200)(list).Select(Function(r) r.IL_EAN))
        first.Clear()
        Assert.Equal(0, first.IL_PosNrAuftrag)
    End Sub

    <Fact>
    Public Sub StockReport_IV225_QuantitiesStayInListAfterRemove()
        Dim first = Create(Of selroDex.EDI_IV225)("selroDex.EDI_IV225")
        first.IV_Pos_Nr = 1 : first.IV_MENGE = "5"
        Dim second = Create(Of selroDex.EDI_IV225)("selroDex.EDI_IV225")
        second.IV_Pos_Nr = 2 : second.IV_MENGE = "7"
        second.UserDefinedProperty("USER_Lager") = "L2"
        Dim list = Create(Of selroDex.EDI_IV225col)("selroDex.EDI_IV225col")
        list.Add(first) : list.Add(second)
        list.Remove(0)

        Assert.Equal(1, list.Count())
        Assert.Equal(2, list.Item(0).IV_Pos_Nr)
        Assert.Equal("L2", UserField(list.Item(0).UserProperties, "USER_Lager"))
        ' IV_MENGE holds the quantity as text, so the remaining record yields "7".
        Assert.Equal({"7"}, Walk(Of selroDex.EDI_IV225)(list).Select(Function(r) r.IV_MENGE))
        first.Clear()
        Assert.Equal("", first.IV_MENGE)
    End Sub

    ''' <summary>
    ''' Indexes go to the .NET list unchanged (0-based, no shift from COM's 1-based count), so one
    ''' past the end fails there; vntUniversal knows no function at all.
    ''' </summary>
    <Fact>
    Public Sub List_IndexOutOfRange_And_UnsupportedFunction_Fail()
        Dim list = Create(Of zalbeDex.EDI_ZA250Col)("zalbeDex.EDI_ZA250Col")
        list.Add(Create(Of zalbeDex.EDI_ZA250)("zalbeDex.EDI_ZA250"))

        ' The list holds one record, so index 1 is past the end.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() list.Item(1))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() list.Remove(1))
        ' The failed Remove leaves the count at 1.
        Assert.Equal(1, list.Count())
        Dim params As Array = Nothing
        ' ThrowsAny is used because only the message is checked, not the exception type. The
        ' message carries the function number, 12.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() DirectCast(list, belnetor.OfficeLine.Wawi.Edifact.ZA.Interop.EDI_ZA250Col).vntUniversal(12, params))
        Assert.Equal("Nicht unterstützte Funktion 12!", ex.Message)
    End Sub

End Class
