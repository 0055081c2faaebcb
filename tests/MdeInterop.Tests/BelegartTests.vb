Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>Document-type lookups (MdeBelegarten) read one row of abaMDEBelegarten by its Kennzeichen.</summary>
Public Class BelegartTests
    Inherits BuildTestBase

    <Fact>
    Public Sub LookupReadsTheTypesFlagsModesAndRenamedColumns()
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstVKBeleg, IstEKBeleg, IstVersandVK, MengeArt, ZielbelegFortsetzenModus, PruefPalInBest) VALUES ('VL', 'Lieferschein', -1, 0, -1, 2, 2, 1)")
        Dim arten As New MdeBelegarten()

        Assert.Equal("Lieferschein", arten.gsMdeBelegartBezeichnung(Man, "VL"))
        Assert.True(arten.gbMdeBelegartIstVK(Man, "VL"))
        Assert.False(arten.gbMdeBelegartIstEK(Man, "VL"))
        Assert.True(arten.gbMdeBelegartIstVersandVK(Man, "VL"))
        Assert.Equal(2S, arten.glMdeBelegartMengeArt(Man, "VL"))
        Assert.Equal(belteBex.MdeZielbelegFortsetzenModus.Fragen, arten.glMdeBelegartZielbelegFortsetzenModus(Man, "VL"))
        Assert.Equal(1, arten.glMdePruefModePalInBest(Man, "VL"))
    End Sub

    <Fact>
    Public Sub UnknownTypeAnswersNothingAndFalse()
        Dim arten As New MdeBelegarten()

        Assert.Null(arten.gsMdeBelegartBezeichnung(Man, "XX"))
        Assert.False(arten.gbMdeBelegartIstVK(Man, "XX"))
    End Sub

End Class
