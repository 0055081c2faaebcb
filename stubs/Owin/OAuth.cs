// Stand-in for Katana's Microsoft.Owin.Security.OAuth: the token endpoint (client and password
// grants handed to the provider) and bearer-token authentication.
using System;
using System.Security.Claims;
using System.Text;
using System.Threading.Tasks;
using Microsoft.Owin;
using Microsoft.Owin.Security;
using Microsoft.Owin.Security.OAuth;
using Newtonsoft.Json.Linq;

namespace Microsoft.Owin.Security.OAuth
{
    /// <summary>
    /// Options, contexts and two middleware functions issue bearer tokens at one POST endpoint and
    /// turn them back into Request.User. The server middleware first has the provider validate the
    /// client, then the grant. It then stamps the issue and expiry times and writes the protected
    /// ticket as JSON. The bearer middleware unprotects a token and checks its expiry.
    /// </summary>
    public class OAuthAuthorizationServerOptions
    {
        public bool AllowInsecureHttp { get; set; }
        public PathString TokenEndpointPath { get; set; }
        public TimeSpan AccessTokenExpireTimeSpan { get; set; } = TimeSpan.FromMinutes(20);
        public OAuthAuthorizationServerProvider Provider { get; set; } = new OAuthAuthorizationServerProvider();
        /// <summary>
        /// Unlike Katana, which builds a data-protection ticket format when this is left null, this
        /// stub adds no default, so a null value fails when the token endpoint calls Protect.
        /// </summary>
        public ISecureDataFormat<AuthenticationTicket> AccessTokenFormat { get; set; }
    }

    public class OAuthBearerAuthenticationOptions
    {
        public AuthenticationMode AuthenticationMode { get; set; } = AuthenticationMode.Active;

        /// <summary>
        /// Reads the tickets out of bearer tokens; without one the middleware authenticates nobody
        /// (Katana's machine-key ticket format has no counterpart here).
        /// </summary>
        public ISecureDataFormat<AuthenticationTicket> AccessTokenFormat { get; set; }
    }

    public abstract class BaseValidatingContext
    {
        protected BaseValidatingContext(IOwinContext context) { OwinContext = context; }

        public IOwinContext OwinContext { get; private set; }
        public bool IsValidated { get; private set; }
        public bool HasError { get; private set; }
        public string Error { get; private set; }
        public string ErrorDescription { get; private set; }

        public virtual bool Validated()
        {
            IsValidated = true;
            HasError = false;
            return true;
        }

        public void SetError(string error) { SetError(error, null); }

        public void SetError(string error, string errorDescription)
        {
            Error = error;
            ErrorDescription = errorDescription;
            IsValidated = false;
            HasError = true;
        }
    }

    public class OAuthValidateClientAuthenticationContext : BaseValidatingContext
    {
        public OAuthValidateClientAuthenticationContext(IOwinContext context, ReadableStringCollection parameters) : base(context)
        {
            Parameters = parameters;
        }

        public ReadableStringCollection Parameters { get; private set; }
        public string ClientId { get; private set; }

        public bool Validated(string clientId)
        {
            ClientId = clientId;
            return Validated();
        }

        public bool TryGetBasicCredentials(out string clientId, out string clientSecret)
        {
            clientId = clientSecret = null;
            var header = OwinContext.Request.Headers.Get("Authorization");
            if (header == null || !header.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase)) return false;
            try
            {
                var text = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6).Trim()));
                var i = text.IndexOf(':');
                if (i < 0) return false;
                clientId = ClientId = text.Substring(0, i);
                clientSecret = text.Substring(i + 1);
                return true;
            }
            catch (FormatException)
            {
                return false;
            }
        }

        public bool TryGetFormCredentials(out string clientId, out string clientSecret)
        {
            clientId = ClientId = Parameters.Get("client_id");
            clientSecret = Parameters.Get("client_secret");
            return !string.IsNullOrEmpty(clientId);
        }
    }

    public abstract class BaseGrantContext : BaseValidatingContext
    {
        protected BaseGrantContext(IOwinContext context, string clientId, string scope) : base(context)
        {
            ClientId = clientId;
            Scope = scope;
        }

        public string ClientId { get; private set; }
        public string Scope { get; private set; }
        public AuthenticationTicket Ticket { get; private set; }

        public bool Validated(AuthenticationTicket ticket)
        {
            Ticket = ticket;
            return Validated();
        }

        public bool Validated(ClaimsIdentity identity)
        {
            return Validated(new AuthenticationTicket(identity, new AuthenticationProperties()));
        }
    }

    public class OAuthGrantResourceOwnerCredentialsContext : BaseGrantContext
    {
        public OAuthGrantResourceOwnerCredentialsContext(IOwinContext context, string clientId, string userName, string password, string scope)
            : base(context, clientId, scope)
        {
            UserName = userName;
            Password = password;
        }

        public string UserName { get; private set; }
        public string Password { get; private set; }
    }

    public class OAuthGrantClientCredentialsContext : BaseGrantContext
    {
        public OAuthGrantClientCredentialsContext(IOwinContext context, string clientId, string scope) : base(context, clientId, scope) { }
    }

    public class OAuthAuthorizationServerProvider
    {
        public virtual Task ValidateClientAuthentication(OAuthValidateClientAuthenticationContext context)
        {
            return Task.FromResult(0);
        }

        public virtual Task GrantResourceOwnerCredentials(OAuthGrantResourceOwnerCredentialsContext context)
        {
            return Task.FromResult(0);
        }

        public virtual Task GrantClientCredentials(OAuthGrantClientCredentialsContext context)
        {
            return Task.FromResult(0);
        }
    }
}

namespace Owin
{
    public static class OAuthExtensions
    {
        public static IAppBuilder UseOAuthAuthorizationServer(this IAppBuilder app, OAuthAuthorizationServerOptions options)
        {
            return app.Use(async (ctx, next) =>
            {
                if (!ctx.Request.Path.Value.Equals(options.TokenEndpointPath.Value, StringComparison.OrdinalIgnoreCase) ||
                    (!options.AllowInsecureHttp && ctx.Request.Scheme != "https"))
                {
                    await next();
                    return;
                }
                if (ctx.Request.Method != "POST")
                {
                    await writeError(ctx, "invalid_request", null);
                    return;
                }
                var form = await ctx.Request.ReadFormAsync();
                var client = new OAuthValidateClientAuthenticationContext(ctx, form);
                await options.Provider.ValidateClientAuthentication(client);
                if (!client.IsValidated)
                {
                    await writeError(ctx, client.Error ?? "invalid_client", client.ErrorDescription);
                    return;
                }
                BaseGrantContext grant;
                var grantType = form.Get("grant_type");
                // Only these two grant types reach the provider here. Katana also handles
                // authorization_code, refresh_token and custom extension grants through its
                // provider, while this stub answers every other grant_type with
                // unsupported_grant_type.
                if (grantType == "password")
                {
                    grant = new OAuthGrantResourceOwnerCredentialsContext(ctx, client.ClientId, form.Get("username"), form.Get("password"), form.Get("scope"));
                    await options.Provider.GrantResourceOwnerCredentials((OAuthGrantResourceOwnerCredentialsContext)grant);
                }
                else if (grantType == "client_credentials")
                {
                    grant = new OAuthGrantClientCredentialsContext(ctx, client.ClientId, form.Get("scope"));
                    await options.Provider.GrantClientCredentials((OAuthGrantClientCredentialsContext)grant);
                }
                else
                {
                    await writeError(ctx, "unsupported_grant_type", null);
                    return;
                }
                if (!grant.IsValidated)
                {
                    await writeError(ctx, grant.Error ?? "invalid_grant", grant.ErrorDescription);
                    return;
                }

                var ticket = grant.Ticket;
                var now = DateTimeOffset.UtcNow;
                ticket.Properties.IssuedUtc = now;
                ticket.Properties.ExpiresUtc = now.Add(options.AccessTokenExpireTimeSpan);
                var json = new JObject
                {
                    ["access_token"] = options.AccessTokenFormat.Protect(ticket),
                    ["token_type"] = "bearer",
                    ["expires_in"] = (long)options.AccessTokenExpireTimeSpan.TotalSeconds
                };
                foreach (var p in ticket.Properties.Dictionary)
                    json[p.Key] = p.Value;
                ctx.Response.StatusCode = 200;
                ctx.Response.ContentType = "application/json;charset=UTF-8";
                ctx.Response.Headers.Set("Cache-Control", "no-cache");
                await ctx.Response.WriteAsync(json.ToString(Newtonsoft.Json.Formatting.None));
            });
        }

        private static Task writeError(IOwinContext ctx, string error, string description)
        {
            var json = new JObject { ["error"] = error };
            if (description != null) json["error_description"] = description;
            ctx.Response.StatusCode = 400;
            ctx.Response.ContentType = "application/json;charset=UTF-8";
            return ctx.Response.WriteAsync(json.ToString(Newtonsoft.Json.Formatting.None));
        }

        public static IAppBuilder UseOAuthBearerAuthentication(this IAppBuilder app, OAuthBearerAuthenticationOptions options)
        {
            // Options.AuthenticationMode is never read, so a valid token sets Request.User even in
            // Passive mode. Katana's passive middleware leaves the user unset until authentication
            // is asked for.
            return app.Use((ctx, next) =>
            {
                var token = GetBearerToken(ctx);
                if (token != null && options.AccessTokenFormat != null)
                {
                    AuthenticationTicket ticket = null;
                    try { ticket = options.AccessTokenFormat.Unprotect(token); }
                    catch (Exception) { }
                    if (ticket != null && (!ticket.Properties.ExpiresUtc.HasValue || ticket.Properties.ExpiresUtc > DateTimeOffset.UtcNow))
                        ctx.Request.User = new ClaimsPrincipal(ticket.Identity);
                }
                return next();
            });
        }

        internal static string GetBearerToken(IOwinContext ctx)
        {
            var header = ctx.Request.Headers.Get("Authorization");
            if (header == null || !header.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)) return null;
            return header.Substring(7).Trim();
        }
    }
}
