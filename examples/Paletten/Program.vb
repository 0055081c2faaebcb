' Example of the host's part for the pallet facade 029 (lorroNix): the host signs in, saves a
' delivery note and, around its save, hands two new pallets to the document's pallet manager; then
' it exports the document's pallets for the truck. The database lives in the SQL Server stand-in
' (SAGEDE_SQLSERVER; when unset, one is started in this process).
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop
Imports Sagede.OfficeLine.Wawi.BelegEngine

Module Program

    Const Datenbank As String = "OLPalettenBeispiel"

    Sub Ausfuehren(database As String, sql As String, ParamArray werte() As Object)
        Using c As New SqlConnection(HostDatabase.ConnectionString(database, "sa", "")), cmd As New SqlCommand(sql, c)
            ' The Select overload with an index pairs each value with its position, so the first
            ' value gets the name @p0.
            cmd.Parameters.AddRange(werte.Select(Function(w, i) New SqlParameter("@p" & i, w)).ToArray())
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 when the export succeeds and 1 when ExportBelegPaletten2 reports failure; an
    ''' exception still runs the Finally block and then propagates.
    ''' </summary>
    Function Main() As Integer
        Dim server As SqlServerStandIn.Server = Nothing
        ' A server is started only when SAGEDE_SQLSERVER is unset or empty. The variable is then
        ' set to its loopback address, so later code in this process that reads the variable
        ' reaches that server.
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("SAGEDE_SQLSERVER")) Then
            ' The port the server actually uses is read back from server.Port on the next line.
            server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "paletten-beispiel"))
            Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," & server.Port)
        End If
        Try
            ' The host's database: its tables and the pallet tables, company 1 with article, customer, carrier.
            Dim exportOrdner = Path.Combine(Path.GetTempPath(), "paletten-export")
            ' This runs against master because SQL Server cannot drop the database a connection is
            ' using. Dropping first makes every run start from an empty database.
            Ausfuehren("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = '" & Datenbank & "') DROP DATABASE " & Datenbank)
            Ausfuehren("master", "CREATE DATABASE " & Datenbank)
            Dim ordner = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sql")
            ' All scripts under Sql\Tables run before the scripts directly in Sql. Each file goes
            ' to the server as one batch, so a script that uses GO separators would fail here.
            For Each script In Directory.GetFiles(Path.Combine(ordner, "Tables"), "*.sql").Concat(Directory.GetFiles(ordner, "*.sql"))
                Ausfuehren(Datenbank, File.ReadAllText(script))
            Next
            Ausfuehren(Datenbank, "INSERT INTO abaPalettenEinstellungen (Mandant, Betriebsnummer, Reserveziffer, ExportVerzeichnis) VALUES (1, 4012345, 3, @p0)", exportOrdner)
            Ausfuehren(Datenbank, "INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'A-100', 'Apfelsaft 1 l', 'Fl')")
            Ausfuehren(Datenbank, "INSERT INTO KHKKontokorrent (Mandant, Kto, Adresse) VALUES (1, 'D10000', 4711)")
            Ausfuehren(Datenbank, "INSERT INTO abaLadungstraeger (Mandant, Kennzeichen, Typ, Bezeichnung, Laenge, Breite, Hoehe, Gewicht) VALUES (1, 'EUR', 0, 'Europalette', 1200, 800, 144, 25)")
            ' Manual pallets go into stock; a delivery note (VL) takes them out.
            Ausfuehren(Datenbank, "INSERT INTO abaPalettenVerhalten (Mandant, EventType, Kennzeichen, LagerWirkung) VALUES (1, 5, '', 1)")
            Ausfuehren(Datenbank, "INSERT INTO abaPalettenVerhalten (Mandant, EventType, Kennzeichen, LagerWirkung) VALUES (1, 1, 'VL', -1)")

            ' The session signs in as sa, and company 1 is the Mandant value of every row inserted
            ' above.
            Dim session = ApplicationEngine.CreateSession(Datenbank, ApplicationToken.Abf, Nothing, New Sagede.Shared.Tools.NamePasswordCredential("sa", ""), SessionBehavior.None)
            Dim mandant = session.CreateMandant(1)
            Dim oMan As OLSysIInterop90.Mandant = New Sagede.OfficeLine.Interop90.Mandant(mandant)

            ' Two pallets entered by hand: new NVE, one line each, customer, carrier.
            Dim verhalten = DirectCast(ComObjectFactory.CreateObject("lorroNix.BehaviorConfig"), lorroNix.BehaviorConfig)
            ' Create must run before Initialize on the next lines, because the same configuration
            ' object is passed into the manual pallet manager.
            verhalten.Create(oMan)
            Dim manuell = DirectCast(ComObjectFactory.CreateObject("lorroNix.PalManagerManuell"), lorroNix.PalManagerManuell)
            manuell.Initialize(oMan, verhalten, True)
            Dim paletten As New List(Of lorroNix.abaPalette)
            ' 480 plus 360 gives 840, the quantity of the delivery note line below.
            For Each menge In {480D, 360D}
                Dim pal = manuell.GetNewPalette("", 0)
                Dim pos = pal.oAddPosition("A-100", 0)
                pos.SetMenge(menge, 0)
                pal.bSetKunde("D10000")
                Dim lt = DirectCast(ComObjectFactory.CreateObject("lorroNix.jallaRexPos"), lorroNix.jallaRexPos)
                lt.Initialize(oMan, pal)
                ' "EUR" is the Kennzeichen of the load carrier row inserted into abaLadungstraeger
                ' above.
                lt.bInitFromStammdaten("EUR", lorroNix.Ladungstraegertyp.Ladungstraeger)
                paletten.Add(pal)
            Next
            ' This runs once, after both pallets are built, not once per pallet.
            manuell.ExecuteAfterOL()

            ' The delivery note; its pallet manager runs before and after the host saves it.
            Dim beleg As New Beleg(mandant, OLAbfITool90.AbfErfassungsart.olVerkauf) With {.Kennzeichen = "VL", .A0Empfaenger = "D10000"}
            ' Menge and MengeBasis are both 840, the sum of the two pallet quantities.
            beleg.Positionen.Add(New BelegPosition(beleg) With {.Artikelnummer = "A-100", .Menge = 840D, .MengeBasis = 840D, .Mengeneinheit = "Fl"})
            Dim oBeleg As OLAbfIBeleg90.AbfBeleg = New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(beleg)
            Dim basis = DirectCast(ComObjectFactory.CreateObject("lorroNix.BasicFunctions"), lorroNix.BasicFunctions)
            ' The manager comes from the wrapped document, so the pallets added next belong to
            ' this delivery note.
            Dim manager = basis.goGetPalettenManager(oMan, oBeleg)
            For Each pal In paletten
                manager.AddPalette2Beleg(pal, oBeleg)
            Next
            ' The order is fixed: pallets are added, then ExecuteBeforeOL, then the host's Save,
            ' then ExecuteAfterOL.
            manager.ExecuteBeforeOL()
            beleg.Save()
            manager.ExecuteAfterOL()
            Dim daten = DirectCast(ComObjectFactory.CreateObject("lorroNix.PalettenDataProvider"), lorroNix.PalettenDataProvider)
            ' The pallets are read back only after Save and ExecuteAfterOL, so the list reflects
            ' what was stored for the document.
            Dim belegPaletten = daten.GetPalettenFromBeleg(oMan, oBeleg, True)
            Console.WriteLine("Lieferschein {0} (BelID {1}) gespeichert mit {2} Paletten:", beleg.Belegnummer, beleg.Handle, belegPaletten.Count)
            For Each pal As lorroNix.abaPalette In belegPaletten
                Console.WriteLine("  NVE {0}  im Bestand: {1}", basis.gsFormatVersandeinheit(oMan, pal.sVersandeinheit), pal.bIstInBestand)
            Next

            ' Export of the document's pallets, loaded onto a truck.
            Dim export = DirectCast(ComObjectFactory.CreateObject("lorroNix.ExportHelper"), lorroNix.ExportHelper)
            Dim exportId As Integer, datei As String = ""
            ' exportId and datei are printed, and datei is read, after this call, so the code
            ' relies on the call setting both.
            If Not export.ExportBelegPaletten2(oMan, beleg.Handle, OLAbfITool90.AbfErfassungsart.olVerkauf, exportId, datei, "LKW-1", "HH-PL 100", "M. Fahrer") Then
                Console.WriteLine("Export fehlgeschlagen")
                Return 1
            End If
            Console.WriteLine("Export {0}: {1}", exportId, datei)
            Console.Write(File.ReadAllText(datei))
            mandant.Dispose()
            Return 0
        Finally
            SqlConnection.ClearAllPools()
            If server IsNot Nothing Then server.Dispose()
        End Try
    End Function

End Module
