Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Starts the SQL Server stand-in in this process and points the host stand-in at it
''' (SAGEDE_SQLSERVER). All classes that use a database share one server.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public ReadOnly Server As SqlServerStandIn.Server

    Public Sub New()
        Server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "sagede-tests-" & Guid.NewGuid().ToString("N")))
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & Server.Port)
    End Sub

    ''' <summary>A new database holding the host's own tables (Sql\Tables\Host*.sql), then the given statements.</summary>
    Public Function CreateDatabase(ParamArray statements() As String) As String
        Dim name = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using c As New SqlConnection(Server.ConnectionString("master"))
            c.Open()
            Using cmd As New SqlCommand("CREATE DATABASE " & name, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Using c As New SqlConnection(Server.ConnectionString(name))
            c.Open()
            Dim tables = Directory.GetFiles(Path.Combine(Path.GetDirectoryName(GetType(SqlServerFixture).Assembly.Location), "Sql", "Tables"), "Host*.sql")
            For Each statement In tables.Select(Function(f) File.ReadAllText(f)).Concat(statements)
                Using cmd As New SqlCommand(statement, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return name
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub

End Class

<CollectionDefinition("SQL Server stand-in")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class
