// Stand-in for Katana's Microsoft.Owin.Cors: CorsOptions.AllowAll (any origin, method and header).
using System.Threading.Tasks;
using Microsoft.Owin;
using Microsoft.Owin.Cors;

namespace Microsoft.Owin.Cors
{
    public class CorsOptions
    {
        public static readonly CorsOptions AllowAll = new CorsOptions();
    }
}

namespace Owin
{
    public static class CorsExtensions
    {
        /// <summary>
        /// Ignores the options and allows any origin, unlike Katana, which applies the policy given
        /// by the options.
        /// </summary>
        public static IAppBuilder UseCors(this IAppBuilder app, CorsOptions options)
        {
            return app.Use((ctx, next) =>
            {
                var origin = ctx.Request.Headers.Get("Origin");
                if (origin == null) return next();
                ctx.Response.Headers.Set("Access-Control-Allow-Origin", origin);
                ctx.Response.Headers.Set("Access-Control-Allow-Credentials", "true");
                var preflightMethod = ctx.Request.Headers.Get("Access-Control-Request-Method");
                if (ctx.Request.Method != "OPTIONS" || preflightMethod == null) return next();
                ctx.Response.Headers.Set("Access-Control-Allow-Methods", preflightMethod);
                var headers = ctx.Request.Headers.Get("Access-Control-Request-Headers");
                if (headers != null) ctx.Response.Headers.Set("Access-Control-Allow-Headers", headers);
                ctx.Response.StatusCode = 200;
                return Task.FromResult(0);
            });
        }
    }
}
