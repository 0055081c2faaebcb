/*
 * Tests the accounts API end to end through the shared in-process server. Each test registers a
 * client app, gets a client_credentials token from /token, and sends every accounts request with
 * that bearer plus a client_id header. The two helpers build the form post and the authenticated
 * request and block on .Result. The first test walks through register, list, update, the password
 * grant and delete. The second checks that a wrong secret is refused and that rotating the secret
 * invalidates a token issued earlier.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using belnetor.Auth;
using Newtonsoft.Json.Linq;
using Xunit;
using static AppServer.Tests.AppServerFixture;

namespace AppServer.Tests
{
    [Collection("AppServer")]
    public class AccountsTests
    {
        /// <summary>
        /// The arguments alternate name and value, so ("grant_type", "password", "username", "x")
        /// becomes two pairs; an odd count throws IndexOutOfRangeException when form[i + 1] is
        /// read.
        /// </summary>
        private static HttpResponseMessage token(params string[] form)
        {
            var pairs = new List<KeyValuePair<string, string>>();
            for (var i = 0; i < form.Length; i += 2) pairs.Add(new KeyValuePair<string, string>(form[i], form[i + 1]));
            return Client.PostAsync("/token", new FormUrlEncodedContent(pairs)).Result;
        }

        /// <summary>
        /// A null json sends no body, as for the GET and DELETE calls; the client_id header always
        /// goes with the bearer token.
        /// </summary>
        private static HttpResponseMessage send(HttpMethod method, string url, string bearer, string clientId, string json = null)
        {
            var req = new HttpRequestMessage(method, url);
            req.Headers.Authorization = new AuthenticationHeaderValue("Bearer", bearer);
            req.Headers.Add("client_id", clientId);
            if (json != null) req.Content = Json(json);
            return Client.SendAsync(req).Result;
        }

        [Fact]
        public void Accounts_are_managed_with_a_client_app_token()
        {
            // An anonymous request is refused before any token exists, so the accounts routes are
            // guarded.
            Assert.Equal(HttpStatusCode.Unauthorized, Client.GetAsync("api/accounts").Result.StatusCode);
            // Each run registers a fresh app through the singleton manager; its Id and Secret are
            // the client credentials for /token.
            var app = ClientAppsManager.Instance.AddClientApp("tests");

            var res = token("grant_type", "client_credentials", "client_id", app.Id, "client_secret", app.Secret);
            Assert.Equal(HttpStatusCode.OK, res.StatusCode);
            var bearer = (string)JObject.Parse(res.Content.ReadAsStringAsync().Result)["access_token"];

            Assert.Equal(HttpStatusCode.OK, send(HttpMethod.Post, "api/accounts/register", bearer, app.Id, "{\"uniqName\":\"anna\",\"name\":\"Anna\",\"password\":\"one\"}").StatusCode);
            // Registering an existing uniqName again gets 400 with an "already exists" message,
            // even with another password.
            res = send(HttpMethod.Post, "api/accounts/register", bearer, app.Id, "{\"uniqName\":\"anna\",\"password\":\"two\"}");
            Assert.Equal(HttpStatusCode.BadRequest, res.StatusCode);
            Assert.Contains("already exists", res.Content.ReadAsStringAsync().Result);
            // A body with a uniqName but no password is also refused with 400.
            Assert.Equal(HttpStatusCode.BadRequest, send(HttpMethod.Post, "api/accounts/register", bearer, app.Id, "{\"uniqName\":\"bert\"}").StatusCode);

            // Single throws unless exactly one account is listed, and the password property must
            // be absent or null in the listing.
            var list = JArray.Parse(send(HttpMethod.Get, "api/accounts", bearer, app.Id).Content.ReadAsStringAsync().Result);
            Assert.Equal("Anna", (string)list.Single()["name"]);
            Assert.Null((string)list.Single()["password"]);

            // Update is keyed by uniqName and changes both name and password; an unknown uniqName
            // gets 400.
            Assert.Equal(HttpStatusCode.OK, send(HttpMethod.Post, "api/accounts/update", bearer, app.Id, "{\"uniqName\":\"anna\",\"name\":\"Anna B\",\"password\":\"two\"}").StatusCode);
            Assert.Equal(HttpStatusCode.BadRequest, send(HttpMethod.Post, "api/accounts/update", bearer, app.Id, "{\"uniqName\":\"nobody\",\"password\":\"x\"}").StatusCode);
            // After the update, the password grant refuses the old password with 400 and accepts
            // the new one.
            Assert.Equal(HttpStatusCode.BadRequest, token("grant_type", "password", "client_id", app.Id, "client_secret", app.Secret, "username", "anna", "password", "one").StatusCode);
            Assert.Equal(HttpStatusCode.OK, token("grant_type", "password", "client_id", app.Id, "client_secret", app.Secret, "username", "anna", "password", "two").StatusCode);

            Assert.Equal(HttpStatusCode.OK, send(HttpMethod.Delete, "api/accounts/anna", bearer, app.Id).StatusCode);
            Assert.Empty(JArray.Parse(send(HttpMethod.Get, "api/accounts", bearer, app.Id).Content.ReadAsStringAsync().Result));
        }

        [Fact]
        public void Tokens_need_the_client_secret_and_are_bound_to_their_app()
        {
            // A separately named app keeps this test's secret rotation away from the other test's
            // app.
            var app = ClientAppsManager.Instance.AddClientApp("other");
            var res = token("grant_type", "client_credentials", "client_id", app.Id, "client_secret", "wrong");
            Assert.Equal(HttpStatusCode.BadRequest, res.StatusCode);
            // A wrong secret is reported under the error code invalid_clientId.
            Assert.Equal("invalid_clientId", (string)JObject.Parse(res.Content.ReadAsStringAsync().Result)["error"]);

            res = token("grant_type", "client_credentials", "client_id", app.Id, "client_secret", app.Secret);
            var bearer = (string)JObject.Parse(res.Content.ReadAsStringAsync().Result)["access_token"];
            // After UpdateSecret the token issued before it gets 401, so tokens are checked
            // against the app's current secret.
            ClientAppsManager.Instance.UpdateSecret(app.Id);
            Assert.Equal(HttpStatusCode.Unauthorized, send(HttpMethod.Get, "api/accounts", bearer, app.Id).StatusCode);
        }
    }
}
