using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using belnetor.App.Server.Domain.Hosting;
using belnetor.Shared;
using belnetor.Shared.Data;
using Dapper;
using Microsoft.AspNet.SignalR.Client;
using Microsoft.Owin.Hosting;
using Newtonsoft.Json.Linq;
using Xunit;

namespace GeplanteAufgaben.Tests
{
    /// <summary>
    /// One app server per test run, in this process, with the scheduler plug-in; its database in the
    /// SQL Server stand-in is made from the shipped scripts (Sql/*.sql). The global connection's SMTP
    /// settings point at an SMTP sink on loopback; connection "mandant1" holds the tasks. A SignalR
    /// client of TaskExecutionReportHub collects the execution reports.
    /// </summary>
    public static class SchedulerFixture
    {
        public const string Conn = "mandant1";
        /// <summary>A connection whose ERP database ("fehlt") does not exist: its Mandant cannot be opened.</summary>
        public const string ConnOhneSage = "ohnesage";
        public static readonly List<Exception> FatalFailures = new List<Exception>();
        private static readonly Lazy<HttpClient> client = new Lazy<HttpClient>(start);
        public static SmtpSink.Server Mail { get; private set; }
        public static DataConnection Db { get; private set; }
        private static readonly List<JObject> reports = new List<JObject>();

        public static HttpClient Client { get { return client.Value; } }

        private static string binDir { get { return Path.GetDirectoryName(typeof(SchedulerFixture).Assembly.Location); } }

        private static HttpClient start()
        {
            var dir = Path.Combine(Path.GetTempPath(), "scheduler-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            ConnectionsManager.StoreFile = Path.Combine(dir, "connections.json");
            // 049's NLog.config (rule TaskExecutionLogger), read from the exe's folder as 049 does.
            NLog.LogManager.Configuration = new NLog.Config.XmlLoggingConfiguration(Path.Combine(binDir, "NLog.config"));
            Mail = SmtpSink.Server.Start(0);
            var sql = SqlServerStandIn.Server.Start(0, Path.Combine(dir, "sql"));
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { Mail.Dispose(); sql.Dispose(); Directory.Delete(dir, true); };

            // The Sage stand-in opens its Mandant in the SQL Server stand-in.
            Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," + sql.Port);
            var global = new DataConnection { Name = "global", Server = "127.0.0.1," + sql.Port, Database = "master", User = "sa", Password = "x", OLPassword = "", DmsPassword = "", ManId = 1 };
            using (var db = global.GetDbConnection())
                db.Execute("CREATE DATABASE aufgaben; CREATE DATABASE ohnesage");
            global.Database = "ohnesage";
            using (var db = global.GetDbConnection())
                foreach (var script in Directory.GetFiles(Path.Combine(binDir, "Sql"), "*.sql"))
                    db.Execute(File.ReadAllText(script));
            global.Database = "aufgaben";
            using (var db = global.GetDbConnection())
            {
                foreach (var script in Directory.GetFiles(Path.Combine(binDir, "Sql"), "*.sql"))
                    db.Execute(File.ReadAllText(script));
                SmtpConfigData.Upsert(db, new SmtpConfigItem { Host = "127.0.0.1", Port = Mail.Port, User = "", Password = "", From = "scheduler@localhost", To = "admin@localhost" });
            }
            ConnectionsManager.Instance.AttachGlobalConnection(global);
            Db = new DataConnection { Name = Conn, Server = global.Server, Database = "aufgaben", User = "sa", Password = "x", OLPassword = "", DmsPassword = "", ManId = 1 };
            ConnectionsManager.Instance.AddConnection(Db);
            ConnectionsManager.Instance.AddConnection(new DataConnection { Name = ConnOhneSage, Server = global.Server, Database = "ohnesage", User = "sa", Password = "x",
                OLDatabase = "fehlt", OLPassword = "", DmsPassword = "", ManId = 1 });
            Startup.FatalFailure += e => { lock (FatalFailures) FatalFailures.Add(e); };

            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var baseUrl = "http://127.0.0.1:" + ((IPEndPoint)l.LocalEndpoint).Port + "/";
            l.Stop();
            WebApp.Start<Startup>(baseUrl);

            var hub = new HubConnection(baseUrl + "client/signalr", false);
            hub.CreateHubProxy("TaskExecutionReportHub").On<JObject>("ExecutionReport", r => { lock (reports) reports.Add(r); });
            hub.Start().Wait(TimeSpan.FromSeconds(30));
            Assert.Equal(ConnectionState.Connected, hub.State);
            return new HttpClient { BaseAddress = new Uri(baseUrl) };
        }

        /// <summary>Adds the task through POST api/tasks/{conn}; fields are the Task's properties.</summary>
        public static void AddTask(object task, string conn = Conn)
        {
            var json = JObject.FromObject(task);
            json["connectionName"] = conn;
            json["mandant"] = 1;
            json["startDatum"] = DateTime.Now;
            var response = Client.PostAsync("api/tasks/" + conn, new StringContent(json.ToString(), Encoding.UTF8, "application/json")).Result;
            Assert.Equal(HttpStatusCode.OK, response.StatusCode);
        }

        public static JObject GetTask(string name)
        {
            var tasks = JArray.Parse(Client.GetStringAsync("api/tasks/" + Conn).Result);
            return tasks.OfType<JObject>().FirstOrDefault(t => (string)t["name"] == name);
        }

        /// <summary>
        /// Waits up to 30 s until the hub has pushed count reports with the status for the task (in
        /// any order: the queue report may come after the run's own reports) and returns the last.
        /// </summary>
        public static JObject WaitForReport(string taskName, string status, int count = 1)
        {
            for (var until = DateTime.Now.AddSeconds(30); DateTime.Now < until; Thread.Sleep(100))
            {
                List<JObject> found;
                lock (reports) found = reports.Where(r => (string)r["taskName"] == taskName && (string)r["status"] == status).ToList();
                if (found.Count >= count) return found[count - 1];
            }
            throw new Xunit.Sdk.XunitException("no report " + status + " (" + count + ") for " + taskName);
        }

        /// <summary>Waits up to 30 s for a mail with the subject in the sink.</summary>
        public static SmtpSink.ReceivedMail WaitForMail(string subject, int count = 1)
        {
            for (var until = DateTime.Now.AddSeconds(30); DateTime.Now < until; Thread.Sleep(100))
            {
                var mails = Mail.Mails.Where(m => m.Subject == subject).ToList();
                if (mails.Count >= count) return mails[count - 1];
            }
            throw new Xunit.Sdk.XunitException("no mail '" + subject + "' (" + count + ")");
        }
    }
}
