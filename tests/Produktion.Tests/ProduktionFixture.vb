Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine

''' <summary>
''' Starts the SQL Server stand-in in this process, creates one database from the host's and the
''' production and serial-number engines' table scripts (and the pallet engine's) with company 1 and signs in. Each test adds its own rows.
''' </summary>
Public Class ProduktionFixture
    Implements IDisposable

    ''' <summary>
    ''' The SQL Server this process starts; the connection strings of `Ausfuehren` and `Wert` come
    ''' from it.
    ''' </summary>
    Public ReadOnly Server As SqlServerStandIn.Server
    Public ReadOnly Session As Session
    Public ReadOnly Mandant As Mandant
    ''' <summary>
    ''' The interop wrapper around `Mandant`, which is the form the facades take as their company
    ''' argument.
    ''' </summary>
    Public ReadOnly Man As OLSysIInterop90.Mandant

    Public Sub New()
        ' Port 0 is passed, and the port actually used is then read from `Server.Port`; each
        ' fixture gets its own temp folder.
        Server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "produktion-tests-" & Guid.NewGuid().ToString("N")))
        ' Points SAGEDE_SQLSERVER at this server, in SQL Server's host,port form, before the
        ' session is created below.
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & Server.Port)
        Using c As New SqlConnection(Server.ConnectionString("master"))
            c.Open()
            Using cmd As New SqlCommand("CREATE DATABASE Produktion", c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim ordner = Path.Combine(Path.GetDirectoryName(GetType(ProduktionFixture).Assembly.Location), "Sql")
        Dim eigene = {"Grobplan.sql", "abaPpsGesamtFm.sql", "abaLagerbestaendeHistorie.sql", "abaLagerbestaendeHistorieBuchungen.sql", "Seriennummern.sql", "Paletten.sql"}
        ' All scripts from the Tables folder run first, followed by the named scripts in the
        ' listed order; each file is sent as one command.
        For Each script In Directory.GetFiles(Path.Combine(ordner, "Tables"), "*.sql").Concat(eigene.Select(Function(n) Path.Combine(ordner, n)))
            Ausfuehren(File.ReadAllText(script))
        Next
        Session = ApplicationEngine.CreateSession("Produktion", ApplicationToken.Abf, Nothing, New Sagede.Shared.Tools.NamePasswordCredential("sa", ""), SessionBehavior.None)
        ' Company 1, matching the Mandant = 1 used in every insert of the tests.
        Mandant = Session.CreateMandant(1)
        Man = New Sagede.OfficeLine.Interop90.Mandant(Mandant)
    End Sub

    Public Sub Ausfuehren(sql As String, ParamArray werte() As Object)
        Using c As New SqlConnection(Server.ConnectionString("Produktion")), cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddRange(werte.Select(Function(w, i) New SqlParameter("@p" & i, w)).ToArray())
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row through ExecuteScalar: Nothing when there is no
    ''' row, DBNull for SQL NULL.
    ''' </summary>
    Public Function Wert(sql As String, ParamArray werte() As Object) As Object
        Using c As New SqlConnection(Server.ConnectionString("Produktion")), cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddRange(werte.Select(Function(w, i) New SqlParameter("@p" & i, w)).ToArray())
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The host's create-by-ProgId.</summary>
    Public Function Erzeugen(Of T)(progId As String) As T
        ' The DirectCast throws InvalidCastException if the created object is not a T.
        Return DirectCast(Sagede.OfficeLine.Interop.ComObjectFactory.CreateObject(progId), T)
    End Function

    ''' <summary>A production order of the article with one material line (material per order quantity as given).</summary>
    Public Sub Fertigungsauftrag(faBelId As Integer, artikel As String, menge As Decimal, material As String, materialMenge As Decimal)
        ' The order has no work station and no start date; the material line is position 1 on bin
        ' 7.
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge) VALUES (1, @p0, @p1, @p2)", faBelId, artikel, menge)
        Ausfuehren("INSERT INTO KHKPpsFaPositionen (Mandant, FaBelID, Position, Artikelnummer, Menge, PlatzID) VALUES (1, @p0, 1, @p1, @p2, 7)", faBelId, material, materialMenge)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The company is disposed first and the connection pools are cleared next, so no pooled
        ' connection is still open when the server stops.
        Mandant.Dispose()
        SqlConnection.ClearAllPools()
        Server.Dispose()
    End Sub

End Class

''' <summary>
''' xUnit creates one ProduktionFixture for every class in the "Produktion" collection and does not
''' run them in parallel; this is why the constructors guard their inserts and the tests delete
''' their added orders.
''' </summary>
<CollectionDefinition("Produktion")>
Public Class ProduktionCollection
    Implements ICollectionFixture(Of ProduktionFixture)
End Class
