Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine

''' <summary>
''' SQL Server stand-in in this process with the host's, the pallet and the MDE tables; the tests seed an
''' MDE document as the handheld saves it, build through the belteBex facade and read the host's rows back.
''' </summary>
Public MustInherit Class BuildTestBase
    Implements IDisposable

    Private ReadOnly _server As SqlServerStandIn.Server
    Private ReadOnly _session As Session
    Protected ReadOnly Mandant As Mandant
    Protected ReadOnly Man As OLSysIInterop90.Mandant

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own server, folder and
    ''' database and starts without rows.
    ''' </summary>
    Protected Sub New()
        _server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "mde-build-" & Guid.NewGuid().ToString("N")))
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & _server.Port)
        Using c As New SqlConnection(_server.ConnectionString("master")), cmd As New SqlCommand("CREATE DATABASE Mde", c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim ordner = Path.Combine(Path.GetDirectoryName(GetType(BuildTestBase).Assembly.Location), "Sql")
        ' All scripts under Sql\Tables run first, then every *.sql directly under Sql. Each file
        ' is executed as one command.
        For Each script In Directory.GetFiles(Path.Combine(ordner, "Tables"), "*.sql").Concat(Directory.GetFiles(ordner, "*.sql"))
            Ausfuehren(File.ReadAllText(script))
        Next
        _session = ApplicationEngine.CreateSession("Mde", ApplicationToken.Abf, Nothing, New Sagede.Shared.Tools.NamePasswordCredential("sa", ""), SessionBehavior.None)
        Mandant = _session.CreateMandant(1)
        Man = New Sagede.OfficeLine.Interop90.Mandant(Mandant)
    End Sub

    ''' <summary>Runs the SQL; the values go in as @p0, @p1, ...</summary>
    Protected Sub Ausfuehren(sql As String, ParamArray werte As Object())
        Using c As New SqlConnection(_server.ConnectionString("Mde")), cmd As SqlCommand = Befehl(c, sql, werte)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows.
    ''' </summary>
    Protected Function Wert(sql As String, ParamArray werte As Object()) As Object
        Using c As New SqlConnection(_server.ConnectionString("Mde")), cmd As SqlCommand = Befehl(c, sql, werte)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Befehl(c As SqlConnection, sql As String, werte As Object()) As SqlCommand
        c.Open()
        Dim cmd As New SqlCommand(sql, c)
        For i = 0 To werte.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, werte(i))
        Next
        Return cmd
    End Function

    ''' <summary>MDE document type, head (extra head columns as "Spalte=Wert") and positions "Artikel Menge [Spalte=Wert ...]".</summary>
    Protected Sub Seed(mdeKennzeichen As String, belegartSpalte As String, belegKennzeichen As String, kopf As String, ParamArray positionen As String())
        ' The type column goes into the SQL text and is set to -1, which the lookups read as true.
        Ausfuehren("INSERT INTO abaMDEBelegarten (Kennzeichen, " & belegartSpalte & ") VALUES (@p0, -1)", mdeKennzeichen)
        Dim k = Spalten(kopf, mdeKennzeichen, belegKennzeichen)
        ' The head always uses MachineID 'MDE01', SessionID 7, MdeBelID 1001 and recipient D10000.
        ' @p0 and @p1 are the two Kennzeichen, and extra head columns continue at @p2, so
        ' "FaBelID=700" adds ", FaBelID" with @p2 = 700.
        Ausfuehren("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, BelegKennzeichen, Empfaenger, Belegdatum" & k.Item1 & ") VALUES (1, 'MDE01', 7, 1001, @p0, @p1, 'D10000', '2026-12-14'" & k.Item2 & ")", k.Item3)
        For i = 0 To positionen.Length - 1
            ' The split yields at most three parts (article, quantity and the rest), so "A100 3
            ' HerkunftsLPKennung=10 ZielLPKennung=20" keeps both column pairs together in its
            ' third part.
            Dim teile = positionen(i).Split(New Char() {" "c}, 3)
            ' @p0 is the position number i + 1 for both MdeBelPosID and PosIndex, @p1 is the
            ' article and @p2 is the quantity for Menge and MengeBasis. Extra columns start at
            ' @p3.
            Dim p = Spalten(If(teile.Length > 2, teile(2), ""), i + 1, teile(0), CDec(teile(1)))
            Ausfuehren("INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Menge, MengeBasis, Mengeneinheit" & p.Item1 & ") VALUES (1, 'MDE01', 7, 1001, @p0, @p0, @p1, @p2, @p2, 'Stk'" & p.Item2 & ")", p.Item3)
        Next
    End Sub

    ''' <summary>Column names and parameter names of "Spalte=Wert ..." and the values: the given ones first, then those of the text.</summary>
    Protected Shared Function Spalten(text As String, ParamArray werte As Object()) As Tuple(Of String, String, Object())
        ' Each pair's parameter number is the count of values so far, so numbering continues after
        ' the given values. With two given values, the first pair gets @p2.
        Dim namen = "", parameter = "", alle = werte.ToList()
        For Each paar In text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            namen &= ", " & paar.Split("="c)(0)
            parameter &= ", @p" & alle.Count
            Dim zahl As Integer
            ' Values that parse as Integer go in as numbers, and anything else goes in as text.
            alle.Add(If(Integer.TryParse(paar.Split("="c)(1), zahl), CObj(zahl), paar.Split("="c)(1)))
        Next
        Return Tuple.Create(namen, parameter, alle.ToArray())
    End Function

    ''' <summary>
    ''' Loads the seeded document (MachineID MDE01, session 7, MdeBelID 1001) in change mode, and
    ''' fails the test if it cannot be loaded.
    ''' </summary>
    Protected Function Laden() As belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg
        Dim mdeBeleg As New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg()
        mdeBeleg.bInitialize(Man, 2026S, "")
        Assert.True(mdeBeleg.bLoad("MDE01", 7, "1001", belteBex.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0))
        Return mdeBeleg
    End Function

    ''' <summary>
    ''' Reads the head's IstVerarbeitet, and any non-zero value counts as processed.
    ''' </summary>
    Protected Function Verarbeitet() As Boolean
        Return CInt(Wert("SELECT IstVerarbeitet FROM abaMdeBelege WHERE MdeBelID = 1001")) <> 0
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Mandant.Dispose()
        SqlConnection.ClearAllPools()
        _server.Dispose()
    End Sub

End Class
