Imports ErwItem = belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem

''' <summary>047: serial numbers through the abaISerienNr90 facade.</summary>
<Collection("Produktion")>
Public Class SeriennummernTests

    Private ReadOnly f As ProduktionFixture

    Public Sub New(fixture As ProduktionFixture)
        f = fixture
        ' Number range for PUMPE: prefix P, five digits, last number 41; the guard keeps it to a
        ' single row.
        f.Ausfuehren("IF NOT EXISTS (SELECT 1 FROM abaSeriennummernNummernkreise WHERE Mandant = 1 AND Artikelnummer = 'PUMPE') INSERT INTO abaSeriennummernNummernkreise (Mandant, Artikelnummer, Praefix, Stellen, LetzteNummer) VALUES (1, 'PUMPE', 'P', 5, 41)")
    End Sub

    ''' <summary>
    ''' Builds a facade item from an article and an optional serial number, empty by default.
    ''' </summary>
    Private Function SnItem(artikel As String, Optional sn As String = "") As ErwItem
        Return New ErwItem() With {.sArtikelnummer = artikel, .sSeriennummer = sn}
    End Function

    <Fact>
    Public Sub GeneratedSerialNumberComesFromTheNumberRangeAndIsKept()
        Dim fn = f.Erzeugen(Of abaISerienNr90.SerienNrFunctions)("abaISerienNr90.SerienNrFunctions")
        Dim item = SnItem("PUMPE")
        ' The example shown before creating has to equal the number that is actually created.
        Dim beispiel = fn.gsCreateSeriennummerExample(f.Man, item, New Sagede.OfficeLine.Interop90.ErrorCollection())
        Dim neu = fn.goCreateSeriennummer(f.Man, item, "", False, New Sagede.OfficeLine.Interop90.ErrorCollection(), True)

        Assert.NotNull(neu)
        Assert.Equal(beispiel, DirectCast(neu, ErwItem).sSeriennummer)
        ' With prefix P and five digits, the number begins with P000.
        Assert.StartsWith("P000", beispiel)
        Assert.Equal(1, CInt(f.Wert("SELECT COUNT(*) FROM abaSeriennummern WHERE Artikelnummer = 'PUMPE' AND Seriennummer = @p0", beispiel)))
        ' Creating the number also adds one print row with IstProbe = 0.
        Assert.Equal(1, CInt(f.Wert("SELECT COUNT(*) FROM abaSerienNrDruck WHERE Seriennummer = @p0 AND IstProbe = 0", beispiel)))
        ' Once the number has been used, the next example differs; Nothing is accepted as the
        ' error collection.
        Assert.NotEqual(beispiel, fn.gsCreateSeriennummerExample(f.Man, item, Nothing))
    End Sub

    <Fact>
    Public Sub InsertingAKeptSerialNumberAgainIsRefused()
        Dim fn = f.Erzeugen(Of abaISerienNr90.SerienNrFunctions)("abaISerienNr90.SerienNrFunctions")
        Dim fehler As OLSysIInterop90.ErrorCollection = New Sagede.OfficeLine.Interop90.ErrorCollection()
        Assert.True(fn.gbInsertSeriennummer(f.Man, SnItem("VENTIL", "V-1"), fehler))
        ' The second insert of V-1 returns False and adds one error to the same collection.
        Assert.False(fn.gbInsertSeriennummer(f.Man, SnItem("VENTIL", "V-1"), fehler))
        Assert.Equal(1, DirectCast(fehler, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject().Count)
    End Sub

    <Fact>
    Public Sub LicensedVariantsAndLicenceQueriesAreRefusedByTheHost()
        Dim fn = f.Erzeugen(Of abaISerienNr90.SerienNrFunctions)("abaISerienNr90.SerienNrFunctions")
        Dim basic = f.Erzeugen(Of abaISerienNr90.BasicFunctions)("abaISerienNr90.BasicFunctions")
        Dim fehler = New Sagede.OfficeLine.Interop90.ErrorCollection()
        ' The licensed variants give Nothing or False, and the licence queries report no licence.
        Assert.Null(fn.goGenerateSeriennummer2(f.Man, abaIRueckBasic90.SECURITY_APPS.SECURITY_APP_SERIENNUMMERNVERWALTUNG, SnItem("PUMPE"), fehler))
        Assert.False(fn.gbInsertSeriennummer2(f.Man, abaIRueckBasic90.SECURITY_APPS.SECURITY_APP_SERIENNUMMERNVERWALTUNG, SnItem("PUMPE", "P-LIZ"), fehler))
        Assert.False(basic.gbHatLizenzSeriennummernverwaltung(f.Man))
        Assert.False(basic.gbHatLizenzPalettenverwaltungDlg(f.Man))
        ' P-LIZ was refused above, so it does not exist.
        Assert.False(basic.gbSeriennummerExist(f.Man, "PUMPE", 0, "P-LIZ"))
    End Sub

    <Fact>
    Public Sub LockWithPalletsCountsAndPalletCountIsReturned()
        Dim fn = f.Erzeugen(Of abaISerienNr90.SerienNrFunctions)("abaISerienNr90.SerienNrFunctions")
        fn.gbInsertSeriennummer(f.Man, SnItem("MOTOR", "M-7"), Nothing)
        For Each ve In {"340123450000000017", "340123450000000024"}
            ' Two pallets with FreigabeStatus 1 for 2026, each carrying serial number M-7.
            f.Ausfuehren("INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, FreigabeStatus) VALUES (1, @p0, 2026, 1, 1)", ve)
            f.Ausfuehren("INSERT INTO abaPalettenSeriennummern (Mandant, Versandeinheit, Belegjahr, Artikelnummer, Seriennummer) VALUES (1, @p0, 2026, 'MOTOR', 'M-7')", ve)
        Next
        Dim anzahl As Integer
        Dim fehler As OLSysIInterop90.ErrorCollection = Nothing
        ' The lock is applied with the pallets included; `anzahl` and `fehler` are returned
        ' through the arguments.
        fn.gSeriennummerSperrgrundAendern(f.Man, "MOTOR", 0, "M-7", False, 3, "Prüfen", "Riss", "Sperre", True, anzahl, fehler)

        ' One serial number on two pallets gives a count of 3.
        Assert.Equal(3, anzahl)
        ' Both pallets are now counted as locked and none as released.
        Assert.Equal(2, fn.glSeriennummerCountPaletten(f.Man, "MOTOR", 0, "M-7", True, abaIRueckBasic90.abaFREIGABE_STATUS.abaFreigabeGesperrt))
        Assert.Equal(0, fn.glSeriennummerCountPaletten(f.Man, "MOTOR", 0, "M-7", True, abaIRueckBasic90.abaFREIGABE_STATUS.abaFreigabeFreigegeben))
        Dim basic = f.Erzeugen(Of abaISerienNr90.BasicFunctions)("abaISerienNr90.BasicFunctions")
        Assert.Equal(abaIRueckBasic90.abaFREIGABE_STATUS.abaFreigabeGesperrt, basic.gnFreigabeStatusSeriennummer(f.Man, "MOTOR", 0, "M-7"))
    End Sub

    <Fact>
    Public Sub LabelHelperMakesOneSerialNumberAndFinishReportPerPiece()
        f.Fertigungsauftrag(401, "PUMPE", 3, "GEHAEUSE", 3)
        ' The EAN of variant 0 of PUMPE, used by the GS1 strings below.
        f.Ausfuehren("INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'PUMPE', 0, '4012345000016')")
        Dim helper = f.Erzeugen(Of abaISerienNr90.EtikettErstellHelper)("abaISerienNr90.EtikettErstellHelper")
        helper.Initialize(f.Man, 401, False)
        helper.Execute()

        ' Three pieces give three serial numbers and three type-1 finish reports.
        Assert.Equal(3, helper.Rueckmeldungen.Count)
        Assert.Equal(3, CInt(f.Wert("SELECT COUNT(*) FROM abaSeriennummern WHERE FaBelID = 401")))
        Assert.Equal(3, CInt(f.Wert("SELECT COUNT(*) FROM KHKPpsRueckmeldungen WHERE FaBelID = 401 AND RueckmeldungTyp = 1")))
        ' One comma-separated GS1 string per piece: (01) is the EAN padded to 14 digits and (21)
        ' is the serial number, which begins with P from the PUMPE range.
        Assert.Equal(3, helper.SgtinDestination.Split(","c).Length)
        Assert.StartsWith("(01)04012345000016(21)P", helper.SgtinDestination)
    End Sub

    <Fact>
    Public Sub CombinedKeyRoundTripsAndOldKeyGetsTheVariant()
        Dim basic = f.Erzeugen(Of abaISerienNr90.BasicFunctions)("abaISerienNr90.BasicFunctions")
        Dim art = "", ausp = 0, sn = ""
        ' Joining article, variant and serial number into one key and splitting it again through
        ' the ByRef arguments returns the same three values.
        basic.gArtSeriennummer2ArtikelSeriennummer(basic.gsArtikelSeriennummer2ArtSeriennummer("A", 4, "S-1"), art, ausp, sn)
        Assert.Equal(("A", 4, "S-1"), (art, ausp, sn))
        ' For a key without a variant, the variant is inserted between article and serial number.
        Assert.Equal("ART|7|SN", basic.gsArtSeriennummerFillUpAuspraegungID("ART|SN", 7))
    End Sub

    <Fact>
    Public Sub SampleLabelsAreQueuedOnlyForKeptSerialNumbers()
        Dim fn = f.Erzeugen(Of abaISerienNr90.SerienNrFunctions)("abaISerienNr90.SerienNrFunctions")
        fn.gbInsertSeriennummer(f.Man, SnItem("FILTER", "F-1"), Nothing)
        ' F-1 is kept, so two copies of sample label Probe.rpt are queued, and the queue lists the
        ' job.
        Dim druck = fn.gProbenEtikett(f.Man, "FILTER", 0, "F-1", "Etiketten", "Probe.rpt", 2, True, False, Nothing)
        Dim fehler = New Sagede.OfficeLine.Interop90.ErrorCollection()

        Assert.Equal(2S, druck.nAnzahl)
        Assert.Contains(fn.gProbenEtiketten(f.Man, Nothing).Cast(Of abaISerienNr90.abaSerienNrDruck)(), Function(d) d.lDruckID = druck.lDruckID AndAlso d.sBericht = "Probe.rpt")
        ' F-9 was never inserted, so one error is reported and no print row is written.
        fn.gProbenEtikett(f.Man, "FILTER", 0, "F-9", "", "", 1, False, False, fehler)
        Assert.Equal(1, fehler.GetRealObject().Count)
        Assert.Equal(0, CInt(f.Wert("SELECT COUNT(*) FROM abaSerienNrDruck WHERE Seriennummer = 'F-9'")))
    End Sub

End Class
