Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine

''' <summary>
''' Starts the SQL Server stand-in in this process, creates one database from the host's and the
''' pallet engines' table scripts with company 1 (NVE prefix 4012345, extension digit 3), two
''' articles, a customer, a pallet board and a label configuration, and signs in.
''' </summary>
Public Class PalettenFixture
    Implements IDisposable

    Public ReadOnly Server As SqlServerStandIn.Server
    Public ReadOnly Session As Session
    Public ReadOnly Mandant As Mandant
    Public ReadOnly Man As OLSysIInterop90.Mandant

    Public Sub New()
        ' Port 0 is passed, and the port actually used is read back from Server.Port. The data
        ' folder is unique per fixture under the temp path.
        Server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "paletten-tests-" & Guid.NewGuid().ToString("N")))
        ' This must be set before CreateSession, because the host takes its SQL Server address
        ' from this per-process setting.
        Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & Server.Port)
        Using c As New SqlConnection(Server.ConnectionString("master"))
            c.Open()
            Using cmd As New SqlCommand("CREATE DATABASE Paletten", c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim ordner = Path.Combine(Path.GetDirectoryName(GetType(PalettenFixture).Assembly.Location), "Sql")
        ' Scripts in Sql\Tables run before those directly in Sql. Within each folder the order is
        ' whatever Directory.GetFiles returns, which is not guaranteed to be sorted.
        For Each script In Directory.GetFiles(Path.Combine(ordner, "Tables"), "*.sql").Concat(Directory.GetFiles(ordner, "*.sql"))
            Ausfuehren(File.ReadAllText(script))
        Next
        ' Betriebsnummer 4012345 and extension digit 3 feed every NVE built in the tests. Company
        ' 2 gets no such row, which the pallet number test relies on.
        Ausfuehren("INSERT INTO abaPalettenEinstellungen (Mandant, Betriebsnummer, Reserveziffer, ExportVerzeichnis) VALUES (1, 4012345, 3, @p0)", Path.Combine(Path.GetTempPath(), "paletten-tests-export"))
        Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'A-100', 'Apfelsaft 1 l', 'Fl')")
        Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'B-200', 'Birnensaft 1 l', 'Fl')")
        Ausfuehren("INSERT INTO KHKKontokorrent (Mandant, Kto, Adresse) VALUES (1, 'D10000', 4711)")
        Ausfuehren("INSERT INTO abaLadungstraeger (Mandant, Kennzeichen, Typ, Bezeichnung, Laenge, Breite, Hoehe, Gewicht) VALUES (1, 'EUR', 0, 'Europalette', 1200, 800, 144, 25)")
        Ausfuehren("INSERT INTO abaPalettenVerhalten (Mandant, EventType, Kennzeichen, LagerWirkung) VALUES (1, 5, '', 1)")
        ' Each entry is Name|Wert, split at the bar into one article-level row for A-100 (empty
        ' Kto). Lagen 4, StckLage 10 and UmrechnungHandelseinheit 12 give 480 units per pallet.
        For Each eintrag In {"PalettenetikettName|Palette.rpt", "PalettenetikettDrucker|Etikettendrucker", "PalettenetikettAnzahl|2", "Lagen|4", "StckLage|10", "UmrechnungHandelseinheit|12", "Ladungstraeger|EUR"}
            Dim teile = eintrag.Split("|"c)
            Ausfuehren("INSERT INTO abaEtikettenConfig (Mandant, Artikelnummer, AuspraegungID, Kto, Name, Wert) VALUES (1, 'A-100', 0, '', @p0, @p1)", teile(0), teile(1))
        Next
        Session = ApplicationEngine.CreateSession("Paletten", ApplicationToken.Abf, Nothing, New Sagede.Shared.Tools.NamePasswordCredential("sa", ""), SessionBehavior.None)
        Mandant = Session.CreateMandant(1)
        Man = New Sagede.OfficeLine.Interop90.Mandant(Mandant)
    End Sub

    Public Sub Ausfuehren(sql As String, ParamArray werte() As Object)
        Using c As New SqlConnection(Server.ConnectionString("Paletten")), cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddRange(werte.Select(Function(w, i) New SqlParameter("@p" & i, w)).ToArray())
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns ExecuteScalar's result: the first column of the first row, Nothing when there are no
    ''' rows, and DBNull for a SQL NULL.
    ''' </summary>
    Public Function Wert(sql As String, ParamArray werte() As Object) As Object
        Using c As New SqlConnection(Server.ConnectionString("Paletten")), cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddRange(werte.Select(Function(w, i) New SqlParameter("@p" & i, w)).ToArray())
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The host's create-by-ProgId.</summary>
    Public Function Erzeugen(Of T)(progId As String) As T
        ' DirectCast throws InvalidCastException if the created object is not a T.
        Return DirectCast(Sagede.OfficeLine.Interop.ComObjectFactory.CreateObject(progId), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Mandant.Dispose()
        ' Closes the pooled connections left by Ausfuehren and Wert before the server is stopped.
        SqlConnection.ClearAllPools()
        Server.Dispose()
    End Sub

End Class

''' <summary>
''' Every test class marked Collection("Paletten") shares one PalettenFixture, created before the
''' first of them and disposed after the last. xUnit runs these classes one after another.
''' </summary>
<CollectionDefinition("Paletten")>
Public Class PalettenCollection
    Implements ICollectionFixture(Of PalettenFixture)
End Class
