/*
 * Drives the connections, global connection, configuration, SMTP and printers endpoints of the
 * shared server without authentication. The tests check both the HTTP answers and the state of
 * ConnectionsManager.Instance. Some tests change process-wide state:
 * The_global_connection_is_attached_and_read_back attaches another global connection, and the 500
 * test swaps it and restores it in a finally.
 */
using System.Linq;
using System.Net;
using belnetor.Shared.Data;
using belnetor.Shared.Tools.Encryption;
using Newtonsoft.Json.Linq;
using Xunit;
using static AppServer.Tests.AppServerFixture;

namespace AppServer.Tests
{
    [Collection("AppServer")]
    public class RestTests
    {
        [Fact]
        public void Connections_are_added_listed_and_deleted_by_name()
        {
            // Two connections that differ in database and manId, so the checks below can tell them
            // apart.
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/connections", Json("{\"name\":\"c-a\",\"server\":\"s\",\"database\":\"a\",\"user\":\"u\",\"password\":\"pw\",\"manId\":1,\"olPassword\":\"\",\"dmsPassword\":\"\"}")).Result.StatusCode);
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/connections", Json("{\"name\":\"c-b\",\"server\":\"s\",\"database\":\"b\",\"user\":\"u\",\"password\":\"pw\",\"manId\":2,\"olPassword\":\"\",\"dmsPassword\":\"\"}")).Result.StatusCode);

            var list = JArray.Parse(Client.GetStringAsync("api/connections").Result);
            var a = list.Single(c => (string)c["name"] == "c-a");
            Assert.Equal("a", (string)a["database"]);
            // The listing returns the password encrypted, so it is compared with
            // TrippleDESCSP.EncryptText of the plain text; this only holds if that encryption
            // gives the same output for the same input.
            Assert.Equal(TrippleDESCSP.EncryptText("pw"), (string)a["password"]);
            Assert.Contains(list, c => (string)c["name"] == "c-b" && (short)c["manId"] == 2);

            Assert.Equal(HttpStatusCode.OK, Client.DeleteAsync("api/connections/c-a").Result.StatusCode);
            list = JArray.Parse(Client.GetStringAsync("api/connections").Result);
            Assert.DoesNotContain(list, c => (string)c["name"] == "c-a");
            // Deleting c-a leaves c-b in the manager with its database intact.
            Assert.Equal("b", ConnectionsManager.Instance.GetDataConnection("c-b").Database);
        }

        [Fact]
        public void Bad_connection_requests_answer_400_with_the_error_message()
        {
            // A body that is not JSON gets 400, and its message field holds the null-reference
            // exception text without the final period.
            var res = Client.PostAsync("api/connections", Json("this is not json")).Result;
            Assert.Equal(HttpStatusCode.BadRequest, res.StatusCode);
            Assert.Equal("Object reference not set to an instance of an object", (string)JObject.Parse(res.Content.ReadAsStringAsync().Result)["message"]);

            // A connection without a name is refused with a "no name" message.
            res = Client.PostAsync("api/connections", Json("{\"server\":\"s\"}")).Result;
            Assert.Equal(HttpStatusCode.BadRequest, res.StatusCode);
            Assert.Contains("no name", res.Content.ReadAsStringAsync().Result);

            // Deleting an unknown name gets 400 with the name quoted in the message.
            res = Client.DeleteAsync("api/connections/unknown").Result;
            Assert.Equal(HttpStatusCode.BadRequest, res.StatusCode);
            Assert.Contains("'unknown' not found", res.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void The_global_connection_is_attached_and_read_back()
        {
            var g = ConnectionsManager.Instance.GlobalConnection;
            // The new global connection uses the current server and the appserver database, so
            // later requests still reach the same tables.
            var body = "{\"name\":\"global2\",\"server\":\"" + g.Server + "\",\"database\":\"appserver\",\"user\":\"sa\",\"password\":\"x\",\"manId\":1,\"olPassword\":\"\",\"dmsPassword\":\"\"}";
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/connections/global", Json(body)).Result.StatusCode);
            var global = JObject.Parse(Client.GetStringAsync("api/connections/global").Result);
            Assert.Equal("global2", (string)global["name"]);
            Assert.Equal("appserver", ConnectionsManager.Instance.GlobalConnection.Database);
        }

        [Fact]
        public void Configuration_items_are_saved_and_read_by_tree_token_and_property()
        {
            // The third post repeats tree, token and property with a new value, so it overwrites
            // beep: the listing holds beep=0 and delay=5, in that order.
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/config", Json("{\"tree\":\"mde\",\"token\":\"scan\",\"property\":\"beep\",\"value\":\"1\"}")).Result.StatusCode);
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/config", Json("{\"tree\":\"mde\",\"token\":\"scan\",\"property\":\"delay\",\"value\":\"5\"}")).Result.StatusCode);
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/config", Json("{\"tree\":\"mde\",\"token\":\"scan\",\"property\":\"beep\",\"value\":\"0\"}")).Result.StatusCode);

            var all = JArray.Parse(Client.GetStringAsync("api/configurations/mde/scan").Result);
            Assert.Equal(new[] { "beep=0", "delay=5" }, all.Select(i => (string)i["property"] + "=" + (string)i["value"]).ToArray());
            // Adding the property segment narrows the result to the single matching item.
            var one = JArray.Parse(Client.GetStringAsync("api/configurations/mde/scan/delay").Result);
            Assert.Equal("5", (string)one.Single()["value"]);
            Assert.Contains(JArray.Parse(Client.GetStringAsync("api/configurations").Result), i => (string)i["tree"] == "mde");

            // A body with a tree but no token gets 400 naming both fields.
            var res = Client.PostAsync("api/config", Json("{\"tree\":\"mde\"}")).Result;
            Assert.Equal(HttpStatusCode.BadRequest, res.StatusCode);
            Assert.Contains("tree and token", res.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void Smtp_settings_are_saved_and_read()
        {
            var item = "{\"host\":\"127.0.0.1\",\"port\":2525,\"user\":\"u\",\"password\":\"p\",\"enableSsl\":true,\"from\":\"a@b\",\"to\":\"c@d\"}";
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/smtp", Json(item)).Result.StatusCode);
            // The second save changes only the port and the read returns 2526, so a save replaces
            // the stored settings.
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/smtp", Json(item.Replace("2525", "2526"))).Result.StatusCode);
            var smtp = JObject.Parse(Client.GetStringAsync("api/smtp").Result);
            Assert.Equal(2526, (int)smtp["port"]);
            Assert.True((bool)smtp["enableSsl"]);
            Assert.Equal("c@d", (string)smtp["to"]);
        }

        [Fact]
        public void Printers_are_listed()
        {
            var res = Client.GetAsync("api/printers").Result;
            Assert.Equal(HttpStatusCode.OK, res.StatusCode);
            // Only the JSON array shape is checked, since the printers found depend on the
            // machine.
            Assert.IsType<JArray>(JToken.Parse(res.Content.ReadAsStringAsync().Result));
        }

        [Fact]
        public void An_unhandled_error_comes_back_as_500_with_its_message()
        {
            var global = ConnectionsManager.Instance.GlobalConnection;
            // emptydb has no tables, so the configurations query fails; the server answers 500
            // with the reason phrase "Exception" and a body that names abaConfig.
            ConnectionsManager.Instance.AttachGlobalConnection(new DataConnection { Name = "broken", Server = global.Server, Database = "emptydb", User = "sa", Password = "x" });
            try
            {
                var res = Client.GetAsync("api/configurations").Result;
                Assert.Equal(HttpStatusCode.InternalServerError, res.StatusCode);
                Assert.Equal("Exception", res.ReasonPhrase);
                Assert.Contains("abaConfig", res.Content.ReadAsStringAsync().Result);
            }
            finally
            {
                // Restored in finally so the other tests sharing this server keep a working global
                // connection.
                ConnectionsManager.Instance.AttachGlobalConnection(global);
            }
        }
    }
}
