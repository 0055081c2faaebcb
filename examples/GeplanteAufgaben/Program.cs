using System;
using System.Net.Http;
using System.Text;
using System.Threading;
using Microsoft.AspNet.SignalR.Client;
using Newtonsoft.Json.Linq;

namespace GeplanteAufgaben.Example
{
    /// <summary>
    /// GeplanteAufgaben.Example.exe [server url] [connection] [mandant]: adds an active minutely task of
    /// the e-mail handler to the connection (POST api/tasks), which the scheduler runs at once, then
    /// runs it again now (POST api/tasks/enqueue), printing the execution reports that
    /// TaskExecutionReportHub pushes.
    /// The mail goes out with the SMTP settings of the global connection (POST api/smtp).
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            var url = args.Length > 0 ? args[0].TrimEnd('/') : "http://127.0.0.1:9000";
            var connection = args.Length > 1 ? args[1] : "mandant1";
            var mandant = args.Length > 2 ? short.Parse(args[2]) : (short)1;
            var finished = new SemaphoreSlim(0);
            using (var hub = new HubConnection(url + "/client/signalr", false))
            using (var http = new HttpClient())
            {
                hub.CreateHubProxy("TaskExecutionReportHub").On<JObject>("ExecutionReport", r =>
                {
                    Console.WriteLine("{0} {1}: status {2} {3}/{4} {5}", r["connectionName"], r["taskName"], r["status"], r["step"], r["steps"], r["message"]);
                    if ((int)r["status"] == 1 || (int)r["status"] == 2) finished.Release(); // OK, Error
                });
                hub.Start().Wait();

                var task = new JObject
                {
                    ["connectionName"] = connection, ["mandant"] = mandant, ["name"] = "Beispielmail",
                    ["bezeichnung"] = "Beispiel der geplanten Aufgaben", ["parameter"] = "Gesendet von GeplanteAufgaben.Example.",
                    ["handler"] = "belnetor.GeplanteAufgaben, belnetor.GeplanteAufgaben.Jobs.EmailSenderJob",
                    ["triggerType"] = 3, ["triggerMinute"] = 1, ["startDatum"] = DateTime.Now, // minutely
                    ["istAktiv"] = true, ["deaktivierungAbwaertszaehler"] = 3
                };
                http.PostAsync(url + "/api/tasks/" + connection, new StringContent(task.ToString(), Encoding.UTF8, "application/json")).Result.EnsureSuccessStatusCode();
                if (!finished.Wait(TimeSpan.FromSeconds(30))) return 1;
                http.PostAsync(url + "/api/tasks/enqueue/" + connection + "/Beispielmail", null).Result.EnsureSuccessStatusCode();
                return finished.Wait(TimeSpan.FromSeconds(30)) ? 0 : 1;
            }
        }
    }
}
