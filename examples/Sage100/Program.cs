/*
 * Sets up a new company database and runs pieces of the ERP side against it, printing results read
 * back with plain SQL. It runs every .sql file under Sql, then seeds one article A100 with
 * pallets, a production order, packing data and a sync template. Next it registers two DCM
 * handlers, opens a session for company 1, runs the pallet jobs and the batch proxy DCM, and
 * finally builds a device database from the template. Run and Scalar each open their own
 * connection to the server named in SAGEDE_SQLSERVER, signing in as sa.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using belnetor.Sage100.Wawi.RENROZO.Chargen;
using belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DCM;
using belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs;
using belnetor.Sage100.Wawi.Waage.RENROZO.DCM;
using belnetor.Sage100.Wawi.Waage.RENROZO.RealTimeData.DataContainers.Charge;
using belnetor.Shared.Data.Sync;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Shared.Customizing;
using Sagede.Shared.Tools;

// The host's part for 018, 020 and 024: set up a company database on the SQL Server named by
// SAGEDE_SQLSERVER (e.g. the stand-in on 127.0.0.1,14330), run the pallet jobs, raise the batch
// hooks as the ERP does, build a device database from a sync template.
class Program
{
    static void Main(string[] args)
    {
        var server = Environment.GetEnvironmentVariable("SAGEDE_SQLSERVER");
        // Without an argument the name carries the time of day, e.g. Sage100Example143005 at
        // 14:30:05, so reruns get distinct names unless they start within the same second; CREATE
        // DATABASE fails on a name that already exists.
        var db = args.Length > 0 ? args[0] : "Sage100Example" + DateTime.Now.ToString("HHmmss");
        Run(server, "master", "CREATE DATABASE " + db);
        // Subfolders are included, and the paths are sorted so that the scripts run in a fixed
        // order whatever order GetFiles returns.
        foreach (var file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sql"), "*.sql", SearchOption.AllDirectories).OrderBy(f => f))
            Run(server, db, File.ReadAllText(file));
        // Two pallet rows share machine M1, place 7 and order 55: one names the article (40 units,
        // with batch CH1), the other names the variant's EAN (20 units). The packing order and its
        // statistic row (120 weighings) belong to A100 and CH1, and the sync template for app mde
        // version 1.0 lists two KHKArtikel columns, filtered to company 1.
        Run(server, db, @"INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'A100', 'Joghurt', 'Stk');
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'A100', 0, '4001234567890');
INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, Menge) VALUES (1, 55, 'A100', 100);
INSERT INTO abaProduktionKonfiguration (Mandant, VarianteProduktion, GS1Basisnummer) VALUES (1, '', '4012345');
INSERT INTO HostProperties (Mandant, PropertyId, Wert) VALUES (1, 250203929, '1');
INSERT INTO abaPalEtiApplikatorPaletten (Mandant, MaschinenNr, Artikelnummer, PlatzID, Herstellungsdatum, ProdAuftragNr, Menge) VALUES (1, 'M1', 'A100', 7, GETDATE(), 55, 40);
INSERT INTO abaPalEtiApplikatorPalettenChargen (Mandant, ApplikatorID, Charge, Verfallsdatum) VALUES (1, 1, 'CH1', '2027-06-30');
INSERT INTO abaPalEtiApplikatorPaletten (Mandant, MaschinenNr, Artikelnummer, PlatzID, Herstellungsdatum, ProdAuftragNr, Menge) VALUES (1, 'M1', '4001234567890', 7, GETDATE(), 55, 20);
INSERT INTO abaVerpackVAuftraege (Mandant, Artikelnummer, Charge, Nennfuellmenge, Tara) VALUES (1, 'A100', 'CH1', 500, 12);
INSERT INTO abaVerpackVStatistik (Mandant, AuftragID, Anzahl, Mittelwert, AnzahlTU1) VALUES (1, 1, 120, 503.5, 2);
INSERT INTO abaSyncVersionTemplate (AppId, AppName, AppVersion) VALUES (1, 'mde', '1.0');
INSERT INTO abaSyncTablesTemplate (AppId, TableName, FilterOffline) VALUES (1, 'KHKArtikel', 'where KHKArtikel.Mandant = 1');
INSERT INTO abaSyncTablesColumnsTemplate (AppId, TableName, ColumnName) VALUES (1, 'KHKArtikel', 'Artikelnummer'), (1, 'KHKArtikel', 'Bezeichnung1');");

        // Both handlers must be registered before the session runs anything; the second is the one
        // ExecuteDCM calls by name below.
        DcmDefinitionManager.Register(ChargeMainContainer.DcmListLoad, new DcmHandler());
        DcmDefinitionManager.Register("belnetorChargeMainContainerProxyChargeToContainer", new DcmProxyHandler());

        // Company 1 matches the Mandant of every seeded row; the session's company is disposed
        // when this block ends.
        using (var man = ApplicationEngine.CreateSession(db, ApplicationToken.Abf, null, new NamePasswordCredential("sa", "x"), SessionBehavior.None).CreateMandant(1))
        {
            new ApplicatorJob(man).Execute();
            new VerarbeitenJobPpsFM(man).Execute();
            Console.WriteLine("Paletten: " + Scalar(server, db, "select count(*) from abaPaletten where IstScanVerarbeitet <> 0"));
            // A sum over no rows is SQL NULL, which ExecuteScalar returns as DBNull, so the output
            // shows an empty quantity rather than 0.
            Console.WriteLine("Fertigmeldungen: " + Scalar(server, db, "select count(*) from KHKPpsRueckmeldungen") + ", Menge " + Scalar(server, db, "select sum(Menge) from KHKPpsRueckmeldungen"));

            // The same object is handed to Load and put into the context's parameter bag under
            // "Errors"; its Count is printed at the end.
            var errors = new ApplicationStateInfo();
            // Article A100, variant 0 and batch CH1 are the keys used in the seeded packing rows.
            var charge = ChargeMainContainer.Load(man, "A100", 0, "CH1", errors);
            var container = new ChargeMainDataContainer();
            var context = new DcmContextChargeMainContainerProxy { ChargeMainContainer = charge, DataContainer = container };
            context.ParameterBag.ObjectValues["Errors"] = errors;
            man.ExecuteDCM("belnetorChargeMainContainerProxyChargeToContainer", context);
            Console.WriteLine("Charge CH1: " + container.VerpackungVAuftraege.Count + " VerpackV-Auftrag, " + container.VerpackungVStatistik.Sum(s => s.Anzahl) + " gewogen, Fehler: " + errors.Count);
        }

        // App name mde and version 1.0 match the seeded sync template rows; this needs the
        // server's connection details again because the company session is closed by now.
        using (var conn = new SqlConnection(new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = db, UserID = "sa", Password = "x" }.ConnectionString))
            Console.WriteLine("Geraetedatenbank: " + new LocalDbInitializerJob().CreateDb(conn, "init", "mde", "1.0", DatabaseEngine.Sqlite));
    }

    /// <summary>
    /// SqlCommand does not understand GO, so the script is split at lines holding only GO (any
    /// case, any surrounding whitespace) and each non-blank batch runs in turn on one open
    /// connection; "CREATE TABLE A ...\nGO\nCREATE TABLE B ..." becomes two commands.
    /// </summary>
    static void Run(string server, string db, string sql)
    {
        using (var c = new SqlConnection(new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = db, UserID = "sa", Password = "x" }.ConnectionString))
        {
            c.Open();
            foreach (var batch in Regex.Split(sql, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(b => b.Trim() != ""))
                using (var cmd = new SqlCommand(batch, c))
                    cmd.ExecuteNonQuery();
        }
    }

    /// <summary>
    /// Gives the first column of the first row, null when there are no rows and DBNull for an SQL
    /// NULL.
    /// </summary>
    static object Scalar(string server, string db, string sql)
    {
        using (var c = new SqlConnection(new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = db, UserID = "sa", Password = "x" }.ConnectionString))
        using (var cmd = new SqlCommand(sql, c))
        {
            c.Open();
            return cmd.ExecuteScalar();
        }
    }
}
