' Example of the host's part for the production facades: 028 (brileVo: split a production order, complete
' finish report), 047 (abaISerienNr90: serial numbers from a number range, licence query) and 046 (selveZo:
' rough plan of a week with capacities, CSV export). Argument pps, seriennummern or grobplan runs one of them,
' none runs all. The database lives in the SQL Server stand-in (SAGEDE_SQLSERVER; when unset, one is started
' in this process). The host creates the facades by ProgId and binds late, as over COM.
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop

Module Program

    Const Datenbank As String = "OLProduktionBeispiel"

    ''' <summary>
    ''' Without a second argument a statement runs in the example database. No parameters are bound,
    ''' so every value is written into the SQL text.
    ''' </summary>
    Sub Ausfuehren(sql As String, Optional database As String = Datenbank)
        Using c As New SqlConnection(HostDatabase.ConnectionString(database, "sa", "")), cmd As New SqlCommand(sql, c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Production order 1001 (90 SAFT, with one line of 45 APFEL) is split and then given a
    ''' complete finish report. Splitter and manager are declared as Object, so every member call is
    ''' resolved at run time, as over COM.
    ''' </summary>
    Sub Pps(oMan As OLSysIInterop90.Mandant)
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge) VALUES (1, 1001, 'SAFT', 90)")
        Ausfuehren("INSERT INTO KHKPpsFaPositionen (Mandant, FaBelID, Position, Artikelnummer, Menge) VALUES (1, 1001, 1, 'APFEL', 45)")
        Dim splitter As Object = ComObjectFactory.CreateObject("brileVo.FertigungsauftragSplitter")
        splitter.Initialize(oMan, 1001, False)
        splitter.SplitPrepare(3, 0)
        splitter.Execute()
        ' FaBelege is enumerated late-bound, so each element's FaBelID, Menge and Artikelnummer
        ' are looked up by name when read.
        For Each fa In splitter.FaBelege
            Console.WriteLine("Fertigungsauftrag {0}: {1} {2}", fa.FaBelID, fa.Menge, fa.Artikelnummer)
        Next
        Dim manager As Object = ComObjectFactory.CreateObject("brileVo.FaBelegManager")
        Dim fm = manager.PrepareGesamtRueckmeldung(oMan, 1001, 30D, False, True)
        fm.Execute()
        Console.WriteLine("Gesamtfertigmeldung 1001: {0} Rückmeldung(en) über {1}", fm.lAnzahlRueckmeldungen, fm.cIstMenge)
    End Sub

    ''' <summary>
    ''' One number range row with an empty Artikelnummer, prefix SN and 6 digits is inserted before
    ''' any number is drawn.
    ''' </summary>
    Sub Seriennummern(oMan As OLSysIInterop90.Mandant)
        Ausfuehren("INSERT INTO abaSeriennummernNummernkreise (Mandant, Artikelnummer, Praefix, Stellen, LetzteNummer) VALUES (1, '', 'SN', 6, 0)")
        Dim fn As Object = ComObjectFactory.CreateObject("abaISerienNr90.SerienNrFunctions")
        Dim item As Object = ComObjectFactory.CreateObject("abaISerienNrErw90.SerienNrItem")
        item.sArtikelnummer = "SAFT"
        Dim fehler As New Sagede.OfficeLine.Interop90.ErrorCollection()
        ' Each pass draws one number from the range. The same ErrorCollection is reused for both
        ' passes.
        For i = 1 To 2
            Dim neu = fn.goCreateSeriennummer(oMan, item, "", False, fehler, True)
            Console.WriteLine("Seriennummer: {0}", neu.sSeriennummer)
        Next
        Dim basis As Object = ComObjectFactory.CreateObject("abaISerienNr90.BasicFunctions")
        Console.WriteLine("Lizenz Seriennummernverwaltung: {0}", basis.gbHatLizenzSeriennummernverwaltung(oMan))
    End Sub

    ''' <summary>
    ''' One workplace, ABF1, is set up, with grouping data for SAFT and two production orders (2001
    ''' and 2002) that start a week apart. The IDs differ from order 1001 in Pps, so running all
    ''' parts in one database does not collide.
    ''' </summary>
    Sub Grobplan(oMan As OLSysIInterop90.Mandant)
        Ausfuehren("INSERT INTO abaGrobplanEinstellungen (Mandant, AnzahlIntervalleVorschau) VALUES (1, 2)")
        Ausfuehren("INSERT INTO KHKPpsArbeitsplaetze (Mandant, Arbeitsplatznummer, Bezeichnung, KapazitaetTag) VALUES (1, 'ABF1', 'Abfüllung 1', 480)")
        Ausfuehren("INSERT INTO abaGrobplanArtikel (Mandant, Artikelnummer, Arbeitsplatz, Stueckzeit, MengeProPalette) VALUES (1, 'SAFT', 'ABF1', 2, 100)")
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge, Arbeitsplatz, Sollstarttermin) VALUES (1, 2001, 'SAFT', 800, 'ABF1', '2027-01-12')")
        Ausfuehren("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge, Arbeitsplatz, Sollstarttermin) VALUES (1, 2002, 'SAFT', 900, 'ABF1', '2027-01-19')")
        Dim plan As Object = ComObjectFactory.CreateObject("selveZo.GrobplManager")
        plan.InitializeKalenderwochen(oMan, 202702)
        plan.InitializeGrobplanCollection()
        ' Index 0 is taken as the workplace; ABF1 is the only workplace inserted here.
        Dim ap = plan.grobplanApCollection(0)
        Dim intervalle As selveZo.GrobplanIntervallCol = plan.GrobplanIntervalle
        ' Intervals are read by index from 0 to Count - 1; an empty collection gives no lines.
        For i = 0 To intervalle.Count - 1
            Dim iv = intervalle.ItemByIndex(i)
            Console.WriteLine("{0} {1}: Menge {2}, Kapazität {3} min, frei {4} min", ap.arbeitsplatz, iv.IntervallToString(False), ap.FertigungsmengeGesamtKalenderwoche(iv.intervall),
                              ap.GetGesamtKapazitaet(iv.intervall, 0), ap.GetKapazitaetZeitFrei(iv.intervall, 0))
        Next
        ' The CSV goes to a fixed name in the temp folder, and its line count is printed after the
        ' export.
        Dim datei = Path.Combine(Path.GetTempPath(), "grobplan-beispiel.csv")
        Dim export As Object = ComObjectFactory.CreateObject("selveZo.ExportManager")
        export.Initialize(oMan, datei, 0)
        export.SetCollectionGrobplanAp(plan.grobplanApCollection)
        export.ExportToExcel()
        Console.WriteLine("Export: {0} ({1} Zeilen)", datei, File.ReadAllLines(datei).Length)
    End Sub

    ''' <summary>
    ''' The first argument is lower-cased, so "PPS" also selects Pps. An argument that matches no
    ''' part runs nothing and still returns 0.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim server As SqlServerStandIn.Server = Nothing
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("SAGEDE_SQLSERVER")) Then
            server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "produktion-beispiel"))
            Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & server.Port)
        End If
        Try
            Ausfuehren("IF EXISTS (SELECT name FROM sys.databases WHERE name = '" & Datenbank & "') DROP DATABASE " & Datenbank, "master")
            Ausfuehren("CREATE DATABASE " & Datenbank, "master")
            Dim ordner = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sql")
            ' Only these named scripts run after the Tables folder, in this order. A file missing
            ' from Sql makes ReadAllText throw.
            Dim eigene = {"abaPpsGesamtFm.sql", "abaLagerbestaendeHistorie.sql", "abaLagerbestaendeHistorieBuchungen.sql", "Seriennummern.sql", "Paletten.sql", "Grobplan.sql"}
            For Each script In Directory.GetFiles(Path.Combine(ordner, "Tables"), "*.sql").Concat(eigene.Select(Function(n) Path.Combine(ordner, n)))
                Ausfuehren(File.ReadAllText(script))
            Next
            Ausfuehren("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'SAFT', 'Apfelsaft 1 l', 'Fl')")
            Dim session = ApplicationEngine.CreateSession(Datenbank, ApplicationToken.Abf, Nothing, New Sagede.Shared.Tools.NamePasswordCredential("sa", ""), SessionBehavior.None)
            ' Using disposes the company even when a part throws.
            Using mandant = session.CreateMandant(1)
                Dim oMan As OLSysIInterop90.Mandant = New Sagede.OfficeLine.Interop90.Mandant(mandant)
                Dim teil = If(args.Length > 0, args(0).ToLowerInvariant(), "")
                ' An empty selection runs all three parts, in the order Pps, Seriennummern,
                ' Grobplan.
                If teil = "" OrElse teil = "pps" Then Pps(oMan)
                If teil = "" OrElse teil = "seriennummern" Then Seriennummern(oMan)
                If teil = "" OrElse teil = "grobplan" Then Grobplan(oMan)
            End Using
            Return 0
        Finally
            SqlConnection.ClearAllPools()
            If server IsNot Nothing Then server.Dispose()
        End Try
    End Function

End Module
