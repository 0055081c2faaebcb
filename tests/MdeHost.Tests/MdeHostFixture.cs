/*
 * Starts, once per process and on the first read of Client, a SqlServerStandIn SQL Server and an
 * OWIN app server in this process. It creates three databases and runs the shipped Sql scripts in
 * two of them. It then registers the three connections with ConnectionsManager, seeds test rows
 * and opens the web app on a free port. Cleanup runs at process exit. GetJson and Json are the
 * helpers tests use to read and send JSON through the shared client.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using belnetor.App.Server.Domain.Hosting;
using belnetor.Shared.Data;
using Dapper;
using Microsoft.Owin.Hosting;
using Newtonsoft.Json.Linq;

namespace MdeHost.Tests
{
    /// <summary>
    /// One app server per test run, in this process, with the MDE plug-in (belnetor.Mde.Host.dll lies
    /// next to belnetor.App.Server.Domain.dll). Connections: "mde" and "mde2" (databases made from the
    /// shipped scripts in Sql/, seeded below) and "leer" (a database without the MDE tables).
    /// </summary>
    public static class MdeHostFixture
    {
        /// <summary>
        /// Lazy's default mode runs start once even if tests touch Client concurrently; if start
        /// throws, every later read rethrows that exception.
        /// </summary>
        private static readonly Lazy<HttpClient> client = new Lazy<HttpClient>(start);
        public static HttpClient Client { get { return client.Value; } }
        /// <summary>
        /// Set only inside start, so it stays null until Client has been read.
        /// </summary>
        public static string BaseUrl { get; private set; }

        private static SqlServerStandIn.Server sql;

        private static HttpClient start()
        {
            // Each run gets its own temporary folder, holding the connection store and the
            // database files.
            var dir = Path.Combine(Path.GetTempPath(), "mdehost-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // At exit the SQL server is disposed before its folder is deleted, since its files lie
            // inside it.
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { sql.Dispose(); Directory.Delete(dir, true); };
            // Set before the first ConnectionsManager.Instance use below.
            ConnectionsManager.StoreFile = Path.Combine(dir, "connections.json");
            sql = SqlServerStandIn.Server.Start(0, Path.Combine(dir, "sql"));

            // The connection "x" to master is only used to create the databases and is never
            // registered.
            using (var db = connection("x", "master").GetDbConnection())
                db.Execute("CREATE DATABASE mde; CREATE DATABASE mde2; CREATE DATABASE leer");
            var binDir = Path.GetDirectoryName(typeof(MdeHostFixture).Assembly.Location);
            // mde and mde2 get the same schema, and leer gets no scripts.
            foreach (var name in new[] { "mde", "mde2" })
            {
                var c = connection(name, name);
                using (var db = c.GetDbConnection())
                    foreach (var script in Directory.GetFiles(Path.Combine(binDir, "Sql"), "*.sql"))
                        db.Execute(File.ReadAllText(script));
                ConnectionsManager.Instance.AddConnection(c);
            }
            ConnectionsManager.Instance.AddConnection(connection("leer", "leer"));
            // Seeding runs after the connections are registered, because it opens them by name
            // through ConnectionsManager.
            seed();

            // The app server starts only after the data is in place, so the first request sees it.
            BaseUrl = "http://127.0.0.1:" + freePort();
            // The handle returned by WebApp.Start is not kept, so the app server runs until the
            // process ends.
            WebApp.Start<Startup>(BaseUrl + "/");
            return new HttpClient { BaseAddress = new Uri(BaseUrl) };
        }

        private static DataConnection connection(string name, string database)
        {
            // Every connection uses the same server, the sa login and ManId 1, and only the
            // database differs.
            return new DataConnection { Name = name, Server = "127.0.0.1," + sql.Port, Database = database, User = "sa", Password = "x", ManId = 1 };
        }

        /// <summary>
        /// Two devices (MDE01 logged in once more, later, against mde2), users, document types, a
        /// target document (WE, list 1) and an MDE document of MDE01 with two positions (the second a
        /// sub-position of the first) and references, scanned quantities, and a batch with a best-before date.
        /// </summary>
        private static void seed()
        {
            // In the target documents, 500 is free, 501 is locked by MDE02, 502 is locked by MDE01
            // and 503 belongs to Mandant 2. Aktiv and IstSollBeleg use -1 for true and 0 for
            // false. The browser fields are inserted out of INDEX order. The second MDE position
            // points to the first through MdeBelPosStID. Scanned quantities for target 500/11 come
            // from two devices. Batch CH-7 of A-100 exists in both Mandants with different
            // best-before dates.
            using (var db = ConnectionsManager.Instance.GetDbConnection("mde"))
            {
                db.Execute(@"INSERT INTO abaMDEGeraete (MachineID, AppName, AppVersion, Bearbeiter, DatumLetzteAnmeldung, IpAddress) VALUES ('MDE01', 'MDE Belege', '1.0.0.0', 'Anna', '2026-12-10T08:00:00', '127.0.0.11');
                    INSERT INTO abaMDEGeraete (MachineID, AppName, AppVersion, Bearbeiter, DatumLetzteAnmeldung, IpAddress) VALUES ('MDE02', 'MDE Belege', '1.0.0.0', 'Bert', '2026-12-12T08:00:00', '127.0.0.12');
                    INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Anna', 'a', 'Lager');
                    INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Bert', 'b', 'Versand');
                    INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Beschreibung, Aktiv, IstSollBeleg, SollBelegBrowserID) VALUES ('WE', 'Wareneingang', 'Eingang gegen Bestellung', -1, -1, 1);
                    INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Beschreibung, Aktiv) VALUES ('INV', 'Inventur', NULL, -1);
                    INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Beschreibung, Aktiv) VALUES ('ALT', 'Alt', NULL, 0);
                    INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Beschreibung, Aktiv) VALUES ('OHNE', 'Ohne Liste', NULL, -1);
                    INSERT INTO abaMdeBrowser (ID, [Table], Clause) VALUES (1, 'abaMdeBelege', 'IstSollBeleg = -1');
                    INSERT INTO abaMdeBrowserFields (ID, [INDEX], FieldName, Caption) VALUES (1, 2, 'Matchcode', 'Lieferant');
                    INSERT INTO abaMdeBrowserFields (ID, [INDEX], FieldName, Caption) VALUES (1, 1, 'Referenznummer', 'Bestellung');
                    INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Referenznummer, Matchcode, IstSollBeleg, SperrStatus, InBearbeitung) VALUES (1, 'ERP', 0, 500, 'WE', 'B-2', 'Mueller', -1, 0, NULL);
                    INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Referenznummer, Matchcode, IstSollBeleg, SperrStatus, InBearbeitung) VALUES (1, 'ERP', 0, 501, 'WE', 'B-1', 'Meier', -1, 1, 'MDE02');
                    INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Referenznummer, Matchcode, IstSollBeleg, SperrStatus, InBearbeitung) VALUES (1, 'ERP', 0, 502, 'WE', 'B-3', 'Schulz', -1, 1, 'MDE01');
                    INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Referenznummer, Matchcode, IstSollBeleg, SperrStatus) VALUES (2, 'ERP', 0, 503, 'WE', 'B-4', 'Anderer Mandant', -1, 0);
                    INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, MdeBelegart, Referenznummer, Empfaenger, MdeErfasser, Belegjahr) VALUES (1, 'MDE01', 7, 100, 'WE', 'Wareneingang', 'B-2', 'L100', 'Anna', 2026);
                    INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, Menge, MengeBasis) VALUES (1, 'MDE01', 7, 100, 1, 1, 'A-100', 'Palette Apfelsaft', 2, 24);
                    INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, Menge, MengeBasis, MdeBelPosStID) VALUES (1, 'MDE01', 7, 100, 2, 2, 'A-101', 'Flasche', 24, 24, 1);
                    INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID, ReferenzBelID, Referenznummer, Menge, MengeBasis) VALUES (1, 'MDE01', 7, 100, 1, 11, 500, 'B-2', 2, 24);
                    INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID, ReferenzBelID, Referenznummer, Menge, MengeBasis) VALUES (1, 'MDE01', 7, 100, 2, 12, 500, 'B-2', 24, 24);
                    INSERT INTO abaTmpMDEGescanntePositionen (Mandant, MachineID, MdeBelID, MdeBelPosID, Artikelnummer, MengeBasis, LagerPlatzId, SollBelegMachineId, SollBelegMdeBelId, SollBelegMdeBelPosId) VALUES (1, 'MDE01', 100, 1, 'A-100', 24, 3, 'ERP', 500, 11);
                    INSERT INTO abaTmpMDEGescanntePositionen (Mandant, MachineID, MdeBelID, MdeBelPosID, Artikelnummer, MengeBasis, LagerPlatzId, SollBelegMachineId, SollBelegMdeBelId, SollBelegMdeBelPosId) VALUES (1, 'MDE02', 200, 1, 'A-100', 12, 3, 'ERP', 500, 11);
                    INSERT INTO abaTmpMDEGescanntePositionen (Mandant, MachineID, MdeBelID, MdeBelPosID, Artikelnummer, MengeBasis, LagerPlatzId, SollBelegMachineId, SollBelegMdeBelId, SollBelegMdeBelPosId) VALUES (1, 'MDE02', 201, 1, 'A-200', 5, 3, 'ERP', 501, 21);
                    INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Verfallsdatum) VALUES (1, 'A-100', 0, 'CH-7', '2027-03-31T00:00:00');
                    INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Verfallsdatum) VALUES (2, 'A-100', 0, 'CH-7', '2028-01-01T00:00:00');");
            }
            // mde2 knows MDE01 with a newer AppVersion and a later login than mde does, so the
            // same device reads differently per connection.
            using (var db = ConnectionsManager.Instance.GetDbConnection("mde2"))
                db.Execute("INSERT INTO abaMDEGeraete (MachineID, AppName, AppVersion, Bearbeiter, DatumLetzteAnmeldung, IpAddress) VALUES ('MDE01', 'MDE Belege', '1.0.0.1', 'Carl', '2026-12-13T08:00:00', '127.0.0.21')");
        }

        private static int freePort()
        {
            // Port 0 lets the system choose a free port. The listener is stopped at once so the
            // app server can bind it.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        public static JToken GetJson(string url)
        {
            // Blocks on the async calls, reading the body before the status check so a failure
            // message can include it.
            var response = Client.GetAsync(url).Result;
            var body = response.Content.ReadAsStringAsync().Result;
            // A non-success status throws with the url, the numeric status and the body.
            if (!response.IsSuccessStatusCode) throw new Exception(url + ": " + (int)response.StatusCode + " " + body);
            return JToken.Parse(body);
        }

        public static HttpContent Json(object value)
        {
            // Serializes with Json.NET defaults and sends the result as UTF-8 application/json.
            return new StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(value), Encoding.UTF8, "application/json");
        }
    }
}
