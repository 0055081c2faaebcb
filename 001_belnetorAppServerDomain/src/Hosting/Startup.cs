/*
 * Starts the self-hosted OWIN server and assembles its pipeline: error logging, CORS, OAuth token
 * issuing and JWT bearer authentication, a fallback to index.html for client-side routes, two
 * static file roots, and Web API and SignalR resolved through the Autofac container that
 * Bootstrapper builds. Start is the entry point, and WebApp.Start calls Configuration.
 * Configuration must finish building the container before Web API and SignalR are wired to it.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using System.Net.Http.Formatting;
using System.Web.Http;
using System.Web.Http.ExceptionHandling;
using belnetor.App.Server.Domain.ExceptionHandling;
using belnetor.App.Server.Domain.Reflection;
using belnetor.App.Server.Extensions;
using belnetor.Auth;
using belnetor.Shared.Data;
using Autofac;
using Autofac.Integration.SignalR;
using Autofac.Integration.WebApi;
using Microsoft.AspNet.SignalR;
using Microsoft.Owin;
using Microsoft.Owin.Cors;
using Microsoft.Owin.FileSystems;
using Microsoft.Owin.Hosting;
using Microsoft.Owin.Security.Jwt;
using Microsoft.Owin.Security.OAuth;
using Microsoft.Owin.StaticFiles;
using Newtonsoft.Json.Serialization;
using Owin;

namespace belnetor.App.Server.Domain.Hosting
{
    public class Startup
    {
        private static readonly NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Raised through handlers from every ICriticalFailureReporter. Subscribers must attach
        /// before Configuration runs, because the delegate's value at that moment is what gets
        /// added to each reporter.
        /// </summary>
        public static event Action<Exception> FatalFailure;

        public static IDisposable Start()
        {
            try
            {
                // The resolver is initialized before WebApp.Start, and WebApp.Start is what loads
                // the plugin assemblies through Bootstrapper.
                var paths = AssemblyResolver.GetOlPaths();
                paths.AddRange(AssemblyResolver.GetPluginsPaths());

                AssemblyResolver.Initialize(paths);

                // A missing or non-numeric port setting throws here and ends in the catch, so
                // Start returns null.
                var port = int.Parse(ConfigurationManager.AppSettings["port"]);

                var serverUrl = "http://+:" + port.ToString();
                var handle = WebApp.Start<Startup>(serverUrl);

                var addr = new List<IPAddress>(Dns.GetHostAddresses(Dns.GetHostName()));
                addr.ForEach(adr => logger.Info("Available IP: {0}", adr.ToString()));

                
                return handle;
            }
            catch (Exception ex)
            {
                logger.Error(ex);
                // Callers receive null instead of a handle when startup fails.
                return null;
            }
        }

        public void Configuration(IAppBuilder app)
        {
            Bootstrap.BoostrapDapper();
                 
            // Registered first so it wraps every later middleware.
            app.Use<GlobalExceptionMiddleware>();
            app.UseCors(CorsOptions.AllowAll);
            ConfigureOAuth(app);
            ConfigureOAuthTokenConsumption(app);

            Bootstrapper bootObj = new Bootstrapper();
            var container = bootObj.Build();

            var reporters = container.Resolve<IEnumerable<ICriticalFailureReporter>>();
            foreach (var reporter in reporters)
                reporter.CriticalException += FatalFailure;
            
            // Runs the rest of the pipeline first, then retries as /index.html any 404 whose path
            // has no file extension and lies outside /signalr/ and /api/. For example, /orders/5
            // returns the client app page, while /app.js or /api/x keep their 404.
            app.Use(async (context, next) =>
            {
                await next();

             
                if (context.Response.StatusCode == 404 &&
                    !Path.HasExtension(context.Request.Path.Value) &&
                    !context.Request.Path.Value.Contains("/signalr/") &&
                    !context.Request.Path.Value.Contains("/api/"))
                {
                    context.Request.Path = new PathString("/index.html");
                    await next();
                }
            });

            // Both file servers share the root request path, so a file missing under client is
            // then looked for under client/kunde.
            app.UseFileServer(ConfigStaticFileServer());
            app.UseFileServer(ConfigStaticFileServerKunde());

            // Autofac middleware comes before Web API and SignalR so that per-request lifetime
            // scopes exist when controllers and hubs are resolved.
            app.UseAutofacMiddleware(container);
            app.UseWebApi(ConfigWebApi(container));
            app.MapSignalR("/client/signalr", ConfigSignalR(container));
        }
       
        private HttpConfiguration ConfigWebApi(IContainer container)
        {
            var config = new HttpConfiguration();
            // Attribute routes are mapped before the conventional api/{controller}/{id} route,
            // which still serves controllers without Route attributes.
            config.MapHttpAttributeRoutes();

            config.Routes.MapHttpRoute(
                name: "DefaultApi",
                routeTemplate: "api/{controller}/{id}",
                defaults: new { id = RouteParameter.Optional }
            );

            // Only the JSON formatter remains, so Web API responses are JSON with camelCase
            // property names.
            config.Formatters.Clear();
            config.Formatters.Add(new JsonMediaTypeFormatter());
            config.Formatters.JsonFormatter.SerializerSettings.ContractResolver = new CamelCasePropertyNamesContractResolver();
            config.Formatters.JsonFormatter.UseDataContractJsonSerializer = false;

            config.DependencyResolver = new AutofacWebApiDependencyResolver(container);
            config.Services.Replace(typeof(IExceptionHandler), new AppServerExceptionHandler());
            config.EnsureInitialized();

            return config;
        }

        private HubConfiguration ConfigSignalR(IContainer container)
        {
            var hubConfiguration = new HubConfiguration() {EnableDetailedErrors = true, EnableJSONP = true,EnableJavaScriptProxies = false,Resolver = new AutofacDependencyResolver(container)};
            // GlobalHost also gets the container's resolver, so code outside the hub pipeline
            // resolves from the same container.
            GlobalHost.DependencyResolver = new AutofacDependencyResolver(container) ;
            return hubConfiguration;
        }

        private FileServerOptions ConfigStaticFileServer()
        {
            var staticOption = new FileServerOptions()
            {
                EnableDefaultFiles = true,
                RequestPath = new PathString(""),
                FileSystem = new PhysicalFileSystem("client"),
                EnableDirectoryBrowsing = false
            };

            staticOption.DefaultFilesOptions.DefaultFileNames.Add("index.html");

            return staticOption;
        }
        
        private FileServerOptions ConfigStaticFileServerKunde()
        {
            var staticOption = new FileServerOptions()
            {
                EnableDefaultFiles = true,
                RequestPath = new PathString(""),
                FileSystem = new PhysicalFileSystem("client/kunde"),
                EnableDirectoryBrowsing = false
            };

            staticOption.DefaultFilesOptions.DefaultFileNames.Add("index.html");

            return staticOption;
        }

        public void ConfigureOAuth(IAppBuilder app)
        {
            // POST /token issues access tokens that expire after one hour, serialized as JWTs by
            // CustomJwtFormat and accepted over plain HTTP.
            var OAuthServerOptions = new OAuthAuthorizationServerOptions()
            {
                AllowInsecureHttp = true,
                TokenEndpointPath = new PathString("/token"),
                AccessTokenExpireTimeSpan = TimeSpan.FromHours(1),
                Provider = new OAuthServerProvider(),
                AccessTokenFormat = new CustomJwtFormat()
            };

            //Middleware for bearer token generation
            app.UseOAuthAuthorizationServer(OAuthServerOptions);

            //Middleware for bearer Authentication
            app.UseOAuthBearerAuthentication(new OAuthBearerAuthenticationOptions() );
        }

        private void ConfigureOAuthTokenConsumption(IAppBuilder app)
        {
            // Incoming JWT bearer tokens are validated with the settings carried by
            // CustomJwtBearerAuthOptions.
            app.UseJwtBearerAuthentication(new CustomJwtBearerAuthOptions());
        }
    }
}
