// Stand-in for SignalR 2's hub API (Microsoft.AspNet.SignalR, Microsoft.AspNet.SignalR.Hubs): hubs,
// typed and dynamic client proxies, groups, hub contexts and the dependency resolver.
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR.Hubs;
using Microsoft.AspNet.SignalR.Infrastructure;

namespace Microsoft.AspNet.SignalR.Hubs
{
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class HubNameAttribute : Attribute
    {
        public HubNameAttribute(string hubName) { HubName = hubName; }
        public string HubName { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    public sealed class HubMethodNameAttribute : Attribute
    {
        public HubMethodNameAttribute(string methodName) { MethodName = methodName; }
        public string MethodName { get; private set; }
    }

    public interface IClientProxy
    {
        Task Invoke(string method, params object[] args);
    }

    public interface IHubConnectionContext<T>
    {
        T All { get; }
        T AllExcept(params string[] excludeConnectionIds);
        T Client(string connectionId);
        T Group(string groupName, params string[] excludeConnectionIds);
    }

    public interface IHubCallerConnectionContext<T> : IHubConnectionContext<T>
    {
        T Caller { get; }
        T Others { get; }
    }

    public interface IHub : IDisposable
    {
        HubCallerContext Context { get; set; }
        IHubCallerConnectionContext<dynamic> Clients { get; set; }
        IGroupManager Groups { get; set; }
        Task OnConnected();
        Task OnReconnected();
        Task OnDisconnected(bool stopCalled);
    }

    public class HubCallerContext
    {
        public HubCallerContext(string connectionId) { ConnectionId = connectionId; }
        public string ConnectionId { get; private set; }
    }
}

namespace Microsoft.AspNet.SignalR
{
    public interface IGroupManager
    {
        Task Add(string connectionId, string groupName);
        Task Remove(string connectionId, string groupName);
    }

    public abstract class Hub : IHub
    {
        internal string HubName { get; set; }

        public HubCallerContext Context { get; set; }
        public IHubCallerConnectionContext<dynamic> Clients { get; set; }
        public IGroupManager Groups { get; set; }

        public virtual Task OnConnected() { return Task.FromResult(0); }
        public virtual Task OnReconnected() { return Task.FromResult(0); }
        public virtual Task OnDisconnected(bool stopCalled) { return Task.FromResult(0); }

        public void Dispose() { Dispose(true); }
        protected virtual void Dispose(bool disposing) { }
    }

    public abstract class Hub<T> : Hub where T : class
    {
        public new IHubCallerConnectionContext<T> Clients
        {
            // Built from HubName and Context alone, so a Clients value set on the base Hub has no
            // effect on this typed view, unlike SignalR, whose Hub<T>.Clients wraps the base Hub's
            // Clients.
            get { return new HubConnectionContext<T>(HubName, Context?.ConnectionId); }
        }
    }

    public interface IHubContext
    {
        IHubConnectionContext<dynamic> Clients { get; }
        IGroupManager Groups { get; }
    }

    public interface IHubContext<T>
    {
        IHubConnectionContext<T> Clients { get; }
        IGroupManager Groups { get; }
    }

    public interface IDependencyResolver : IDisposable
    {
        object GetService(Type serviceType);
        IEnumerable<object> GetServices(Type serviceType);
        void Register(Type serviceType, Func<object> activator);
    }

    /// <summary>
    /// Starts with no registrations, so GetService gives null for every type until Register is
    /// called, unlike SignalR's DefaultDependencyResolver, which registers its own default services
    /// when it is constructed.
    /// </summary>
    public class DefaultDependencyResolver : IDependencyResolver
    {
        private readonly Dictionary<Type, Func<object>> _activators = new Dictionary<Type, Func<object>>();

        public virtual object GetService(Type serviceType)
        {
            Func<object> activator;
            lock (_activators)
                return _activators.TryGetValue(serviceType, out activator) ? activator() : null;
        }

        public virtual IEnumerable<object> GetServices(Type serviceType)
        {
            var service = GetService(serviceType);
            return service == null ? new object[0] : new[] { service };
        }

        public void Register(Type serviceType, Func<object> activator)
        {
            lock (_activators) _activators[serviceType] = activator;
        }

        public void Dispose() { Dispose(true); }
        protected virtual void Dispose(bool disposing) { }
    }

    public class HubConfiguration
    {
        public bool EnableDetailedErrors { get; set; }
        public bool EnableJSONP { get; set; }
        public bool EnableJavaScriptProxies { get; set; } = true;
        public IDependencyResolver Resolver { get; set; } = GlobalHost.DependencyResolver;
    }

    public interface IConnectionManager
    {
        IHubContext GetHubContext<THub>() where THub : IHub;
        IHubContext<TClient> GetHubContext<THub, TClient>() where THub : IHub where TClient : class;
    }

    public static class GlobalHost
    {
        public static IDependencyResolver DependencyResolver { get; set; } = new DefaultDependencyResolver();
        /// <summary>
        /// This fixed instance ignores DependencyResolver, unlike SignalR, where
        /// GlobalHost.ConnectionManager is resolved from GlobalHost.DependencyResolver on each get.
        /// </summary>
        public static IConnectionManager ConnectionManager { get; } = new ConnectionManager();
    }
}
