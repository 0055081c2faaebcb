using System.Security.Claims;
using System.Threading.Tasks;
using belnetor.Shared.Data;
using Microsoft.Owin.Security;
using Microsoft.Owin.Security.OAuth;

namespace belnetor.Auth
{
    /// <summary>
    /// Token endpoint rules: the client app authenticates with its id and secret; the
    /// client_credentials grant issues a token for the app, the password grant one for an account
    /// of the app. The token's audience is the client app id.
    /// </summary>
    public class OAuthServerProvider : OAuthAuthorizationServerProvider
    {
        public override Task ValidateClientAuthentication(OAuthValidateClientAuthenticationContext context)
        {
            string clientId, clientSecret;
            if (!context.TryGetBasicCredentials(out clientId, out clientSecret))
                context.TryGetFormCredentials(out clientId, out clientSecret);

            // Client apps live in the global connection's database; without it nothing is read, so
            // ClientAppsManager is not built (and cached as failed) before the connection is set.
            if (ConnectionsManager.Instance.GlobalConnection == null)
            {
                context.SetError("server_error", "The global connection is not set.");
                return Task.FromResult(0);
            }
            if (string.IsNullOrEmpty(clientId))
            {
                context.SetError("invalid_clientId", "client_id is not set");
                return Task.FromResult(0);
            }
            var app = ClientAppsManager.Instance.FindClientApp(clientId);
            if (app == null || app.Secret != clientSecret)
            {
                context.SetError("invalid_clientId", "client_id or client_secret is invalid");
                return Task.FromResult(0);
            }
            context.Validated(clientId);
            return Task.FromResult(0);
        }

        public override Task GrantClientCredentials(OAuthGrantClientCredentialsContext context)
        {
            context.Validated(ticket(context.ClientId, context.ClientId));
            return Task.FromResult(0);
        }

        public override Task GrantResourceOwnerCredentials(OAuthGrantResourceOwnerCredentialsContext context)
        {
            if (!AccountsManager.VerifyAccount(context.ClientId, context.UserName, context.Password))
            {
                context.SetError("invalid_grant", "The user name or password is incorrect.");
                return Task.FromResult(0);
            }
            context.Validated(ticket(context.ClientId, context.UserName));
            return Task.FromResult(0);
        }

        private static AuthenticationTicket ticket(string clientId, string name)
        {
            var identity = new ClaimsIdentity("JWT");
            identity.AddClaim(new Claim(ClaimTypes.Name, name));
            identity.AddClaim(new Claim("client_id", clientId));
            var props = new AuthenticationProperties();
            props.Dictionary[CustomJwtFormat.AudiencePropertyKey] = clientId;
            return new AuthenticationTicket(identity, props);
        }
    }
}
