/*
 * Calls the plug-in's REST routes over the fixture's HttpClient. One route lists the scales of the
 * connection's client. The config route answers a scale's format and required weight, and picks
 * the machine's last used scale when waageId is 0. post asserts a success status, with the body as
 * the failure message, and returns the parsed JSON.
 */
using System.Linq;
using System.Net;
using belnetor.Waage.Core;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Waage.Tests
{
    /// <summary>api/waage of the plug-in in the app server.</summary>
    public class RestTests
    {
        private static JToken post(string json)
        {
            var response = WaageFixture.Client.PostAsync("api/waage/config", WaageFixture.Json(json)).Result;
            var body = response.Content.ReadAsStringAsync().Result;
            Assert.True(response.IsSuccessStatusCode, body);
            return JToken.Parse(body);
        }

        [Fact]
        public void Lists_the_scales_of_the_connections_client()
        {
            var response = WaageFixture.Client.GetAsync("api/waage/waage").Result;
            var list = JArray.Parse(response.Content.ReadAsStringAsync().Result).Cast<JObject>().ToList();

            // Property names are matched ignoring case; only scales 1 and 2 belong to client 1,
            // while scale 3 is client 2's.
            Assert.Equal(new[] { 1, 2 }, list.Select(w => (int)w.GetValue("waageId", System.StringComparison.OrdinalIgnoreCase)).OrderBy(i => i));
            Assert.Contains(list, w => (string)w.GetValue("waage", System.StringComparison.OrdinalIgnoreCase) == "Versand");

            Assert.Equal(HttpStatusCode.BadRequest, WaageFixture.Client.GetAsync("api/waage/nichtda").Result.StatusCode);
        }

        [Fact]
        public void Config_answers_the_scales_format_and_the_required_weight()
        {
            var dto = post("{\"connectionName\":\"waage\",\"machineId\":\"MDE01\",\"waageId\":2,\"weightRequired\":250}");

            // Scale 2's fixture row has 1 decimal, unit g and maximum 6000; weightRequired 250
            // comes back as both bounds.
            Assert.Equal(1, (int)dto["decimals"]);
            Assert.Equal("g", (string)dto["massUnit"]);
            Assert.Equal(6000m, (decimal)dto["maxWeight"]);
            Assert.Equal(250m, (decimal)dto["minWeightRequired"]);
            Assert.Equal(250m, (decimal)dto["maxWeightRequired"]);
            Assert.Equal(2, (int)dto["waageId"]);
        }

        [Fact]
        public void Config_without_scale_takes_the_last_scale_the_machine_weighed_on()
        {
            CoreTests.Open(1, 1).Wiegen(false, 0, "", "MDE09", 0, 0);
            CoreTests.Open(1, 2).Wiegen(false, 0, "", "MDE09", 0, 0);
            // MDE08 weighs last, on scale 1, to show that another machine's later weighing does
            // not count for MDE09.
            CoreTests.Open(1, 1).Wiegen(false, 0, "", "MDE08", 0, 0);

            var dto = post("{\"connectionName\":\"waage\",\"machineId\":\"MDE09\",\"waageId\":0}");

            Assert.Equal(2, (int)dto["waageId"]);
            Assert.Equal("g", (string)dto["massUnit"]);
        }

        [Fact]
        public void Config_without_body_fails_as_the_controller_returns_no_result()
        {
            var response = WaageFixture.Client.PostAsync("api/waage/config", WaageFixture.Json("null")).Result;
            Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode);
        }
    }
}
