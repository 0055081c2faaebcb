// Stand-in for Katana's self-host (Microsoft.Owin.Hosting + Microsoft.Owin.Host.HttpListener):
// WebApp.Start runs the startup's Configuration(IAppBuilder) and serves the pipeline on HttpListener.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading.Tasks;
using Owin;

namespace Microsoft.Owin.Hosting
{
    /// <summary>
    /// Start runs the startup's Configuration on a new AppBuilder and serves the built pipeline on
    /// an HttpListener until disposed. Each request is handled on its own task, an exception gives
    /// 500, and only a MemoryStream body is sent.
    /// </summary>
    public static class WebApp
    {
        public static IDisposable Start<TStartup>(string url)
        {
            var startup = Activator.CreateInstance(typeof(TStartup));
            return Start(url, app =>
            {
                try
                {
                    typeof(TStartup).GetMethod("Configuration", new[] { typeof(IAppBuilder) }).Invoke(startup, new object[] { app });
                }
                catch (TargetInvocationException e)
                {
                    ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                }
            });
        }

        public static IDisposable Start(string url, Action<IAppBuilder> startup)
        {
            var builder = new AppBuilder();
            startup(builder);
            return new ListenerServer(url, builder.Build());
        }

        private class ListenerServer : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly Func<IOwinContext, Task> _app;

            public ListenerServer(string url, Func<IOwinContext, Task> app)
            {
                _app = app;
                _listener.Prefixes.Add(url.EndsWith("/") ? url : url + "/");
                _listener.Start();
                Task.Run(acceptLoop);
            }

            private async Task acceptLoop()
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = await _listener.GetContextAsync(); }
                    catch (Exception) { if (_listener.IsListening) continue; return; }
                    var _ = Task.Run(() => handle(ctx));
                }
            }

            private async Task handle(HttpListenerContext ctx)
            {
                var req = ctx.Request;
                // PathBase is always empty here, so a prefix URL with a path keeps that path in
                // Path; Katana's listener host puts the prefix path in PathBase instead.
                var request = new OwinRequest
                {
                    Method = req.HttpMethod,
                    Scheme = req.Url.Scheme,
                    Host = req.Url.Authority,
                    PathBase = new PathString(""),
                    Path = new PathString(Uri.UnescapeDataString(req.Url.AbsolutePath)),
                    QueryString = req.Url.Query.TrimStart('?'),
                    Body = req.InputStream,
                    IsLocal = req.IsLocal
                };
                foreach (string key in req.Headers.AllKeys)
                    request.Headers[key] = req.Headers.GetValues(key);
                var response = new OwinResponse();
                var context = new OwinContext(request, response);
                try
                {
                    await _app(context);
                }
                catch (Exception)
                {
                    response.StatusCode = 500;
                    response.Body = new MemoryStream();
                }

                var res = ctx.Response;
                try
                {
                    res.StatusCode = response.StatusCode;
                    if (response.ReasonPhrase != null) res.StatusDescription = response.ReasonPhrase;
                    foreach (var h in response.Headers)
                    {
                        if (h.Key.Equals("Content-Length", StringComparison.OrdinalIgnoreCase) || h.Key.Equals("Transfer-Encoding", StringComparison.OrdinalIgnoreCase)) continue;
                        if (h.Key.Equals("Content-Type", StringComparison.OrdinalIgnoreCase)) { res.ContentType = h.Value.FirstOrDefault(); continue; }
                        foreach (var v in h.Value) res.AppendHeader(h.Key, v);
                    }
                    var body = response.Body as MemoryStream ?? new MemoryStream();
                    res.ContentLength64 = req.HttpMethod == "HEAD" ? 0 : body.Length;
                    if (req.HttpMethod != "HEAD") await res.OutputStream.WriteAsync(body.GetBuffer(), 0, (int)body.Length);
                    res.Close();
                }
                catch (Exception)
                {
                    res.Abort();
                }
            }

            public void Dispose()
            {
                _listener.Stop();
                _listener.Close();
            }
        }
    }
}
