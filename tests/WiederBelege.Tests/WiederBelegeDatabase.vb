Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine
Imports Sagede.Shared.Tools

''' <summary>
''' Starts the SQL Server stand-in in this process with one company database holding the host's
''' tables (Sql\Tables\*.sql) and the recurring documents' tables (Sql\aba*.sql), and signs in.
''' </summary>
Public Class WiederBelegeDatabase
    Implements IDisposable

    Private ReadOnly _server As SqlServerStandIn.Server
    Private ReadOnly _session As Session
    Public ReadOnly Mandant As Mandant

    Public Sub New()
        ' Port 0 lets the server choose a free port; the new folder name keeps separate fixtures
        ' from sharing a folder.
        _server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "wiederbelege-tests-" & Guid.NewGuid().ToString("N")))
        ' Set before the session is created below, so the host is pointed at this server's port.
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & _server.Port)
        Execute("master", "CREATE DATABASE WiederBelege")
        Dim folder = Path.GetDirectoryName(GetType(WiederBelegeDatabase).Assembly.Location)
        ' Host table scripts run first, in the order GetFiles returns them, then the three named
        ' scripts in this fixed order; a missing named file makes ReadAllText throw and the
        ' fixture fails to start.
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat({"abaVkBelegeDatum", "abaEkBelegeDatum", "abaTmpBelegeFehler"}.Select(Function(t) Path.Combine(folder, "Sql", t & ".sql")))
            Execute("WiederBelege", File.ReadAllText(script))
        Next
        _session = ApplicationEngine.CreateSession("WiederBelege", ApplicationToken.Abf, Nothing, New NamePasswordCredential("Sage", ""), SessionBehavior.None)
        ' Company 1 is the one all tests of the class use through Mandant.
        Mandant = _session.CreateMandant(1)
    End Sub

    ''' <summary>
    ''' Each call opens its own connection to the named database; master is needed for CREATE
    ''' DATABASE.
    ''' </summary>
    Public Sub Execute(database As String, sql As String)
        Using c As New SqlConnection(_server.ConnectionString(database))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Always queries the WiederBelege database and returns the first column of the first row.
    ''' </summary>
    Public Function Scalar(sql As String) As Object
        Using c As New SqlConnection(_server.ConnectionString("WiederBelege"))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Torn down in reverse order of creation; pools are cleared before the server goes so no
        ' pooled connection is left open to it.
        Mandant.Dispose()
        _session.Dispose()
        SqlConnection.ClearAllPools()
        _server.Dispose()
    End Sub

End Class
