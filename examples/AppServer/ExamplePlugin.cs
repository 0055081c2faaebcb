using System;
using System.Web.Http;
using Autofac;
using belnetor.App.Server.Extensions;
using Microsoft.AspNet.SignalR;

namespace AppServer.Example
{
    // The host runs every IBootstrapper of a *.Host.dll it finds (next to the exe, in plugins/ or
    // plugins/<name>/), then registers the plug-in's controllers and hubs itself.
    public class Bootstrapper : IBootstrapper
    {
        public void Build(ContainerBuilder builder)
        {
            builder.RegisterType<Greeter>().SingleInstance();
        }
    }

    public class Greeter
    {
        public string Greet(string name) { return "Hello " + name + " (" + DateTime.Now.ToString("HH:mm:ss") + ")"; }
    }

    // GET api/example/greet/{name}
    [RoutePrefix("api/example")]
    public class ExampleController : ApiController
    {
        private readonly Greeter _greeter;

        public ExampleController(Greeter greeter) { _greeter = greeter; }

        [Route("greet/{name}")]
        [HttpGet]
        public IHttpActionResult Greet(string name)
        {
            var text = _greeter.Greet(name);
            // Hub clients that joined the group "greetings" hear about it.
            GlobalHost.ConnectionManager.GetHubContext<ExampleHub>().Clients.Group("greetings").greeted(text);
            return Ok(text);
        }
    }

    // Reached at /client/signalr as hub "ExampleHub"; clients call Join() to get "greeted" calls.
    public class ExampleHub : Hub
    {
        public void Join() { Groups.Add(Context.ConnectionId, "greetings"); }
    }
}
