/*
 * Builds the test environment once per process. The first read of Client runs start, which starts
 * a SQL server in a temporary folder and creates database waage from the Sql scripts next to the
 * test assembly. It then starts two scale simulators, writes their ports into abaWaage, registers
 * the connection and hosts the app server with OWIN on a free port. Later reads return the same
 * HttpClient, and process exit removes the server and folder.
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
using WaageSimulator;

namespace Waage.Tests
{
    /// <summary>
    /// One app server per test run, in this process, with the scale plug-in (belnetor.Waage.Host.dll lies
    /// next to belnetor.App.Server.Domain.dll), a SQL Server stand-in database "waage" made from the shipped
    /// scripts (Sql/), and two simulated scales of client 1 whose addresses stand in their abaWaage rows.
    /// Client 2 has a scale nobody answers at.
    /// </summary>
    public static class WaageFixture
    {
        /// <summary>
        /// Lazy in its default mode runs start only once, even when tests reach Client at the same
        /// time.
        /// </summary>
        private static readonly Lazy<HttpClient> client = new Lazy<HttpClient>(start);
        public static HttpClient Client { get { return client.Value; } }
        public static string BaseUrl { get; private set; }
        public static Simulator Waage1 { get; private set; }
        public static Simulator Waage2 { get; private set; }
        public static string ConnectionString { get; private set; }

        private static SqlServerStandIn.Server sql;

        private static HttpClient start()
        {
            var dir = Path.Combine(Path.GetTempPath(), "waage-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { sql.Dispose(); Directory.Delete(dir, true); };
            // Points the connection list file into the temporary folder before AddConnection below
            // writes to it.
            ConnectionsManager.StoreFile = Path.Combine(dir, "connections.json");
            sql = SqlServerStandIn.Server.Start(0, Path.Combine(dir, "sql"));
            // connection needs sql.Port, so it can only be built after the server has started.
            using (var db = connection("master").GetDbConnection())
                db.Execute("CREATE DATABASE waage");

            var c = connection("waage");
            ConnectionString = c.GetDbConnection().ConnectionString;
            var binDir = Path.GetDirectoryName(typeof(WaageFixture).Assembly.Location);
            // The simulators start before the inserts because their ports go into the abaWaage
            // rows.
            Waage1 = Simulator.Start(0);
            Waage2 = Simulator.Start(0);
            using (var db = c.GetDbConnection())
            {
                foreach (var script in Directory.GetFiles(Path.Combine(binDir, "Sql"), "*.sql"))
                    db.Execute(File.ReadAllText(script));
                const string insert = "INSERT INTO abaWaage (WaageId, Mandant, Waage, IPAdresse, Port, Decimalstellen, Masseneinheit, MaxGewicht) VALUES (@id, @man, @name, '127.0.0.1', @port, @dec, @unit, @max)";
                db.Execute(insert, new { id = 1, man = 1, name = "Wareneingang", port = Waage1.Port, dec = 3, unit = "kg", max = 150m });
                db.Execute(insert, new { id = 2, man = 1, name = "Versand", port = Waage2.Port, dec = 1, unit = "g", max = 6000m });
                // Scale 3 gets a port from FreePort that nobody listens on, for the no-answer
                // test.
                db.Execute(insert, new { id = 3, man = 2, name = "Aus", port = FreePort(), dec = 2, unit = "kg", max = 60m });
            }
            ConnectionsManager.Instance.AddConnection(c);

            BaseUrl = "http://127.0.0.1:" + FreePort();
            WebApp.Start<Startup>(BaseUrl + "/");
            return new HttpClient { BaseAddress = new Uri(BaseUrl) };
        }

        private static DataConnection connection(string database)
        {
            // Name waage is the connectionName the hub and REST tests send; ManId 1 makes client 1
            // the connection's client.
            return new DataConnection { Name = "waage", Server = "127.0.0.1," + sql.Port, Database = database, User = "sa", Password = "x", ManId = 1 };
        }

        public static int FreePort()
        {
            // Binding to port 0 lets the OS pick a free port, which is read back and released; it
            // stays free only until something else takes it.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        public static HttpContent Json(string json)
        {
            return new StringContent(json, Encoding.UTF8, "application/json");
        }
    }
}
