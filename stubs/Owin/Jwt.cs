// Stand-in for Katana's Microsoft.Owin.Security.Jwt: bearer authentication that validates JWTs
// with System.IdentityModel.Tokens.Jwt and the options' TokenValidationParameters.
using System;
using System.IdentityModel.Tokens.Jwt;
using Microsoft.IdentityModel.Tokens;
using Microsoft.Owin.Security;
using Microsoft.Owin.Security.Jwt;

namespace Microsoft.Owin.Security.Jwt
{
    public class JwtBearerAuthenticationOptions
    {
        public AuthenticationMode AuthenticationMode { get; set; } = AuthenticationMode.Active;
        public TokenValidationParameters TokenValidationParameters { get; set; } = new TokenValidationParameters();
    }
}

namespace Owin
{
    public static class JwtBearerAuthenticationExtensions
    {
        public static IAppBuilder UseJwtBearerAuthentication(this IAppBuilder app, JwtBearerAuthenticationOptions options)
        {
            var handler = new JwtSecurityTokenHandler();
            // AuthenticationMode is never read, so tokens are validated even when Passive, unlike
            // Katana, which then authenticates only on request.
            return app.Use((ctx, next) =>
            {
                var token = OAuthExtensions.GetBearerToken(ctx);
                if (token != null && ctx.Request.User == null)
                {
                    try
                    {
                        SecurityToken validated;
                        ctx.Request.User = handler.ValidateToken(token, options.TokenValidationParameters, out validated);
                    }
                    catch (Exception) { }
                }
                return next();
            });
        }
    }
}
