' Example of the host's part for 041: a company database in the SQL Server stand-in (SAGEDE_SQLSERVER) with the
' host's tables, a purchase document that received two batches of a material and a finished production order that
' used both (its feedback: two material issues and a finished report with two hours at a work station). Through the
' abaIChargenKostenA90 objects the host creates by ProgId the purchase batches are costed, the order is costed and
' saved, the produced batch's cost is read, and a manual cost is set and reset.
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop
Imports Sagede.Shared.Tools

Module Program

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
        Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = 'Chargenkosten') DROP DATABASE Chargenkosten")
        Execute("master", "CREATE DATABASE Chargenkosten")
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("Chargenkosten", File.ReadAllText(script))
        Next
        Execute("Chargenkosten", "INSERT INTO KHKEKBelege (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (1, 1, 2026, 'EWE', 1, '2026-12-01', 'K70000');" &
                "INSERT INTO KHKEKBelegePositionen (Mandant, BelPosID, BelID, Position, Artikelnummer, AuspraegungID, Menge, MengeBasis, Mengeneinheit, Charge, Einzelpreis) VALUES " &
                "(1, 1, 1, 1, 'MEHL', 0, 50, 50, 'kg', 'M-0412', 0.80), (1, 2, 1, 2, 'MEHL', 0, 50, 50, 'kg', 'M-0413', 0.95);" &
                "INSERT INTO KHKPpsArbeitsplaetze (Mandant, Arbeitsplatznummer, Kostensatz, Lohnkostensatz) VALUES (1, 'OFEN', 45, 30);" &
                "INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge, Istmenge, Status, Beendetdatum) VALUES (1, 1, 'BROT', 0, 100, 100, 1, '2026-12-10');" &
                "INSERT INTO KHKPpsRueckmeldungen (Mandant, RueckmeldungID, RueckmeldungTyp, FaBelID, Artikelnummer, Menge, Charge, Arbeitsplatz, Stunden, Datum) VALUES " &
                "(1, 1, 2, 1, 'MEHL', 30, 'M-0412', NULL, 0, '2026-12-10'), (1, 2, 2, 1, 'MEHL', 20, 'M-0413', NULL, 0, '2026-12-10'), (1, 3, 1, 1, 'BROT', 100, 'B-1210', 'OFEN', 2, '2026-12-10')")

        Using session = ApplicationEngine.CreateSession("Chargenkosten", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
            Using mandant = session.CreateMandant(1)
                Dim oMan As New Sagede.OfficeLine.Interop90.Mandant(mandant)
                Dim mgr = ComObjectFactory.CreateObject("abaIChargenKostenA90.IChargenKostenMgr")
                mgr.Initialize(oMan)

                Dim optionen = ComObjectFactory.CreateObject("abaIChargenKostenA90.RecalcOptions")
                optionen.RecalcChargenkostenEinkauf = True
                optionen.BelegartKennzeichen = "EWE"
                Console.WriteLine("Purchase batches costed: " & mgr.RecalcKostenPps(oMan, optionen))

                Dim fa = mgr.FaKostenManager
                fa.Initialize(oMan)
                fa.CalculateAuftrag(1)
                For Each k In fa.AuftrageKosten
                    Console.WriteLine("Order {0}: {1} {2} x {3}, material {4:0.00}, work station {5:0.00}, labour {6:0.00}, total {7:0.00}, per unit {8:0.0000}",
                                      k.BelId, k.Artikelnummer, k.Charge, k.Menge, k.KostenMaterial, k.KostenArbeitsplatzArbeitsplatz, k.KostenArbeitsplatzLohn, k.KostenGesamt, k.ChargeEKPreis)
                Next
                fa.SaveClaculations()

                Dim brot = mgr.GetKosten("BROT", 0, "B-1210")
                Console.WriteLine("Batch B-1210 produced: " & mgr.IstChargeProduced(oMan, "BROT", 0, "B-1210") & ", cost per unit " & brot.Preis)
                brot.KostenManuell = 2.5D
                mgr.SetChargeKostenManuell(brot)
                Console.WriteLine("Manual cost set: " & mgr.GetKosten("BROT", 0, "B-1210").IstKostenManuell & ", " & mgr.GetKosten("BROT", 0, "B-1210").KostenManuell)
                mgr.ResetChargeKostenManuell(brot)
                Console.WriteLine("Manual cost reset: " & mgr.GetKosten("BROT", 0, "B-1210").IstKostenManuell & " (errors: " & mgr.oErrors.Count & ")")
            End Using
        End Using
    End Sub

End Module
