using System;
using System.Net.Http;
using System.Text;
using System.Threading;
using Microsoft.AspNet.SignalR.Client;
using Newtonsoft.Json.Linq;

namespace MdeHost.Example
{
    /// <summary>
    /// MdeHost.Example.exe [server url] [device] [connection]: subscribes to the device's activities on
    /// the app server's MdeActivityHub, posts one activity as the handheld app does (logActivity) and
    /// prints what the hub sends (first the device's last activity, then the posted one).
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            var url = args.Length > 0 ? args[0].TrimEnd('/') : "http://127.0.0.1:9000";
            var device = args.Length > 1 ? args[1] : "MDE01";
            var connection = args.Length > 2 ? args[2] : "mde";
            var received = new CountdownEvent(2);
            using (var hub = new HubConnection(url + "/client/signalr", false))
            {
                var proxy = hub.CreateHubProxy("MdeActivityHub");
                proxy.On<JObject>("NewActivity", a => { Console.WriteLine(a.ToString()); if (!received.IsSet) received.Signal(); });
                hub.Start().Wait();
                proxy.Invoke("SubscribeMdeActivityStream", device).Wait();

                var activity = new JObject
                {
                    ["mdeDevice"] = device, ["connectionName"] = connection, ["eventType"] = 1, // sollBelegList
                    ["activityEvent"] = new JObject { ["mdeMaschineId"] = device, ["parameters"] = new JObject { ["mdeBelegkennzeichen"] = "WE" } }
                };
                using (var http = new HttpClient())
                    http.PostAsync(url + "/api/mde/mdegescanntepositionen/logActivity",
                        new StringContent(activity.ToString(), Encoding.UTF8, "application/json")).Result.EnsureSuccessStatusCode();
                return received.Wait(TimeSpan.FromSeconds(20)) ? 0 : 1;
            }
        }
    }
}
