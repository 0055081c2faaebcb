''' <summary>Pallet numbers, NVE/SSCC and EAN check digits, SSCC-96 RFID tags (facade lorroNix).</summary>
<Collection("Paletten")>
Public Class NummernTests

    Private ReadOnly _f As PalettenFixture
    Private ReadOnly _basis As lorroNix.BasicFunctions

    Public Sub New(f As PalettenFixture)
        _f = f
        _basis = f.Erzeugen(Of lorroNix.BasicFunctions)("lorroNix.BasicFunctions")
    End Sub

    <Fact>
    Public Sub Pruefziffer_wird_berechnet_und_geprueft()
        ' Mod-10 check digit: weights 1 and 3 alternate from the left over 400638133393, giving
        ' 4+0+0+18+3+24+1+9+3+9+9+9 = 89, so the digit is 10 − 9 = 1. A non-digit makes the
        ' calculation fail.
        Assert.True(_basis.gbEANPruefzifferCalc("400638133393", "1"))
        Assert.False(_basis.gbEANPruefzifferCalc("400638133393", "2"))
        Assert.False(_basis.gbEANPruefzifferCalc("40063813339X", ""))
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        ' One collection gathers errors across calls, so the count goes from 0 to 1 only with the
        ' wrong check digit.
        Assert.True(_basis.gbEANPruefzifferCheck("106141411234567897", errors))
        Assert.Equal(0, errors.Count)
        Assert.False(_basis.gbEANPruefzifferCheck("106141411234567890", errors))
        Assert.Equal(1, errors.Count)
    End Sub

    <Fact>
    Public Sub Nve_wird_aus_Palettennummer_gebildet_und_zurueckgelesen()
        Dim nve = _basis.gsPalettenID2Versandeinheit(_f.Man, 42, 0)
        ' Company 1 has extension digit 3 and prefix 4012345, which leaves nine digits for the
        ' pallet number (000000042). The weighted sum of the seventeen digits is 50, so the check
        ' digit is 0.
        Assert.Equal("340123450000000420", nve)
        Assert.Equal("(00) 3 4012345 000000042 0", _basis.gsFormatVersandeinheit(_f.Man, nve))
        Assert.Equal("000000042", _basis.gsVersandeinheit2Palettennummer(_f.Man, nve))
        Assert.Equal("000000042", _basis.gsFormatPalettennummer(_f.Man, 42))
        ' another company's NVE, and one with a wrong check digit, are no pallet numbers of ours
        Dim fremd = _basis.gsPalettenID2Versandeinheit(_f.Man, 42, 7612345)
        ' A prefix other than 0 replaces the company's own 4012345, while the extension digit 3
        ' still comes from the company settings.
        Assert.StartsWith("37612345", fremd)
        Assert.True(_basis.gbEANPruefzifferCheck(fremd, New Sagede.OfficeLine.Interop90.ErrorCollection()))
        Assert.Equal("", _basis.gsVersandeinheit2Palettennummer(_f.Man, fremd))
        Assert.Equal("", _basis.gsVersandeinheit2Palettennummer(_f.Man, "340123450000000421"))
    End Sub

    <Fact>
    Public Sub Naechste_Palettennummer_zaehlt_und_braucht_Betriebsnummer()
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Dim erste = _basis.glGetNextPalettennummer(_f.Man, 1, Nothing, True, errors)
        Assert.True(erste > 0)
        ' Numbers are handed out consecutively, each call one higher than the last.
        Assert.Equal(erste + 1, _basis.glGetNextPalettennummer(_f.Man, 1, Nothing, True, errors))
        Assert.Equal(0, errors.Count)
        ' Company 2 has no row in abaPalettenEinstellungen and so no Betriebsnummer. The call
        ' returns 0 and adds the error counted below.
        Using ohne = _f.Session.CreateMandant(2)
            Assert.Equal(0, _basis.glGetNextPalettennummer(New Sagede.OfficeLine.Interop90.Mandant(ohne), 1, Nothing, True, errors))
        End Using
        Assert.Equal(1, errors.Count)
    End Sub

    <Fact>
    Public Sub Sscc96_Tag_wird_gebildet_und_zerlegt()
        Dim rfid = _f.Erzeugen(Of lorroNix.RFID)("lorroNix.RFID")
        Dim tag = rfid.gsGetRFID_SSCC96(_f.Man, 42)
        ' The serial reference is the extension digit 3 followed by the nine-digit pallet number,
        ' so 42 becomes 3000000042 next to filter 2, partition 5 and the seven-digit prefix.
        Assert.Equal("3154F4E4E4B2D05E2A000000", tag)
        Dim header = "", filter = "", partition = "", prefix = "", serial = "", rest = ""
        rfid.gParseRFID_SSCC96(tag, header, filter, partition, prefix, serial, rest)
        Assert.Equal({"31", "2", "5", "4012345", "3000000042", "0"}, {header, filter, partition, prefix, serial, rest})
        ' the tag data standard's example urn:epc:tag:sscc-96:3.0614141.1234567890
        rfid.gParseRFID_SSCC96("3174257BF4499602D2000000", header, filter, partition, prefix, serial, rest)
        Assert.Equal({"3", "5", "0614141", "1234567890"}, {filter, partition, prefix, serial})
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        ' This tag differs from the preceding valid one only in its leading two characters. With
        ' an error collection passed, the parse records one error there.
        rfid.gParseRFID_SSCC96("3074257BF4499602D2000000", header, filter, partition, prefix, serial, rest, errors)
        Assert.Equal(1, errors.Count)
    End Sub

    <Fact>
    Public Sub Firmenpraefix_fuer_Sscc96_hat_6_bis_12_Ziffern()
        Dim rfid = _f.Erzeugen(Of lorroNix.RFID)("lorroNix.RFID")
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        ' Prefixes must have 6 to 12 digits. Five digits and a letter each add an error to the
        ' same collection, hence two.
        Assert.True(rfid.bValidateCompanyPrefix_SSCC96("4012345", errors))
        Assert.False(rfid.bValidateCompanyPrefix_SSCC96("12345", errors))
        Assert.False(rfid.bValidateCompanyPrefix_SSCC96("40123A5", errors))
        Assert.Equal(2, errors.Count)
    End Sub

End Class
