Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine
Imports Sagede.Shared.Tools

''' <summary>
''' Starts the SQL Server stand-in in this process with one company database holding the host's tables
''' (Sql\Tables\*.sql) and the packages' tables (Sql\aba*.sql), and signs in to company 1.
''' </summary>
Public Class TestDatabase
    Implements IDisposable

    Private ReadOnly _server As SqlServerStandIn.Server
    Private ReadOnly _session As Session
    Public ReadOnly Mandant As Mandant

    Public Sub New()
        ' A new temporary folder for each fixture keeps data from earlier runs out of the
        ' database.
        _server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "konditionen-tests-" & Guid.NewGuid().ToString("N")))
        ' The host session created below is pointed at this server through this process-wide
        ' setting, so it is set before CreateSession.
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & _server.Port)
        Execute("master", "CREATE DATABASE Konditionen")
        Dim folder = Path.GetDirectoryName(GetType(TestDatabase).Assembly.Location)
        ' The host's table scripts run before the aba*.sql package scripts, and each file is sent
        ' as a single command.
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute(File.ReadAllText(script))
        Next
        _session = ApplicationEngine.CreateSession("Konditionen", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
        Mandant = _session.CreateMandant(1)
    End Sub

    ''' <summary>
    ''' Each read wraps the same company in a new interop object.
    ''' </summary>
    Public ReadOnly Property OMan As Sagede.OfficeLine.Interop90.Mandant
        Get
            Return New Sagede.OfficeLine.Interop90.Mandant(Mandant)
        End Get
    End Property

    Public Sub Execute(sql As String, ParamArray werte() As Object)
        Execute("Konditionen", sql, werte)
    End Sub

    ''' <summary>
    ''' A new connection is opened for each statement, so no connection is held between calls.
    ''' </summary>
    Private Sub Execute(database As String, sql As String, Optional werte() As Object = Nothing)
        Using c As New SqlConnection(_server.ConnectionString(database))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                If werte IsNot Nothing Then cmd.Parameters.AddRange(werte.Select(Function(w, i) New SqlParameter("@p" & i, If(w, DBNull.Value))).ToArray())
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The company and the session go first. Pooled connections are then cleared so that none stays
    ''' open against the server when it is disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Mandant.Dispose()
        _session.Dispose()
        SqlConnection.ClearAllPools()
        _server.Dispose()
    End Sub

End Class

''' <summary>The test classes share one database: the host's server setting is one per process.</summary>
<CollectionDefinition("Datenbank")>
Public Class DatenbankCollection
    Implements ICollectionFixture(Of TestDatabase)
End Class
