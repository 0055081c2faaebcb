/*
 * Checks the SignalR hub that pushes scale readings. Each Abonnent opens its own hub connection,
 * subscribes to one scale for machine MDE01 and queues every NewWaageState it gets. WaitFor takes
 * from that queue the first error-free state with a given net weight. Tests change the simulators'
 * weight and watch which subscribers see it, and reads counts simulator requests to tell whether a
 * scale is still being polled.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using Microsoft.AspNet.SignalR.Client;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Waage.Tests
{
    /// <summary>WaageHub: live weights from the simulator for subscribers, the scale read only while one listens.</summary>
    public class HubTests
    {
        private class Abonnent : IDisposable
        {
            public readonly HubConnection Connection;
            public readonly IHubProxy Hub;
            /// <summary>
            /// Filled on the SignalR callback thread and drained on the test thread; TryTake can
            /// wait on it for a new state.
            /// </summary>
            public readonly BlockingCollection<JObject> States = new BlockingCollection<JObject>();

            public Abonnent(int waageId)
            {
                // The false argument keeps the URL as given, so /client/signalr is used without a
                // default path being added.
                Connection = new HubConnection(WaageFixture.BaseUrl + "/client/signalr", false);
                Hub = Connection.CreateHubProxy("WaageHub");
                Hub.On<JObject>("NewWaageState", s => States.Add(s));
                Connection.Start().Wait();
                Hub.Invoke("SubscribeWaageStream", new { connectionName = "waage", waageId, machineId = "MDE01" }).Wait();
            }

            /// <summary>The first state, within 10 s, that shows this net weight.</summary>
            public JObject WaitFor(decimal netto)
            {
                var end = DateTime.Now.AddSeconds(10);
                JObject s;
                // The wait is what remains of the 10 s, clamped at zero so TryTake never gets a
                // negative span. Error states and states with another weight still in the queue
                // are skipped, and the method throws once the time is used up.
                while (States.TryTake(out s, end - DateTime.Now > TimeSpan.Zero ? end - DateTime.Now : TimeSpan.Zero))
                    if (!(bool)s["error"] && (decimal)s["readweightReply"]["nettoWeight"] == netto) return s;
                throw new Exception("no state with " + netto);
            }

            public void Dispose() { Connection.Dispose(); }
        }

        private static bool reads(WaageSimulator.Simulator waage)
        {
            // Anfragen counts the requests the simulator has received; any growth within 1.5 s
            // means the scale is still being read.
            int before = waage.Anfragen;
            Thread.Sleep(1500);
            return waage.Anfragen > before;
        }

        [Fact]
        public void Subscriber_receives_the_weight_as_it_changes()
        {
            var client = WaageFixture.Client;
            using (var a = new Abonnent(1))
            {
                // Each test uses a distinct weight, so WaitFor cannot match a value an earlier
                // test left on the shared simulator.
                WaageFixture.Waage1.Gewicht = 1.25m;
                var state = a.WaitFor(1.25m);
                Assert.Equal(1, (int)state["readweightReply"]["waageId"]);
                Assert.Equal(1.25m, (decimal)state["readweightReply"]["bruttoWeight"]);

                WaageFixture.Waage1.Gewicht = 3.5m;
                a.WaitFor(3.5m);

                a.Hub.Invoke("UnsubscribeWaageStream").Wait();
                // Gives the hub time to act on the unsubscribe before disposing; the last test
                // relies on reading stopping within this span.
                Thread.Sleep(600);
            }
        }

        [Fact]
        public void Subscriber_receives_only_its_own_scales_weights()
        {
            var client = WaageFixture.Client;
            using (var a = new Abonnent(1))
            using (var b = new Abonnent(2))
            {
                WaageFixture.Waage1.Gewicht = 2.125m;
                a.WaitFor(2.125m);
                JObject s;
                // Drains, without waiting, only what has arrived so far; b may hold error states
                // or states of scale 2, but none of scale 1.
                while (b.States.TryTake(out s))
                    Assert.False(!(bool)s["error"] && (int)s["readweightReply"]["waageId"] == 1, "state of another scale");

                a.Hub.Invoke("UnsubscribeWaageStream").Wait();
                b.Hub.Invoke("UnsubscribeWaageStream").Wait();
                Thread.Sleep(600);
            }
        }

        [Fact]
        public void Subscriber_that_switches_scales_no_longer_receives_the_first()
        {
            var client = WaageFixture.Client;
            using (var a = new Abonnent(1))
            using (var b = new Abonnent(1))
            {
                b.Hub.Invoke("SubscribeWaageStream", new { connectionName = "waage", waageId = 2, machineId = "MDE01" }).Wait();
                JObject s;
                // Discards states b received while still subscribed to scale 1, so only states
                // after the switch are checked.
                while (b.States.TryTake(out s)) { }
                WaageFixture.Waage1.Gewicht = 4.375m;
                a.WaitFor(4.375m);
                while (b.States.TryTake(out s))
                    Assert.False(!(bool)s["error"] && (int)s["readweightReply"]["waageId"] == 1, "state of the scale left");

                a.Hub.Invoke("UnsubscribeWaageStream").Wait();
                b.Hub.Invoke("UnsubscribeWaageStream").Wait();
                Thread.Sleep(600);
            }
        }

        [Fact]
        public void Scale_is_read_until_the_last_subscriber_leaves()
        {
            var client = WaageFixture.Client;
            using (var a = new Abonnent(2))
            using (var b = new Abonnent(2))
            {
                WaageFixture.Waage2.Gewicht = 0.75m;
                b.WaitFor(0.75m);

                a.Hub.Invoke("UnsubscribeWaageStream").Wait();
                // b still listens to scale 2, so polling goes on.
                Assert.True(reads(WaageFixture.Waage2));

                b.Hub.Invoke("UnsubscribeWaageStream").Wait();
                Thread.Sleep(600);
                // With no subscriber left, the request counter must stand still.
                Assert.False(reads(WaageFixture.Waage2));
            }
        }
    }
}
