// Stand-in for Autofac.WebApi2 (Autofac.Integration.WebApi): controller registration and the
// Web API dependency resolver with one lifetime scope per request.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Web.Http.Controllers;
using System.Web.Http.Dependencies;

namespace Autofac.Integration.WebApi
{
    public static class RegistrationExtensions
    {
        public static void RegisterApiControllers(this ContainerBuilder builder, params Assembly[] controllerAssemblies)
        {
            builder.RegisterAssemblyTypes(controllerAssemblies)
                .Where(t => typeof(IHttpController).IsAssignableFrom(t) && t.Name.EndsWith("Controller", StringComparison.Ordinal))
                .InstancePerMatchingLifetimeScope(AutofacWebApiDependencyResolver.RequestScopeTag);
        }
    }

    public class AutofacWebApiDependencyScope : IDependencyScope
    {
        private readonly ILifetimeScope _scope;

        public AutofacWebApiDependencyScope(ILifetimeScope scope) { _scope = scope; }

        public object GetService(Type serviceType) { return _scope.ResolveOptional(serviceType); }

        public IEnumerable<object> GetServices(Type serviceType)
        {
            if (!_scope.IsRegistered(serviceType)) return Enumerable.Empty<object>();
            return (IEnumerable<object>)_scope.Resolve(typeof(IEnumerable<>).MakeGenericType(serviceType));
        }

        public void Dispose() { _scope.Dispose(); }
    }

    public class AutofacWebApiDependencyResolver : IDependencyResolver
    {
        internal const string RequestScopeTag = "AutofacWebRequest";
        private readonly ILifetimeScope _container;
        private readonly AutofacWebApiDependencyScope _root;

        public AutofacWebApiDependencyResolver(ILifetimeScope container)
        {
            _container = container;
            _root = new AutofacWebApiDependencyScope(container);
        }

        public object GetService(Type serviceType) { return _root.GetService(serviceType); }
        public IEnumerable<object> GetServices(Type serviceType) { return _root.GetServices(serviceType); }
        public IDependencyScope BeginScope() { return new AutofacWebApiDependencyScope(_container.BeginLifetimeScope(RequestScopeTag)); }
        /// <summary>
        /// Empty here, so the container stays alive; the Autofac.WebApi2 resolver disposes its root
        /// scope, and with it the container.
        /// </summary>
        public void Dispose() { }
    }
}
