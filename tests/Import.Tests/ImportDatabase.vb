Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports Sagede.OfficeLine.Engine
Imports Sagede.Shared.Tools
Imports OLInt = Sagede.OfficeLine.Interop90

''' <summary>
''' Starts the SQL Server stand-in in this process with one company database holding the host's tables
''' (Sql\Tables\*.sql) and the import tables (Sql\aba*.sql), signs in, and writes the tests' files.
''' </summary>
Public Class ImportDatabase
    Implements IDisposable

    ''' <summary>
    ''' Server that holds the database files under the temporary folder; Dispose stops it last,
    ''' after the session and the pooled connections are gone.
    ''' </summary>
    Private ReadOnly _server As SqlServerStandIn.Server
    Private ReadOnly _session As Session
    ''' <summary>
    ''' Each fixture instance gets its own folder, so the database files and the tests' data files
    ''' of separate runs do not collide.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "import-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Mandant As Mandant

    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' The port is not fixed here; it is read back from Port afterwards.
        _server = SqlServerStandIn.Server.Start(0, Path.Combine(_folder, "data"))
        ' Gives the host this server as "host,port"; it is set before CreateSession is called
        ' below.
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & _server.Port)
        Execute("master", "CREATE DATABASE Import")
        Dim folder = Path.GetDirectoryName(GetType(ImportDatabase).Assembly.Location)
        ' Host table scripts run before the import table scripts, and each file is sent to the
        ' Import database as one batch.
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("Import", File.ReadAllText(script))
        Next
        _session = ApplicationEngine.CreateSession("Import", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
        ' Company 1 is the one the tests query with Mandant = 1.
        Mandant = _session.CreateMandant(1)
    End Sub

    Public ReadOnly Property OMan As OLInt.Mandant
        Get
            ' Each read wraps the engine's Mandant in a new interop object.
            Return New OLInt.Mandant(Mandant)
        End Get
    End Property

    ''' <summary>Writes a file of the tests' folder in the code page given (1252 unless told) and returns its path.</summary>
    Public Function Datei(name As String, text As String, Optional codePage As Integer = 1252) As String
        Dim p = Path.Combine(_folder, name)
        ' Code page 65001 is written as UTF-8 without a byte order mark, and any other number goes
        ' through Encoding.GetEncoding.
        File.WriteAllText(p, text, If(codePage = 65001, New UTF8Encoding(False), Encoding.GetEncoding(codePage)))
        Return p
    End Function

    Public Function Scalar(sql As String) As Object
        ' Each call opens its own connection to the Import database and closes it on return.
        Using c As New SqlConnection(_server.ConnectionString("Import"))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Execute(database As String, sql As String)
        Using c As New SqlConnection(_server.ConnectionString(database))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Mandant.Dispose()
        _session.Dispose()
        ' Pooled connections left by Scalar and Execute are dropped before the server stops.
        SqlConnection.ClearAllPools()
        _server.Dispose()
    End Sub

End Class
