/*
 * Validation settings for incoming bearer tokens, matching CustomJwtFormat.Protect: the same
 * Issuer constant, and the signing key taken from the Secret of the app named as audience.
 */
using System.Collections.Generic;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using Microsoft.IdentityModel.Tokens;
using Microsoft.Owin.Security;
using Microsoft.Owin.Security.Jwt;

namespace belnetor.Auth
{
    /// <summary>
    /// Accepts the JWTs of CustomJwtFormat: issuer, a known client app as audience and its secret
    /// as signing key.
    /// </summary>
    public class CustomJwtBearerAuthOptions : JwtBearerAuthenticationOptions
    {
        public CustomJwtBearerAuthOptions()
        {
            // In active mode the middleware checks the bearer token of each request without being
            // asked.
            AuthenticationMode = AuthenticationMode.Active;
            TokenValidationParameters = new TokenValidationParameters
            {
                ValidIssuer = CustomJwtFormat.Issuer,
                AudienceValidator = (audiences, token, parameters) => audiences.Any(a => ClientAppsManager.Instance.FindClientApp(a) != null),
                IssuerSigningKeyResolver = (token, securityToken, kid, parameters) =>
                {
                    var jwt = securityToken as JwtSecurityToken;
                    // A token that is not a JwtSecurityToken, or one with no known audience,
                    // yields no keys, so its signature cannot be validated.
                    var apps = jwt == null ? Enumerable.Empty<ClientAppItem>() : jwt.Audiences.Select(a => ClientAppsManager.Instance.FindClientApp(a)).Where(a => a != null);
                    return apps.Select(CustomJwtFormat.SigningKey).ToList();
                }
            };
        }
    }
}
