// Stand-in for Autofac.SignalR (Autofac.Integration.SignalR): hub registration and the SignalR
// dependency resolver over an Autofac container.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;

namespace Autofac.Integration.SignalR
{
    public static class RegistrationExtensions
    {
        /// <summary>
        /// Returns nothing in this stub, unlike Autofac.SignalR, which returns the registration
        /// builder so more settings can be chained.
        /// </summary>
        public static void RegisterHubs(this ContainerBuilder builder, params Assembly[] assemblies)
        {
            builder.RegisterAssemblyTypes(assemblies)
                .Where(t => typeof(IHub).IsAssignableFrom(t))
                .ExternallyOwned();
        }
    }

    public class AutofacDependencyResolver : DefaultDependencyResolver
    {
        private readonly ILifetimeScope _lifetimeScope;

        public AutofacDependencyResolver(ILifetimeScope lifetimeScope) { _lifetimeScope = lifetimeScope; }

        public override object GetService(Type serviceType)
        {
            return _lifetimeScope.ResolveOptional(serviceType) ?? base.GetService(serviceType);
        }

        public override IEnumerable<object> GetServices(Type serviceType)
        {
            if (!_lifetimeScope.IsRegistered(serviceType)) return base.GetServices(serviceType);
            return ((IEnumerable<object>)_lifetimeScope.Resolve(typeof(IEnumerable<>).MakeGenericType(serviceType))).ToList();
        }
    }
}
