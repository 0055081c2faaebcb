Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>Production feedback of the handhelds (MdeRueckMeldung) turned into the host's production feedback.</summary>
Public Class RueckMeldungTests
    Inherits BuildTestBase

    <Fact>
    Public Sub FeedbackBecomesHostFeedbackOnceBehindTheRefusedLicence()
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge) VALUES (1, 300, 'F100', 10)")
        Ausfuehren("INSERT INTO abaMdeRueckMeldungen (Mandant, MachineID, MdeRueckMeldungID, ReferenzBelID, ReferenzBelPosID, Typ, Mitarbeiternummer, DatumZeitStart, DatumZeitEnde, Menge, MengeGut, IstEnde) VALUES (1, 'MDE01', 4711, 300, 1, 0, 'M7', '2026-12-14 08:00', '2026-12-14 10:30', 9, 8, -1)")
        Dim rm As New MdeRueckMeldung()
        rm.bInitialize(Man)
        Assert.True(rm.bLoad("MDE01", 4711, 300, 1, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        ' The facade method returns False under the refused licence, so the booking is run through
        ' InPpsRueckmeldung on the real object.
        Assert.False(rm.bSave2PPSRueckmeldung(Nothing, True, New Sagede.OfficeLine.Interop90.ErrorCollection()))

        Dim errors As New Sagede.OfficeLine.Shared.ApplicationStateInfo()
        Assert.True(rm.GetRealObject().InPpsRueckmeldung(errors))

        ' The host feedback takes MengeGut (8), not Menge (9). The MDE feedback receives the new
        ' host feedback id, status 1 and change number 1.
        Assert.Equal(8D, CDec(Wert("SELECT Menge FROM KHKPpsRueckmeldungen WHERE FaBelID = 300 AND Artikelnummer = 'F100'")))
        Assert.Equal(CInt(Wert("SELECT RueckmeldungID FROM KHKPpsRueckmeldungen")), CInt(Wert("SELECT FARueckmeldungID FROM abaMdeRueckMeldungen WHERE Status = 1 AND AenderungsNummer = 1")))
        Dim nochmal As New MdeRueckMeldung()
        nochmal.bInitialize(Man)
        nochmal.bLoad("MDE01", 4711, 300, 1, belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0)
        ' A freshly loaded copy of the same feedback is refused a second booking, so
        ' KHKPpsRueckmeldungen still holds one row.
        Assert.False(nochmal.GetRealObject().InPpsRueckmeldung(errors))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM KHKPpsRueckmeldungen")))
    End Sub

End Class
