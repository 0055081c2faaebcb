' Example of the host's part for 022: a company database in the SQL Server stand-in (SAGEDE_SQLSERVER)
' with the host's and the cost tables and a freight cost type; a purchase document is entered and saved,
' its freight is added through the zalreTec objects the host creates by ProgId, the document's save hook
' stores the costs, and the cost store reads them back.
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.Shared.Tools

Module Program

    ''' <summary>
    ''' Each statement gets its own connection as sa with no parameters, so values are written into
    ''' the SQL text.
    ''' </summary>
    Sub Execute(database As String, sql As String)
        Using c As New SqlConnection(HostDatabase.ConnectionString(database, "sa", ""))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Sub Main()
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = 'Zusatzkosten') DROP DATABASE Zusatzkosten")
        Execute("master", "CREATE DATABASE Zusatzkosten")
        ' All Tables scripts run first, then only the files in Sql whose names start with aba.
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("Zusatzkosten", File.ReadAllText(script))
        Next
        Execute("Zusatzkosten", "INSERT INTO abaZkArten (Mandant, Id, Kostenart, Bezeichnung, Aktiv, MitRueckstellung, Preisfindung, Zuordnungsart, Umlageverfahren, Sachkonto, Gegenkonto) " &
                                "VALUES (1, 0, 'FRACHT', 'Fracht', 1, 1, 0, 0, 0, '3800', '1790')")

        ' Nested Using blocks dispose the company before the session, even on an exception.
        Using session = ApplicationEngine.CreateSession("Zusatzkosten", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
            Using mandant = session.CreateMandant(1)
                Dim oMan As New Sagede.OfficeLine.Interop90.Mandant(mandant)
                ' The same ErrorCollection collects messages from the licence check and from the
                ' after-save hook, so the summary printed next covers only the licence check.
                Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
                Dim lic = ComObjectFactory.CreateObject("zalreTec.LicProvider")
                Console.WriteLine("Licence valid: " & lic.LicenseValid(oMan, 0, True, errors) & " (" & errors.GetRealObject().GetDescriptionSummary() & ")")

                Dim beleg As New Beleg(mandant, OLAbfITool90.AbfErfassungsart.olEinkauf) With {.Kennzeichen = "EWE", .A0Empfaenger = "K70000"}
                beleg.Positionen.Add(New BelegPosition(beleg) With {.Artikelnummer = "A1", .Menge = 1, .MengeBasis = 1, .Gesamtpreis = 100D})
                beleg.Positionen.Add(New BelegPosition(beleg) With {.Artikelnummer = "A2", .Menge = 3, .MengeBasis = 3, .Gesamtpreis = 300D})
                ' The document is saved before any costs are added, so it has a Handle when it is
                ' wrapped and when the hook and the loaders use it.
                beleg.Save()
                Dim oBeleg As New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(beleg)

                Dim manager = ComObjectFactory.CreateObject("zalreTec.ZusatzkostenManager")
                Dim zk = manager.oInitBelegZusatzkosten(oMan, oBeleg)
                ' "FRACHT" matches the Kostenart of the cost type row inserted above.
                Dim fracht = manager.oAddBelegZusatzkostenItem(oMan, oBeleg, "FRACHT", zk)
                fracht.cGesamtBetragEW = 40D
                ' The amount is set first, then passed to the item's calculator, so the change
                ' works with the 40.
                fracht.oKostenCalculator.ChangeZusatzkosten(fracht, 2)

                Dim hooks = ComObjectFactory.CreateObject("zalreTec.CommonMethodHelper")
                ' The hook is called by hand after beleg.Save(), so the costs are stored against a
                ' document that already exists.
                Console.WriteLine("After save hook: " & hooks.ExecuteBelegAfterSave(oMan, oBeleg, 0, True, True, errors))

                ' A fresh collection is filled from the database through the data provider, not
                ' from zk in memory, so the output shows what was stored.
                Dim geladen = ComObjectFactory.CreateObject("zalreTec.ZusatzkostenCol")
                ComObjectFactory.CreateObject("zalreTec.ZusatzkostenDataPr").LoadZusatzkostenBeleg(oMan, geladen, oBeleg)
                Console.WriteLine("Costs of document " & beleg.Handle & " read back: " & geladen.Count)
                For Each item In geladen
                    Console.WriteLine("  " & item.sToString() & ", creditor " & item.sKreditor)
                    For Each p In beleg.Positionen
                        ' The split amount is looked up by each line's Handle and assigned to a
                        ' Decimal, which converts the late-bound value.
                        Dim betrag As Decimal = item.oZusatzkostenSplit.cBetrag(p.Handle)
                        Console.WriteLine("    line " & p.Position & " (BelPosID " & p.Handle & "): " & betrag.ToString("0.00"))
                    Next
                Next
                ' "K70000" is the document's A0Empfaenger set above.
                Console.WriteLine("Accruals of K70000: " & ComObjectFactory.CreateObject("zalreTec.abaZkRueckstItemDP").gbKreditorZusatzkostenRueckstellungenExists(oMan, "K70000", False))
            End Using
        End Using
    End Sub

End Module
