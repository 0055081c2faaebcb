Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>
''' Helpers of the engine the facade hands on: accounts between the company's and the MDE format, recipients of
''' transactions and of an MDE document, stock direction of MDE types, print processes, production order originators,
''' serial numbers put into pallets and the freight note of a sales document.
''' </summary>
Public Class EngineFunctionTests
    Inherits BuildTestBase

    ''' <summary>The company's accounts begin with 1 (customers) and 7 (suppliers).</summary>
    Private Sub Kennungen()
        Ausfuehren("INSERT INTO HostProperties (Mandant, PropertyId, Wert) VALUES (1, 250000011, '1'), (1, 250000012, '7')")
    End Sub

    ''' <summary>
    ''' Kennungen must run first, since the conversion takes its two prefixes from those rows.
    ''' Worked example: "110000" to MDE gives "D10000" (leading 1 becomes D), "770001" gives
    ''' "K70001" (leading 7 becomes K), and the False calls turn them back. "X5" starts with neither
    ''' prefix and passes through unchanged either way. The same '7' row also comes back as the
    ''' supplier identifier of MdeEnum.
    ''' </summary>
    <Fact>
    Public Sub AccountIsConvertedBetweenTheCompanysAndTheMdeIdentifiersBothWays()
        Kennungen()
        Dim f As New MdeBasicFunctions()

        Assert.Equal("D10000", f.gsKonvertMdeKonto(Man, "110000", True))
        Assert.Equal("K70001", f.gsKonvertMdeKonto(Man, "770001", True))
        Assert.Equal("110000", f.gsKonvertMdeKonto(Man, "D10000", False))
        Assert.Equal("770001", f.gsKonvertMdeKonto(Man, "K70001", False))
        Assert.Equal("X5", f.gsKonvertMdeKonto(Man, "X5", True))
        Assert.Equal("7", New MdeEnum().MDE_KONTOART_IDENT_KREDITOR_OL(Man))
    End Sub

    ''' <summary>
    ''' With no company rows the text comes back exactly as passed in. Once the rows are in place,
    ''' the first two placeholders take the stored names.
    ''' </summary>
    <Fact>
    Public Sub ShippingUnitNamesOfTheCompanyReplaceThePlaceholdersOnlyWhenTheFirstIsSet()
        Dim f As New MdeBasicFunctions()
        Const text As String = "$Versandeinheit$ / $Versandeinheiten$ / $Mischpalette$ / $Mischpaletten$"

        Assert.Equal(text, f.gsMdeReplaceBezVersandeinheit(Man, text))
        ' The third row stores an empty value. The expected text shows the two mixed-pallet
        ' placeholders then become their plain words, rather than staying placeholders or going
        ' empty.
        Ausfuehren("INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Wert) VALUES (1, 250203712, 0, 'Colli'), (1, 250203713, 0, 'Collis'), (1, 250203716, 0, '')")
        Assert.Equal("Colli / Collis / Mischpalette / Mischpaletten", f.gsMdeReplaceBezVersandeinheit(Man, text))
    End Sub

    ''' <summary>
    ''' Sales and purchase transactions are separate tables, so the same VorID 500 yields a
    ''' different recipient per side. An unknown VorID (501) gives an empty string, not an error.
    ''' </summary>
    <Fact>
    Public Sub RecipientOfASalesAndOfAPurchaseTransaction()
        Ausfuehren("INSERT INTO KHKVKVorgaenge (Mandant, VorID, A0Empfaenger) VALUES (1, 500, 'D10000')")
        Ausfuehren("INSERT INTO KHKEKVorgaenge (Mandant, VorID, A0Empfaenger) VALUES (1, 500, 'K70001')")
        Dim f As New MdeBasicFunctions()

        Assert.Equal("D10000", f.gsVorgangVkGetEmpfaenger(Man, 500))
        Assert.Equal("K70001", f.gsVorgangEkGetEmpfaenger(Man, 500))
        Assert.Equal("", f.gsVorgangVkGetEmpfaenger(Man, 501))
    End Sub

    ''' <summary>
    ''' bSetKonto takes the MDE form of the account, converts it with the prefixes and looks it up
    ''' in KHKKontokorrent. "K70001" fills recipient and matchcode. "K70002" is refused (its row is
    ''' IstGesperrt -1), and "D10000" is refused because it is a customer account on a purchase
    ''' document. Each refusal adds one entry, giving the count of 2.
    ''' </summary>
    <Fact>
    Public Sub PurchaseDocumentTakesASupplierAccountByAccountTransactionOrOrder()
        Kennungen()
        Seed("WE", "IstEKBeleg", "EWE", "", "A100 1")
        Ausfuehren("INSERT INTO KHKKontokorrent (Mandant, Kto, KtoArt, Matchcode, IstGesperrt) VALUES (1, '770001', 'K', 'Farbwerk Nord', 0), (1, '770002', 'K', 'Altlieferant', -1), (1, '110000', 'D', 'Kunde', 0)")
        Ausfuehren("INSERT INTO KHKEKVorgaenge (Mandant, VorID, A0Empfaenger) VALUES (1, 500, '770001')")
        Dim beleg = Laden()

        Assert.True(beleg.bSetKonto("K70001"))
        Assert.Equal("770001", beleg.sEmpfaenger)
        Assert.Equal("Farbwerk Nord", beleg.sMatchcode)
        Assert.False(beleg.bSetKonto("K70002"))
        Assert.False(beleg.bSetKonto("D10000"))
        Assert.Equal(2, beleg.oErrors.Count)
        ' The recipient is cleared so the value asserted after bSetEmpfaenger must come from
        ' transaction 500's A0Empfaenger, not from the account set before.
        beleg.sEmpfaenger = ""
        Assert.True(beleg.bSetEmpfaenger("500"))
        Assert.Equal(500, beleg.lVorgangID)
        Assert.Equal("770001", beleg.sEmpfaenger)
        ' With a slash, the number before it is taken as lFaBelID (12 here), not as a transaction
        ' id.
        Assert.True(beleg.bSetEmpfaenger("12/770001"))
        Assert.Equal(12, beleg.lFaBelID)
    End Sub

    ''' <summary>
    ''' The direction is the Bestandswirkung of the type as a Short: +1 for receipt WE, -1 for issue
    ''' VL. A type without a row gives 0 instead of failing.
    ''' </summary>
    <Fact>
    Public Sub StockDirectionOfAReceiptAndAnIssueType()
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bestandswirkung) VALUES ('WE', 1), ('VL', -1)")
        Dim f As New MdeBasicFunctions()

        Assert.Equal(1S, f.gnBelegartLagerbewegungsrichtung(Man, "WE"))
        Assert.Equal(-1S, f.gnBelegartLagerbewegungsrichtung(Man, "VL"))
        Assert.Equal(0S, f.gnBelegartLagerbewegungsrichtung(Man, "XX"))
    End Sub

    ''' <summary>
    ''' A process is matched on both document code and entry kind: "EWE" exists only with
    ''' Erfassungsart 1, so asking with the sales kind gives 0. From MDE type "WE", the lookup goes
    ''' through its StandardBelegartKennzeichen "EWE" to process 12. gbCheckDruckprozess compares
    ''' the process's Drucktyp (1 for process 11), so 1 passes and 2 fails.
    ''' </summary>
    <Fact>
    Public Sub PrintProcessOfTheDocumentKindIsFoundCheckedAndMissingOnesReported()
        Ausfuehren("INSERT INTO HostDruckprozesse (Mandant, DruckprozessID, Drucktyp, Erfassungsart, Belegkennzeichen) VALUES (1, 11, 1, 0, 'VLI'), (1, 12, 1, 1, 'EWE')")
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, IstEKBeleg, StandardBelegartKennzeichen) VALUES ('WE', -1, 'EWE'), ('VL', 0, 'VLI')")
        Ausfuehren("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, BelegKennzeichen, ZielbelegDrucken) VALUES (1, 'MDE01', 1, 1, 'VL', 'VLI', -1), (1, 'MDE01', 1, 2, 'VL', 'VRE', -1), (1, 'MDE01', 1, 3, 'VL', 'VGS', 0)")
        Dim f As New MdeBasicFunctions()
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()

        Assert.Equal(11, f.glDruckprozessOL(Man, "VLI", "", OLAbfITool90.AbfErfassungsart.olVerkauf, False))
        Assert.Equal(12, f.glDruckprozessOL(Man, "EWE", "", OLAbfITool90.AbfErfassungsart.olEinkauf, False))
        Assert.Equal(0, f.glDruckprozessOL(Man, "EWE", "", OLAbfITool90.AbfErfassungsart.olVerkauf, False))
        Assert.Equal(12, f.glDruckprozessOLFromMdeBelegart(Man, "WE", "", 2S, ""))
        Assert.True(f.gbCheckDruckprozess(Man, 11, 1S, False))
        Assert.False(f.gbCheckDruckprozess(Man, 11, 2S, False))
        ' Only MDE documents with ZielbelegDrucken set are checked. VLI has a process and VGS does
        ' not print, so only VRE lacks one, giving exactly one error naming it.
        Assert.False(f.gbCheckDruckprozesse(Man, True, errors))
        Assert.Equal(1, errors.Count)
        Assert.Contains("VRE", errors.GetRealObject().GetDescriptionSummary())
    End Sub

    <Fact>
    Public Sub ProductionOrderOriginatorOfTheTypeAndFeedbackTypeName()
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge, VerursacherTyp, VerursacherID) VALUES (1, 55, 'T120', 10, 'VK', 9001)")
        Dim f As New MdeBasicFunctions()

        ' The originator id is returned only when the asked type matches the order's
        ' VerursacherTyp. Order 55 is "VK", so "FA" yields 0.
        Assert.Equal(9001, f.glFaGetVerursacherID(Man, 55, "VK"))
        Assert.Equal(0, f.glFaGetVerursacherID(Man, 55, "FA"))
        Assert.Equal("Stillstand", f.gsPPSRueckmeldungstypBezeichnung(belteBex.PPS_RUECK_TYPEN.PPS_RUECK_TYP_SS))
    End Sub

    ''' <summary>
    ''' Position 1 sits on one pallet, position 2 on two. SN-1 is already on pallet …015, so after
    ''' the call that pallet holds SN-1 and SN-2 exactly once each (count 2, not 3). SN-3 is not
    ''' written, because its position spans two pallets. That case leaves the single error and makes
    ''' the call return False.
    ''' </summary>
    <Fact>
    Public Sub SerialNumbersGoOnceIntoThePalletOfTheirPositionButNotOntoSeveral()
        Seed("WS", "IstVKBeleg", "VLI", "", "S100 2", "S200 1")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenzPal (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, Versandeinheit, Belegjahr, StID) VALUES" &
                   " (1, 'MDE01', 7, 1001, 1, 1, 340012340000000015, 2026, 1), (1, 'MDE01', 7, 1001, 2, 1, 340012340000000022, 2026, 1), (1, 'MDE01', 7, 1001, 2, 2, 340012340000000039, 2026, 1)")
        Ausfuehren("INSERT INTO abaMdeBelegePositionenReferenzSN (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosSnID, Seriennummer) VALUES" &
                   " (1, 'MDE01', 7, 1001, 1, 1, 'SN-1'), (1, 'MDE01', 7, 1001, 1, 2, 'SN-2'), (1, 'MDE01', 7, 1001, 2, 1, 'SN-3')")
        Ausfuehren("INSERT INTO abaPalettenPosSerienNr (Mandant, Versandeinheit, Belegjahr, StID, Seriennummer) VALUES (1, 340012340000000015, 2026, 1, 'SN-1')")
        Dim beleg = Laden()

        Assert.False(beleg.bSeriennummernInPalettenEinfuegen(0))

        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM abaPalettenPosSerienNr WHERE Versandeinheit = 340012340000000015 AND StID = 1 AND Seriennummer IN ('SN-1', 'SN-2')")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaPalettenPosSerienNr WHERE Seriennummer = 'SN-3'")))
        Assert.Equal(1, beleg.oErrors.Count)
    End Sub

    ''' <summary>
    ''' Document 700 has three sales-kind references (Erfassungsart 0) but only two distinct
    ''' pallets; …015 appears with StID 1 and 2. The job writes two print rows for that kind, so
    ''' lines of one pallet collapse into one row.
    ''' </summary>
    <Fact>
    Public Sub FreightNoteIsAPrintJobOfThePalletsTheSalesDocumentMoved()
        Ausfuehren("INSERT INTO abaPalettenReferenzen (Mandant, ReferenzTyp, ReferenzID, ReferenzPosID, Erfassungsart, Versandeinheit, Belegjahr, StID, Charge, MengeBasis, PlatzID) VALUES" &
                   " (1, 1, 700, 1, 0, '340012340000000015', 2026, 1, '', 5, 0), (1, 1, 700, 2, 0, '340012340000000015', 2026, 2, '', 3, 0)," &
                   " (1, 1, 700, 3, 0, '340012340000000022', 2026, 1, '', 4, 0), (1, 1, 700, 1, 1, '340012340000000039', 2026, 1, '', 2, 0)")
        Dim helper As New MdeMdeFrachtzettelHelper()
        helper.InitializeAbf(Man, 700)

        helper.PrepareFrachtzettel()

        Assert.NotEqual(0, helper.lJobID)
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM abaPalettenDruck WHERE DruckJobID = @p0 AND BelID = 700 AND Erfassungsart = 0", helper.lJobID)))
        Assert.Equal(0, helper.oErrors.Count)
        ' The helper is reused for document 701, which has no references. The job id falls back to
        ' 0 and one error is reported.
        helper.InitializeAbf(Man, 701)
        helper.PrepareFrachtzettel()
        Assert.Equal(0, helper.lJobID)
        Assert.Equal(1, helper.oErrors.Count)
    End Sub

    <Fact>
    Public Sub MdeFolderIsTheSharedFolderOfTheNewestErpVersionAndEmptyWithoutTheKey()
        ' Mono keeps HKEY_LOCAL_MACHINE in files under this folder; nothing else here reads the registry.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Path.Combine(IO.Path.GetTempPath(), "mde-registry-" & Guid.NewGuid().ToString("N")))
        ' The registry folder is new, so the key does not exist yet and the path comes back empty.
        Dim f As New MdeBasicFunctions()
        Assert.Equal("", f.gsMDEPfad(Man))

        Using ol = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Sage\Office Line")
            ol.CreateSubKey("9.0").SetValue("Root", "/opt/ol90")
            ol.CreateSubKey("10.0").SetValue("Root", "/opt/ol100")
        End Using
        ' "10.0" wins over "9.0", so versions are ordered numerically, not as text (where "9.0"
        ' would sort last). "\Shared" is appended with a backslash whatever separator the stored
        ' root uses.
        Assert.Equal("/opt/ol100\Shared", f.gsMDEPfad(Man))
    End Sub

End Class
