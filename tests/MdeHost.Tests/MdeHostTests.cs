/*
 * Exercises the MDE web host's HTTP routes and its SignalR activity hub through the shared Client
 * of the MdeHost fixture, and the expected values depend on the rows that fixture seeded. Most
 * tests call GetJson on a route and compare selected JSON fields. Error cases read the raw
 * response status and body instead. The SignalR test subscribes to one device's stream, sends
 * activities built by activity through post, and waits for each pushed message with take, so the
 * order of subscribe, post and take inside it matters.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using belnetor.Shared.Tools;
using Microsoft.AspNet.SignalR.Client;
using Newtonsoft.Json.Linq;
using Xunit;
using static MdeHost.Tests.MdeHostFixture;

namespace MdeHost.Tests
{
    /// <summary>
    /// Tests in the "MdeHost" collection share one fixture instance, and xUnit does not run them in
    /// parallel with each other.
    /// </summary>
    [Collection("MdeHost")]
    public class MdeHostTests
    {
        [Fact]
        public void Devices_of_all_connections_give_the_newest_login_per_device()
        {
            // "leer" has no abaMDEGeraete: skipped; MDE01 logged in later against mde2
            var devices = GetJson("api/mde/mdedevices").ToDictionary(d => (string)d["machineID"]);
            Assert.Equal(new[] { "MDE01", "MDE02" }, devices.Keys.OrderBy(k => k));
            Assert.Equal("Carl", (string)devices["MDE01"]["bearbeiter"]);
            Assert.Equal("Bert", (string)devices["MDE02"]["bearbeiter"]);
        }

        [Fact]
        public void Devices_of_one_connection_carry_its_name()
        {
            var devices = GetJson("api/mde/mdedevices/mde");
            // The sequence is compared unsorted, so the route's ordering is part of what is
            // checked; index 1 below is therefore MDE01.
            Assert.Equal(new[] { "MDE02", "MDE01" }, devices.Select(d => (string)d["machineID"]));
            Assert.All(devices, d => Assert.Equal("mde", (string)d["connectionName"]));
            Assert.Equal("127.0.0.11", (string)devices[1]["ipAddress"]);
        }

        [Fact]
        public void Users_come_with_the_all_entry()
        {
            var users = GetJson("api/mde/users/mde");
            // The "*" all entry is expected ahead of the real users.
            Assert.Equal(new[] { "*|<Alle>", "Anna|Lager", "Bert|Versand" },
                users.Select(u => (string)u["value"]["userName"] + "|" + (string)u["value"]["description"]));
            // An unknown connection name gives 400, not an empty list.
            Assert.Equal(HttpStatusCode.BadRequest, Client.GetAsync("api/mde/users/unbekannt").Result.StatusCode);
        }

        [Fact]
        public void Active_document_types_come_with_the_all_entry()
        {
            var types = GetJson("api/mde/belegart/mde");
            Assert.Equal(new[] { "*|Alle", "INV|Inventur", "OHNE|Ohne Liste", "WE|Wareneingang" },
                types.Select(t => (string)t["kennzeichen"] + "|" + (string)t["bezeichnung"]));
            // Index 3 is WE, because the "*" entry takes index 0.
            Assert.Equal("Eingang gegen Bestellung", (string)types[3]["beschreibung"]);
        }

        [Fact]
        public void An_mde_document_comes_with_positions_and_references()
        {
            var beleg = GetJson("api/mde/beleg/mde/MDE01/7/100");
            Assert.Equal("Anna", (string)beleg["mdeErfasser"]);
            var main = beleg["positionen"].Single();
            Assert.Equal("A-100", (string)main["artikelnummer"]);
            Assert.Equal(24m, (decimal)main["mengeBasis"]);
            // The parent link is expected as JSON null at every level, on positions, sub-positions
            // and references alike.
            Assert.Equal(JTokenType.Null, main["parent"].Type);
            Assert.Equal(11, (int)main["referenzen"].Single()["referenzBelPosID"]);
            var sub = main["unterpositionen"].Single();
            Assert.Equal("A-101", (string)sub["artikelnummer"]);
            Assert.Equal(JTokenType.Null, sub["parent"].Type);
            Assert.Equal(JTokenType.Null, sub["referenzen"].Single()["parent"].Type);

            // A document ID with no row gives a 500 whose body contains "not found", not a 404.
            var missing = Client.GetAsync("api/mde/beleg/mde/MDE01/7/999").Result;
            Assert.Equal(HttpStatusCode.InternalServerError, missing.StatusCode);
            Assert.Contains("not found", missing.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void Scanned_positions_of_a_target_document_from_all_devices()
        {
            var scanned = GetJson("api/mde/mdegescanntepositionen/mde/ERP/500");
            // One entry per device for the same target document, in device order, each tied to
            // target position 11.
            Assert.Equal(new[] { "MDE01|24", "MDE02|12" }, scanned.Select(s => (string)s["machineID"] + "|" + (decimal)s["mengeBasis"]));
            Assert.All(scanned, s => Assert.Equal(11, (int)s["sollBelegMdeBelPosId"]));
        }

        [Fact]
        public void A_list_definition_comes_with_its_columns_and_data()
        {
            var list = GetJson("api/mde/listDefinitions/mde/1");
            Assert.Equal(new[] { "Referenznummer", "Matchcode" }, list["fields"].Select(f => (string)f["fieldName"]));
            // Rows are sorted here before comparing, so only which rows come back is checked, not
            // their order.
            Assert.Equal(new[] { "B-1", "B-2", "B-3", "B-4" }, list["data"].Select(r => (string)r["referenznummer"]).OrderBy(r => r));
            Assert.Null(list["data"][0]["mdeBelID"]);
        }

        [Fact]
        public void Open_target_documents_by_the_base64_parameters()
        {
            // The filter is a dictionary encoded by StringBase64Helper and sent as the last path
            // segment.
            var parameters = StringBase64Helper.ConvertParametersToBase64(new Dictionary<string, object> { { "mdeBelegkennzeichen", "WE" } });
            // Mandant 1, type WE, not locked by another device (B-1 is MDE02's), ordered by Referenznummer
            var list = GetJson("api/mde/sollBelege/mde/MDE01/" + parameters);
            Assert.Equal(new[] { "B-2|Mueller", "B-3|Schulz" }, list["data"].Select(r => (string)r["referenznummer"] + "|" + (string)r["matchcode"]));
            list = GetJson("api/mde/sollBelege/mde/MDE02/" + parameters);
            // The same filter gives a different list for another device: B-1 appears here because
            // MDE02 is the device holding it.
            Assert.Equal(new[] { "B-1", "B-2" }, list["data"].Select(r => (string)r["referenznummer"]));
        }

        [Fact]
        public void Open_target_documents_refuse_a_missing_type_or_list()
        {
            // There are two bad inputs, the key absent and the key empty, and each must fail with
            // a message naming mdeBelegkennzeichen.
            foreach (var parameters in new[] { new Dictionary<string, object> { { "andere", "WE" } }, new Dictionary<string, object> { { "mdeBelegkennzeichen", "" } } })
            {
                var response = Client.GetAsync("api/mde/sollBelege/mde/MDE01/" + StringBase64Helper.ConvertParametersToBase64(parameters)).Result;
                Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode);
                Assert.Contains("mdeBelegkennzeichen", response.Content.ReadAsStringAsync().Result);
            }
            // OHNE is a valid type without a list behind it, so the failure names listId instead.
            var noList = Client.GetAsync("api/mde/sollBelege/mde/MDE01/" + StringBase64Helper.ConvertParametersToBase64(
                new Dictionary<string, object> { { "mdeBelegkennzeichen", "OHNE" } })).Result;
            Assert.Equal(HttpStatusCode.InternalServerError, noList.StatusCode);
            Assert.Contains("listId", noList.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void A_posted_activity_reaches_the_subscribers_of_its_device()
        {
            // With false, the hub URL is used exactly as given and no default path is appended.
            using (var hub = new HubConnection(Client.BaseAddress + "client/signalr", false))
            {
                // BlockingCollection lets the test thread wait, with a timeout, for messages that
                // the SignalR callback adds on another thread.
                var received = new BlockingCollection<JObject>();
                var proxy = hub.CreateHubProxy("MdeActivityHub");
                // The handler is registered before Start, so no pushed message is lost.
                proxy.On<JObject>("NewActivity", a => received.Add(a));
                // Wait with a timeout does not throw when it runs out, so the State assertion that
                // follows is what catches a failed start.
                hub.Start().Wait(TimeSpan.FromSeconds(30));
                Assert.Equal(ConnectionState.Connected, hub.State);

                // Subscribing pushes the device's last activity right away; since this device has
                // none yet, eventType is 0.
                proxy.Invoke("SubscribeMdeActivityStream", "MDE09").Wait(TimeSpan.FromSeconds(20));
                var first = take(received);
                Assert.Equal("MDE09", (string)first["mdeDevice"]);
                Assert.Equal(0, (int)first["eventType"]); // noActivitySinceStart

                post(activity("MDE09", 3));
                var posted = take(received);
                Assert.Equal(3, (int)posted["eventType"]); // sollPosition
                // The posted batch has no mhd, so this value is filled in before the push; only
                // its date part is compared.
                Assert.Equal(new DateTime(2027, 3, 31), ((DateTime)posted["activityEvent"]["chargen"][0]["mhd"]).Date);
                // parametersEncoded was not posted either; decoding it shows that it carries the
                // posted parameters dictionary.
                Assert.Equal("WE", (string)StringBase64Helper.InitParametersFromBase64((string)posted["activityEvent"]["parametersEncoded"])["mdeBelegkennzeichen"]);

                // If the MDE08 message had arrived, take would return it first with eventType 2
                // and the next assertion would fail.
                post(activity("MDE08", 2));  // another device's activity does not come
                proxy.Invoke("SubscribeMdeActivityStream", "MDE09").Wait(TimeSpan.FromSeconds(20));
                Assert.Equal(3, (int)take(received)["eventType"]); // the last activity again

                proxy.Invoke("UnsubscribeMdeActivityStream", "MDE09").Wait(TimeSpan.FromSeconds(20));
                post(activity("MDE09", 6));
                JObject none;
                // Nothing arriving within three seconds is taken as proof that the unsubscribe
                // worked.
                Assert.False(received.TryTake(out none, TimeSpan.FromSeconds(3)), "received after unsubscribing");
            }
        }

        /// <summary>
        /// The anonymous property names become the posted JSON field names; eventType takes its
        /// name from the parameter.
        /// </summary>
        private static object activity(string device, int eventType)
        {
            return new
            {
                mdeDevice = device, connectionName = "mde", eventType,
                activityEvent = new
                {
                    mdeMaschineId = device, mdeBelId = 100, artikelnummer = "A-100", auspraegungId = 0,
                    parameters = new Dictionary<string, object> { { "mdeBelegkennzeichen", "WE" } },
                    chargen = new[] { new { charge = "CH-7", menge = 24m } }
                }
            };
        }

        private static void post(object activity)
        {
            // The fixture's Json builds the request body, and the response body becomes the
            // failure message.
            var response = Client.PostAsync("api/mde/mdegescanntepositionen/logActivity", Json(activity)).Result;
            Assert.True(response.IsSuccessStatusCode, response.Content.ReadAsStringAsync().Result);
        }

        private static JObject take(BlockingCollection<JObject> received)
        {
            JObject a;
            // After 20 seconds the assertion fails the test, so take never returns null.
            Assert.True(received.TryTake(out a, TimeSpan.FromSeconds(20)), "no activity received");
            return a;
        }
    }
}
