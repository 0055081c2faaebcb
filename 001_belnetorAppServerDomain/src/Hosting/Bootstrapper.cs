/*
 * Builds the application's Autofac container from the host assembly plus every loadable *.Host.dll
 * found beside it or under plugins. Assemblies are loaded first. Each IBootstrapper type found in
 * them then registers its own services, and finally the hubs and API controllers of the surviving
 * assemblies are registered. The built container is stored in GlobalConfig, so code outside
 * dependency injection, such as the SignalR log target, can resolve from it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using belnetor.App.Server.Domain.Configuration;
using belnetor.App.Server.Domain.Logging;
using belnetor.App.Server.Extensions;
using Autofac;
using Autofac.Builder;
using Autofac.Integration.SignalR;
using Autofac.Integration.WebApi;
using NLog;

namespace belnetor.App.Server.Domain.Hosting
{
    internal class Bootstrapper
    {
        private static readonly NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();

        public IContainer Build()
        {
            // Create container builder
            var builder = new ContainerBuilder();
            
            var assemblies = getAvailableAssemblies();

            // A single shared holder lets the logging hub record connected clients and the log
            // target read them.
            builder.RegisterType<SignalRHubContextHolder>().SingleInstance();

            //Bootstrap Types
            assemblies = bootAssemblies(builder, assemblies);

            //Register Hubs and Controlers from available assemblies
            assemblies.Insert(0, Assembly.GetExecutingAssembly());
            // The executing assembly is added only after booting, so it is never passed through
            // bootAssemblies but its hubs and controllers are still registered.
            assemblies.ForEach(assembly =>
            {
                builder.RegisterHubs(assembly);
                builder.RegisterApiControllers(assembly);
            });

            //Create main Container and Set it globally
            GlobalConfig.SetDependancyContainer(builder.Build(ContainerBuildOptions.None));
            return GlobalConfig.DependancyContainer;
        }

        private List<Assembly> bootAssemblies(ContainerBuilder builder, List<Assembly> assemblies)
        {
            // Walks backwards so that RemoveAt on the current index never shifts an entry still to
            // be visited.
            var length = assemblies.Count - 1;
            while (length >= 0)
            {
                var assembly = assemblies[length];

                logger.Info($"Booting assembly {assembly}");
                var boot = typeof(IBootstrapper);
                IEnumerable<Type> enumerable = null;
                
                try
                {
                    // GetTypes throws when a type in the assembly cannot be loaded. The whole
                    // assembly is then dropped, so none of its hubs or controllers get registered.
                    enumerable = assembly.GetTypes()
                        .Where(t => boot.IsAssignableFrom(t));
                }
                catch (Exception e)
                {
                    logger.Error(e);
                    logger.Warn("Boostrapping Host " + assembly.FullName + " FAILED!");
                    assemblies.RemoveAt(length);
                    length--;
                    continue;
                }

                foreach (var item in enumerable)
                {
                    try
                    {
                        // A failing bootstrapper type is only logged; the assembly stays in the
                        // list and its remaining types still run.
                        var instance = Activator.CreateInstance(item) as IBootstrapper;
                        instance.Build(builder);
                        logger.Info("Boostrap " + item + " OK!");
                    }
                    catch (Exception e)
                    {
                        logger.Error(e);
                        logger.Warn("Boostrapping Type " + item + " FAILED!");
                    }
                }

                length--;
            }

            return assemblies;
        }

        /// <summary>
        /// Searches three places for *.Host.dll files: the host directory, the plugins folder, and
        /// each immediate subfolder of plugins. For example, plugins/a/x.Host.dll is found but
        /// plugins/a/b/y.Host.dll is not.
        /// </summary>
        List<string> GetAvailableAssemblies()
        {
            var availableAssemblies = new List<string>();
            var hostPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            availableAssemblies.AddRange(Directory.GetFiles(hostPath, "*.Host.dll"));

            hostPath = Path.Combine(hostPath, "plugins");
            if (Directory.Exists(hostPath))
            {
                availableAssemblies.AddRange(Directory.GetFiles(hostPath, "*.Host.dll"));
                var dirs = Directory.GetDirectories(hostPath);
                foreach (var dir in dirs)
                {
                    availableAssemblies.AddRange(Directory.GetFiles(dir, "*.Host.dll"));
                }
            }

            return availableAssemblies;
        }

        private List<Assembly> getAvailableAssemblies()
        {
            var assemblies = new List<Assembly>();

            var availableAssemblies = GetAvailableAssemblies();
            foreach (var item in availableAssemblies)
            {
                try
                {
                    // Files that fail to load are logged and skipped rather than stopping startup.
                    assemblies.Add(Assembly.LoadFrom(item));
                }
                catch (Exception e)
                {
                    logger.Error(e);
                    logger.Warn("Assembly: " + item + " will be ignored.");
                }
            }

            return assemblies;
        }
    }
}
