Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.Shared.Tools
Imports OLInt = Sagede.OfficeLine.Interop90

''' <summary>
''' Starts the SQL Server stand-in in this process with one company database holding the host's tables
''' (Sql\Tables\*.sql) and the cost tables (Sql\aba*.sql), signs in and enters the cost types the tests use.
''' </summary>
Public Class ZusatzkostenDatabase
    Implements IDisposable

    Private ReadOnly _server As SqlServerStandIn.Server
    Private ReadOnly _session As Session
    Public ReadOnly Mandant As Mandant

    Public Sub New()
        _server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "zusatzkosten-tests-" & Guid.NewGuid().ToString("N")))
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & _server.Port)
        Execute("master", "CREATE DATABASE Zusatzkosten")
        Dim folder = Path.GetDirectoryName(GetType(ZusatzkostenDatabase).Assembly.Location)
        ' Host tables first, then every aba*.sql of the Sql folder, each file run as one batch in
        ' the order GetFiles returns.
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("Zusatzkosten", File.ReadAllText(script))
        Next
        ' Three cost types for company 1: FRACHT with accrual, ZOLL with Zuordnungsart 1 and
        ' Umlageverfahren 1, and PROV with Preisfindung 1; the tests use them as document cost,
        ' line cost by quantity and percentage cost, and FRACHT's Gegenkonto 1790 shows up again
        ' in the release booking.
        Execute("Zusatzkosten", "INSERT INTO abaZkArten (Mandant, Id, Kostenart, Bezeichnung, Aktiv, MitRueckstellung, Preisfindung, Zuordnungsart, Umlageverfahren, Sachkonto, Gegenkonto) VALUES " &
                "(1, 0, 'FRACHT', 'Fracht', 1, 1, 0, 0, 0, '3800', '1790'), (1, 0, 'ZOLL', 'Zoll', 1, 0, 0, 1, 1, '3850', '1791'), (1, 0, 'PROV', 'Provision', 1, 0, 1, 0, 0, '3860', '1792')")
        ' Every document from NeuerBeleg names K70000, and the tests expect it to pass the
        ' creditor check where K99999 fails.
        Execute("Zusatzkosten", "INSERT INTO KHKKontokorrent (Mandant, Kto) VALUES (1, 'K70000')")
        _session = ApplicationEngine.CreateSession("Zusatzkosten", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
        ' Company 1 matches the Mandant column of every row entered above.
        Mandant = _session.CreateMandant(1)
    End Sub

    Public ReadOnly Property OMan As OLInt.Mandant
        Get
            ' Each read builds a new COM wrapper around the same engine company, so callers that
            ' need one object keep the first they get.
            Return New OLInt.Mandant(Mandant)
        End Get
    End Property

    ''' <summary>A saved purchase document of creditor K70000 with lines of the given values, quantities and weights.</summary>
    Public Function NeuerBeleg(ParamArray zeilen As Decimal()()) As Beleg
        ' A purchase document with Kennzeichen EWE for K70000; lines are added before Save so they
        ' are stored with it.
        Dim beleg As New Beleg(Mandant, OLAbfITool90.AbfErfassungsart.olEinkauf) With {.Kennzeichen = "EWE", .A0Empfaenger = "K70000"}
        For Each z In zeilen
            ' Each row is value, quantity and weight: z(0) the line total, z(1) both quantity and
            ' base quantity, z(2) the weight; article numbers A0, A1 and so on come from the line
            ' count before the add.
            beleg.Positionen.Add(New BelegPosition(beleg) With {.Artikelnummer = "A" & beleg.Positionen.Count, .Gesamtpreis = z(0), .Menge = z(1), .MengeBasis = z(1), .Mengeneinheit = "Stk", .Gewicht = z(2)})
        Next
        ' Saved before it is returned; the tests key cost splits by the Handle of the saved lines.
        beleg.Save()
        Return beleg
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
        ' Released in reverse of creation; pools are cleared so no connection outlives the server.
        Mandant.Dispose()
        _session.Dispose()
        SqlConnection.ClearAllPools()
        _server.Dispose()
    End Sub

End Class
