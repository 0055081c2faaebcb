// Stand-in for Microsoft.AspNet.WebApi.Owin (UseWebApi): hands each request to Web API's
// HttpServer and writes its response; a request no route matches goes on to the next middleware.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Hosting;

namespace Owin
{
    /// <summary>
    /// Each request becomes an HttpRequestMessage sent through one shared HttpServer, and an
    /// unrouted 404 passes on. Otherwise the response is copied into the OWIN response, buffered
    /// whole in a MemoryStream rather than streamed as Katana's adapter can.
    /// </summary>
    public static class WebApiAppBuilderExtensions
    {
        public static IAppBuilder UseWebApi(this IAppBuilder app, HttpConfiguration configuration)
        {
            var invoker = new HttpMessageInvoker(new HttpServer(configuration), true);
            return app.Use(async (ctx, next) =>
            {
                var req = ctx.Request;
                using (var request = new HttpRequestMessage(new HttpMethod(req.Method), req.Uri))
                {
                    if (req.Method != "GET" && req.Method != "HEAD")
                        request.Content = new StreamContent(req.Body);
                    foreach (var h in req.Headers)
                        if (!request.Headers.TryAddWithoutValidation(h.Key, h.Value) && request.Content != null)
                            request.Content.Headers.TryAddWithoutValidation(h.Key, h.Value);
                    request.SetRequestContext(new HttpRequestContext
                    {
                        Configuration = configuration,
                        Principal = req.User,
                        IsLocal = req.IsLocal,
                        VirtualPathRoot = req.PathBase.HasValue ? req.PathBase.Value : "/"
                    });

                    using (var response = await invoker.SendAsync(request, CancellationToken.None))
                    {
                        if (response.StatusCode == HttpStatusCode.NotFound && request.Properties.ContainsKey(HttpPropertyKeys.NoRouteMatched))
                        {
                            await next();
                            return;
                        }
                        ctx.Response.StatusCode = (int)response.StatusCode;
                        ctx.Response.ReasonPhrase = response.ReasonPhrase;
                        foreach (var h in response.Headers)
                            ctx.Response.Headers[h.Key] = h.Value.ToArray();
                        if (response.Content != null)
                        {
                            foreach (var h in response.Content.Headers)
                                ctx.Response.Headers[h.Key] = h.Value.ToArray();
                            ctx.Response.Body = new MemoryStream();
                            await response.Content.CopyToAsync(ctx.Response.Body);
                        }
                    }
                }
            });
        }
    }
}
