/*
 * Two tests on the shared in-process server. The first sends NLog events through SignalRTarget and
 * checks that a SignalR client of SignalRTargetHub receives them. The second checks that a report
 * from TestFailureReporter reaches the fixture's FatalFailures list.
 */
using System;
using System.Threading;
using belnetor.App.Server.Domain.Logging;
using Microsoft.AspNet.SignalR.Client;
using Newtonsoft.Json.Linq;
using NLog;
using NLog.Config;
using Xunit;
using static AppServer.Tests.AppServerFixture;

namespace AppServer.Tests
{
    [Collection("AppServer")]
    public class LiveLogAndPluginTests
    {
        [Fact]
        public void The_log_hub_receives_NLog_events()
        {
            // Replaces the process-wide NLog configuration; the layout makes the text
            // "level|message".
            var config = new LoggingConfiguration();
            config.AddRuleForAllLevels(new SignalRTarget { Name = "signalr", Layout = "${level}|${message}" });
            LogManager.Configuration = config;

            // The false argument makes the client use the URL as given instead of appending the
            // default /signalr path.
            using (var hub = new HubConnection(Client.BaseAddress + "client/signalr", false))
            {
                var received = new BlockingCollectionOfLines();
                // Each broadcast adds its text plus the event's LoggerName, so the warning below
                // arrives as "Warn|hello hub|LiveLog".
                hub.CreateHubProxy("SignalRTargetHub").On<JObject, string>("BroadcastEvent", (e, text) => received.Add(text + "|" + e["LoggerName"]));
                // Wait with a timeout does not throw when it expires; the State assertion catches
                // a failed start.
                hub.Start().Wait(TimeSpan.FromSeconds(30));
                Assert.Equal(ConnectionState.Connected, hub.State);

                LogManager.GetLogger("LiveLog").Warn("hello {0}", "hub");
                Assert.Equal("Warn|hello hub|LiveLog", received.Take());
            }
        }

        [Fact]
        public void A_plugin_failure_reaches_the_fatal_handler()
        {
            var e = new Exception("plug-in down");
            // Reading Client starts the server, so the fatal handler is subscribed before Report
            // runs the handlers synchronously.
            Assert.NotNull(Client);
            TestFailureReporter.Instance.Report(e);
            lock (FatalFailures) Assert.Contains(e, FatalFailures);
        }

        /// <summary>
        /// Take waits at most 20 s and then fails with a message instead of blocking the test
        /// forever.
        /// </summary>
        private class BlockingCollectionOfLines : System.Collections.Concurrent.BlockingCollection<string>
        {
            public new string Take()
            {
                string line;
                Assert.True(TryTake(out line, TimeSpan.FromSeconds(20)), "no log line received");
                return line;
            }
        }
    }
}
