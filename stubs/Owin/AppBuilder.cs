// Stand-in for OWIN's IAppBuilder (namespace Owin) and Katana's AppBuilder: a list of middleware
// functions run in order, each handed the next one.
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Microsoft.Owin;

namespace Owin
{
    public interface IAppBuilder
    {
        IDictionary<string, object> Properties { get; }
        IAppBuilder Use(Func<IOwinContext, Func<Task>, Task> handler);
    }

    public class AppBuilder : IAppBuilder
    {
        private readonly List<Func<IOwinContext, Func<Task>, Task>> _middleware = new List<Func<IOwinContext, Func<Task>, Task>>();

        public IDictionary<string, object> Properties { get; } = new Dictionary<string, object>();

        public IAppBuilder Use(Func<IOwinContext, Func<Task>, Task> handler)
        {
            _middleware.Add(handler);
            return this;
        }

        /// <summary>
        /// The pipeline; past the last middleware the response is 404.
        /// </summary>
        public Func<IOwinContext, Task> Build()
        {
            Func<IOwinContext, Task> app = ctx => { ctx.Response.StatusCode = 404; return Task.FromResult(0); };
            for (var i = _middleware.Count - 1; i >= 0; i--)
            {
                var m = _middleware[i];
                var next = app;
                app = ctx => m(ctx, () => next(ctx));
            }
            return app;
        }
    }
}

namespace Owin
{
    public static class AppBuilderUseExtensions
    {
        /// <summary>
        /// Adds class-style middleware: T is made with the next middleware and args.
        /// </summary>
        public static IAppBuilder Use<T>(this IAppBuilder app, params object[] args) where T : OwinMiddleware
        {
            return app.Use((ctx, next) =>
            {
                var ctorArgs = new List<object> { new NextMiddleware(next) };
                ctorArgs.AddRange(args);
                return ((OwinMiddleware)Activator.CreateInstance(typeof(T), ctorArgs.ToArray())).Invoke(ctx);
            });
        }

        private class NextMiddleware : OwinMiddleware
        {
            private readonly Func<Task> _next;
            public NextMiddleware(Func<Task> next) : base(null) { _next = next; }
            public override Task Invoke(IOwinContext context) { return _next(); }
        }
    }
}
