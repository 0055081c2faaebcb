// Stand-in for Autofac.Owin (UseAutofacMiddleware): one Autofac lifetime scope per request, kept
// in the OWIN environment under "autofac:OwinLifetimeScope".
using Autofac;

namespace Owin
{
    public static class AutofacAppBuilderExtensions
    {
        public static IAppBuilder UseAutofacMiddleware(this IAppBuilder app, ILifetimeScope container)
        {
            return app.Use(async (ctx, next) =>
            {
                using (var scope = container.BeginLifetimeScope("AutofacWebRequest"))
                {
                    ctx.Set<ILifetimeScope>("autofac:OwinLifetimeScope", scope);
                    await next();
                }
            });
        }
    }
}
