Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>Document-type lookups (MdeBelegarten) read one row of abaMDEBelegarten by its Kennzeichen.</summary>
Public Class BelegartTests
    Inherits BuildTestBase

    <Fact>
    Public Sub LookupReadsTheRowOfItsTypeIncludingRenamedColumns()
        ' Flags are stored as -1 for true. PruefPalInBest is a plain number that is read back as
        ' stored.
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstVKBeleg, PruefPalInBest) VALUES ('VL', 'Lieferschein', -1, 1)")
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstEKBeleg, PruefPalInBest) VALUES ('WE', 'Wareneingang', -1, 2)")
        Dim arten As New MdeBelegarten()

        Assert.Equal("Wareneingang", arten.gsMdeBelegartBezeichnung(Man, "WE"))
        Assert.True(arten.gbMdeBelegartIstVK(Man, "VL"))
        ' Each lookup reads only the row of the Kennzeichen it is asked for. WE has no IstVKBeleg,
        ' so it answers False.
        Assert.False(arten.gbMdeBelegartIstVK(Man, "WE"))
        Assert.Equal(1, arten.glMdePruefModePalInBest(Man, "VL"))
    End Sub

    <Fact>
    Public Sub UnknownTypeAnswersNothingAndFalse()
        Dim arten As New MdeBelegarten()

        ' An unknown Kennzeichen yields Nothing for the name rather than an empty string.
        Assert.Null(arten.gsMdeBelegartBezeichnung(Man, "XX"))
        Assert.False(arten.gbMdeBelegartIstVK(Man, "XX"))
    End Sub

End Class
