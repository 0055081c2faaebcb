/*
 * Checks that ActivityLog.Message posts an event to the host set with SetIP only when the settings
 * say Online. LogMessage takes a free loopback port, starts an HttpListener there, points
 * ActivityLog at it, logs one message and hands the pending request to the test's check. The
 * finally stops the listener and sets the IP to empty, so later tests of the "device folder"
 * collection find no host configured.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    [Collection("device folder")]
    public class ActivityLogTests
    {
        /// <summary>Lets the device log one message event against a host on loopback; returns what the host received.</summary>
        static void LogMessage(bool online, string message, Action<Konfigurator, Task<HttpListenerContext>> check)
        {
            using (new DeviceFolder())
            {
                // Binding to port 0 lets the system choose a free port; its number is read back
                // and the probe stopped so the HttpListener can take it.
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                int port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                HttpListener host = new HttpListener();
                host.Prefixes.Add("http://127.0.0.1:" + port + "/");
                host.Start();
                try
                {
                    // The request is awaited before anything is logged, so a post sent at once is
                    // not missed.
                    Task<HttpListenerContext> received = host.GetContextAsync();
                    Konfigurator konfigurator = new Konfigurator();
                    konfigurator.Settings.Online = online;
                    // ActivityLog is static: the Konfigurator and IP set here apply to every later
                    // call until changed.
                    ActivityLog.SetKonfigurator(konfigurator);
                    ActivityLog.SetIP("127.0.0.1:" + port);
                    ActivityLog.Message(message);
                    check(konfigurator, received);
                }
                finally
                {
                    host.Stop();
                    ActivityLog.SetIP(string.Empty);
                }
            }
        }

        [Fact]
        public void AnOnlineDevicePostsItsEventsToTheHost()
        {
            LogMessage(true, "Palette fertig", (konfigurator, received) =>
            {
                // Up to 10 s for the post to arrive.
                Assert.True(received.Wait(10000));
                HttpListenerContext ctx = received.Result;
                string body = new StreamReader(ctx.Request.InputStream).ReadToEnd();
                // The response is closed so the device's request gets an answer.
                ctx.Response.Close();
                Assert.Equal("POST", ctx.Request.HttpMethod);
                Assert.Equal("/api/mde/mdegescanntepositionen/logActivity", ctx.Request.Url.AbsolutePath);
                Assert.Contains("\"message\":\"Palette fertig\"", body);
                // The body carries the device's MachineID under mdeDevice next to the message.
                Assert.Contains("\"mdeDevice\":\"" + konfigurator.MachineID + "\"", body);
            });
        }

        [Fact]
        public void AnOfflineDeviceSendsNothing()
        {
            // Offline, no request may arrive within 1.5 s.
            LogMessage(false, "Palette fertig", (konfigurator, received) => Assert.False(received.Wait(1500)));
        }
    }
}
