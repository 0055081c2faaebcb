Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine

''' <summary>
''' SQL Server stand-in in this process with the host's and the MDE tables; an MDE delivery document is
''' seeded per test as the handheld saves it and turned into an ERP document through the belteBex facade.
''' </summary>
Public Class MdeInteropTests
    Implements IDisposable

    Private ReadOnly _server As SqlServerStandIn.Server
    Private ReadOnly _session As Session
    Private ReadOnly _mandant As Mandant
    Private ReadOnly _man As OLSysIInterop90.Mandant

    Public Sub New()
        _server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "mde-tests-" & Guid.NewGuid().ToString("N")))
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & _server.Port)
        Using c As New SqlConnection(_server.ConnectionString("master")), cmd As New SqlCommand("CREATE DATABASE Mde", c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim ordner = Path.Combine(Path.GetDirectoryName(GetType(MdeInteropTests).Assembly.Location), "Sql")
        For Each script In Directory.GetFiles(Path.Combine(ordner, "Tables"), "*.sql").Concat(Directory.GetFiles(ordner, "*.sql"))
            Ausfuehren(File.ReadAllText(script))
        Next
        _session = ApplicationEngine.CreateSession("Mde", ApplicationToken.Abf, Nothing, New Sagede.Shared.Tools.NamePasswordCredential("sa", ""), SessionBehavior.None)
        _mandant = _session.CreateMandant(1)
        _man = New Sagede.OfficeLine.Interop90.Mandant(_mandant)
    End Sub

    Private Sub Ausfuehren(sql As String)
        Using c As New SqlConnection(_server.ConnectionString("Mde")), cmd As New SqlCommand(sql, c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Wert(sql As String) As Object
        Using c As New SqlConnection(_server.ConnectionString("Mde")), cmd As New SqlCommand(sql, c)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Sub Seed(mdeKennzeichen As String, istEk As Integer, ParamArray positionen As String())
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, IstEKBeleg) VALUES ('" & mdeKennzeichen & "', " & istEk & ")")
        Ausfuehren("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, BelegKennzeichen, Empfaenger, Belegdatum) VALUES (1, 'MDE01', 7, 1001, '" & mdeKennzeichen & "', 'VVL', 'D10000', '2026-12-14')")
        For i = 0 To positionen.Length - 1
            Dim teile = positionen(i).Split(" "c)
            Ausfuehren("INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Menge, MengeBasis, Mengeneinheit) VALUES (1, 'MDE01', 7, 1001, " & (i + 1) & ", " & (i + 1) & ", '" & teile(0) & "', " & teile(1) & ", " & teile(1) & ", '" & teile(2) & "')")
        Next
    End Sub

    Private Function Bauen(zusammenfassen As Boolean) As belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildAbfBelege
        Dim mdeBeleg As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg()
        mdeBeleg.bInitialize(_man, 2026S, "VL")
        Assert.True(mdeBeleg.bLoad("MDE01", 7, "1001", belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildAbfBelege()
        Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
        Assert.False(build.bInitialize(_man, 2026S, mdeBeleg, errors, True))
        Assert.True(build.bMdeBelegVorbereiten())
        Assert.True(build.bInitBeleg(Nothing))
        For Each pos In mdeBeleg.oMdePositionen
            build.bAddPosition(pos, zusammenfassen)
        Next
        Assert.True(build.bSaveBeleg(True, True))
        build.UpdateBelegStatus(True)
        Return build
    End Function

    <Fact>
    Public Sub SalesDocumentBuiltFromMdeDocumentBehindRefusedLicence()
        Seed("VL", 0, "A100 2 Stk", "B200 1 Stk", "A100 3 Stk")
        Dim build = Bauen(True)
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
        Assert.Equal(5D, CDec(Wert("SELECT Menge FROM KHKVKBelegePositionen WHERE Artikelnummer = 'A100'")))
        Assert.Equal("D10000", CStr(Wert("SELECT A0Empfaenger FROM KHKVKBelege")))
        Assert.Equal(1, build.oMdeProtokoll.Count)
        Assert.NotEqual(0, CInt(Wert("SELECT IstVerarbeitet FROM abaMdeBelege WHERE MdeBelID = 1001")))
    End Sub

    <Fact>
    Public Sub PurchaseTypeAndLinesKeptApartWithoutMerge()
        Seed("WE", -1, "A100 2 Stk", "A100 3 Stk")
        Bauen(False)
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM KHKEKBelegePositionen")))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM KHKVKBelegePositionen")))
    End Sub

    <Fact>
    Public Sub ProcessedMdeDocumentIsNotBuiltAgain()
        Seed("VL", 0, "A100 2 Stk")
        Bauen(True)
        Dim mdeBeleg As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg()
        mdeBeleg.bInitialize(_man, 2026S, "VL")
        mdeBeleg.bLoad("MDE01", 7, "1001", belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0)
        Dim build As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBuildAbfBelege()
        build.bInitialize(_man, 2026S, mdeBeleg, New Sagede.OfficeLine.Interop90.ErrorCollection(), True)
        Assert.False(build.bMdeBelegVorbereiten())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _mandant.Dispose()
        SqlConnection.ClearAllPools()
        _server.Dispose()
    End Sub

End Class
