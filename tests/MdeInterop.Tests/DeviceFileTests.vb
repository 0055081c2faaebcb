Imports System.IO
Imports System.Text
Imports belnetor.OfficeLine.Wawi.MDE.Interop

''' <summary>
''' A device file as the handheld app queues it offline (one SQL statement per line, Base64 of its UTF-8 text
''' with a trailing blank) read into the MDE tables by gbReadMdeFileInTable, behind the refused licence.
''' </summary>
Public Class DeviceFileTests
    Inherits BuildTestBase

    ''' <summary>
    ''' Each statement gets a trailing blank, is encoded as UTF-8 and then Base64, and is written as
    ''' one line of a new temporary file.
    ''' </summary>
    Private Function Datei(ParamArray statements As String()) As String
        Dim pfad = Path.Combine(Path.GetTempPath(), "mde-" & Guid.NewGuid().ToString("N") & ".dat")
        File.WriteAllLines(pfad, statements.Select(Function(s) Convert.ToBase64String(Encoding.UTF8.GetBytes(s & " "))))
        Return pfad
    End Function

    ''' <summary>
    ''' Head of MdeBelID 2001. The non-ASCII recorder value checks that UTF-8 text survives the
    ''' round trip.
    ''' </summary>
    Private Const Kopf As String = "INSERT INTO abaMdeBelege(Mandant,SessionID,MdeBelID,MdeBelegKennzeichen,MdeBelegart,BelegKennzeichen,Empfaenger,Belegdatum,MdeErfasser,MachineID,IstVerarbeitet,Memo) VALUES (1,7,2001,'VL','Lieferschein','VVL','D10000',GETDATE(),'Müller','MDE01',0,'Rampe 3')"

    ''' <summary>
    ''' Two positions of the same document, with distinct MdeBelPosID values 1 and 2.
    ''' </summary>
    Private Const Position1 As String = "INSERT INTO abaMdeBelegePositionen(Mandant,MachineID,SessionID,MdeBelID,MdeBelPosID,PosIndex,Artikelnummer,Menge,MengeBasis,Mengeneinheit) VALUES (1,'MDE01',7,2001,1,1,'A100',2,2,'Stk')"
    Private Const Position2 As String = "INSERT INTO abaMdeBelegePositionen(Mandant,MachineID,SessionID,MdeBelID,MdeBelPosID,PosIndex,Artikelnummer,Menge,MengeBasis,Mengeneinheit) VALUES (1,'MDE01',7,2001,2,2,'B200',5,5,'Stk')"

    <Fact>
    Public Sub DeviceFileIsReadIntoTheMdeTablesBehindTheRefusedLicenceAndTheDocumentLoads()
        Dim pfad = Datei(Kopf, Position1, Position2)
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        ' The facade refuses behind the licence and writes nothing to the MDE tables.
        Assert.False(New MdeBasicFunctions().gbReadMdeFileInTable(Man, 7, "VL", pfad, Nothing, errors))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelege")))

        ' DateiEinlesen works on the company directly and reads the same file into the tables.
        Assert.True(belnetor.OfficeLine.Wawi.MDE.MdeBasicFunctions.DateiEinlesen(Mandant, pfad, New Sagede.OfficeLine.Shared.ApplicationStateInfo()))

        Dim beleg As New MdeBeleg()
        beleg.bInitialize(Man, 2026S, "VL")
        Assert.True(beleg.bLoad("MDE01", 7, "2001", belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        ' The loaded document has both positions, and the recorder column reads back with its
        ' non-ASCII character intact.
        Assert.Equal(2, beleg.oMdePositionen.Count)
        Assert.Equal("Müller", CStr(Wert("SELECT MdeErfasser FROM abaMdeBelege WHERE MdeBelID = 2001")))
    End Sub

    <Fact>
    Public Sub FailingStatementLeavesNothingWrittenAndReportsTheError()
        Dim errors As New Sagede.OfficeLine.Shared.ApplicationStateInfo()
        ' Position1 appears twice, so its second insert is the failing statement. The head and the
        ' first position are not kept either, and one error is reported.
        Assert.False(belnetor.OfficeLine.Wawi.MDE.MdeBasicFunctions.DateiEinlesen(Mandant, Datei(Kopf, Position1, Position1), errors))

        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelege")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM abaMdeBelegePositionen")))
        Assert.Equal(1, errors.Count)
    End Sub

End Class
