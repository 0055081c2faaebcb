using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using belnetor.App.Server.Domain.Hosting;
using belnetor.Shared.Data;
using Dapper;
using Microsoft.Owin.Hosting;

namespace AppServer.Tests
{
    /// <summary>
    /// One app server per test run, in this process, against a SQL Server stand-in whose database
    /// is made from the shipped scripts (Sql/*.sql); the global connection points at it.
    /// </summary>
    public static class AppServerFixture
    {
        /// <summary>
        /// Lazy runs start once, on the first access to Client, and its default mode is
        /// thread-safe, so concurrent first readers share one server.
        /// </summary>
        private static readonly Lazy<HttpClient> client = new Lazy<HttpClient>(start);
        /// <summary>
        /// Filled by the Startup.FatalFailure handler on server threads; readers lock the list, as
        /// the tests do.
        /// </summary>
        public static readonly List<Exception> FatalFailures = new List<Exception>();
        public static string BaseUrl { get; private set; }
        public static SqlServerStandIn.Server Sql { get; private set; }

        public static HttpClient Client { get { return client.Value; } }

        public static string BinDir { get { return Path.GetDirectoryName(typeof(AppServerFixture).Assembly.Location); } }

        /// <summary>
        /// Binding port 0 lets the OS pick a free port, which is read and released again so the
        /// caller can bind it.
        /// </summary>
        public static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        private static HttpClient start()
        {
            var dir = Path.Combine(Path.GetTempPath(), "appserver-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // There is no per-test teardown: the SQL server is disposed and the folder deleted
            // only when the process exits.
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { Sql.Dispose(); Directory.Delete(dir, true); };
            // Set before ConnectionsManager.Instance is first used here, so connections the tests
            // save go to the temporary folder.
            ConnectionsManager.StoreFile = Path.Combine(dir, "connections.json");

            Sql = SqlServerStandIn.Server.Start(0, Path.Combine(dir, "sql"));
            // The first connection goes to master because the databases do not exist yet; emptydb
            // stays without tables and is used by RestTests to provoke a 500.
            var global = new DataConnection { Name = "global", Server = "127.0.0.1," + Sql.Port, Database = "master", User = "sa", Password = "x", OLPassword = "", DmsPassword = "", ManId = 1 };
            using (var db = global.GetDbConnection())
                db.Execute("CREATE DATABASE appserver; CREATE DATABASE emptydb");
            // The scripts run in the order GetFiles returns them, against appserver.
            global.Database = "appserver";
            using (var db = global.GetDbConnection())
                foreach (var script in Directory.GetFiles(Path.Combine(BinDir, "Sql"), "*.sql"))
                    db.Execute(File.ReadAllText(script));
            ConnectionsManager.Instance.AttachGlobalConnection(global);

            // Subscribed before WebApp.Start, so failures raised while the server starts are also
            // collected.
            Startup.FatalFailure += e => { lock (FatalFailures) FatalFailures.Add(e); };
            BaseUrl = "http://127.0.0.1:" + FreePort();
            WebApp.Start<Startup>(BaseUrl + "/");
            return new HttpClient { BaseAddress = new Uri(BaseUrl) };
        }

        public static HttpContent Json(string json)
        {
            return new StringContent(json, Encoding.UTF8, "application/json");
        }
    }
}
