/*
 * Turns an OWIN authentication ticket into a signed JWT. OAuthServerProvider puts the client app
 * id into the ticket's properties under AudiencePropertyKey, and CustomJwtBearerAuthOptions checks
 * tokens with the same Issuer and SigningKey.
 */
using System;
using System.IdentityModel.Tokens.Jwt;
using Microsoft.IdentityModel.Tokens;
using Microsoft.Owin.Security;
using Microsoft.Owin.Security.DataHandler.Encoder;

namespace belnetor.Auth
{
    /// <summary>
    /// Writes access tokens as JWTs signed (HMAC-SHA256) with the secret of the client app named
    /// as the ticket's audience.
    /// </summary>
    public class CustomJwtFormat : ISecureDataFormat<AuthenticationTicket>
    {
        public const string Issuer = "AppServer";
        public const string AudiencePropertyKey = "audience";

        public string Protect(AuthenticationTicket data)
        {
            if (data == null) throw new ArgumentNullException("data");
            string audienceId;
            // If the audience property is missing or names an unknown app, Protect throws instead
            // of writing a token.
            if (!data.Properties.Dictionary.TryGetValue(AudiencePropertyKey, out audienceId))
                throw new InvalidOperationException("AuthenticationTicket.Properties does not include audience");
            var app = ClientAppsManager.Instance.FindClientApp(audienceId);
            if (app == null) throw new InvalidOperationException("Unknown client app '" + audienceId + "'.");

            var signingCredentials = new SigningCredentials(SigningKey(app), SecurityAlgorithms.HmacSha256);
            // A null IssuedUtc or ExpiresUtc is passed on as null, so the token then carries no
            // nbf or exp claim.
            var token = new JwtSecurityToken(Issuer, audienceId, data.Identity.Claims,
                data.Properties.IssuedUtc?.UtcDateTime, data.Properties.ExpiresUtc?.UtcDateTime, signingCredentials);
            return new JwtSecurityTokenHandler().WriteToken(token);
        }

        public AuthenticationTicket Unprotect(string protectedText)
        {
            throw new NotImplementedException();
        }

        internal static SecurityKey SigningKey(ClientAppItem app)
        {
            // The Secret is Base64Url text, so it is decoded to raw key bytes. For example, 43
            // such characters decode to 32 bytes.
            return new SymmetricSecurityKey(TextEncodings.Base64Url.Decode(app.Secret));
        }
    }
}
