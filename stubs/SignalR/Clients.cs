// Stand-in for SignalR 2's client proxies and group manager: calls on All/Group/Client/Caller/Others
// become hub messages queued for the matching connections.
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR.Hubs;

namespace Microsoft.AspNet.SignalR.Infrastructure
{
    internal class ClientProxy : DynamicObject, IClientProxy
    {
        private readonly string _hubName;
        private readonly Func<IEnumerable<string>> _targets;

        public ClientProxy(string hubName, Func<IEnumerable<string>> targets)
        {
            _hubName = hubName;
            _targets = targets;
        }

        public Task Invoke(string method, params object[] args)
        {
            return SignalRServer.Instance.Send(_targets(), _hubName, method, args);
        }

        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            result = Invoke(binder.Name, args);
            return true;
        }

        public static T Create<T>(string hubName, Func<IEnumerable<string>> targets)
        {
            var proxy = new ClientProxy(hubName, targets);
            if (typeof(T) == typeof(object)) return (T)(object)proxy;
            return (T)new TypedClientProxy(typeof(T), proxy).GetTransparentProxy();
        }
    }

    /// <summary>
    /// Implements a client interface: each call is sent as a client method of the same name.
    /// </summary>
    internal class TypedClientProxy : RealProxy
    {
        private readonly ClientProxy _proxy;

        public TypedClientProxy(Type type, ClientProxy proxy) : base(type) { _proxy = proxy; }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var task = _proxy.Invoke(call.MethodName, call.Args);
            var returnType = ((MethodInfo)call.MethodBase).ReturnType;
            // A client interface method whose return type is not Task gets null back here, while
            // SignalR 2 refuses to build a typed client proxy for an interface with such a method.
            return new ReturnMessage(typeof(Task).IsAssignableFrom(returnType) ? task : null, null, 0, call.LogicalCallContext, call);
        }
    }

    internal class HubConnectionContext<T> : IHubCallerConnectionContext<T>
    {
        private readonly string _hubName;
        private readonly string _connectionId;

        public HubConnectionContext(string hubName, string connectionId)
        {
            _hubName = hubName;
            _connectionId = connectionId;
        }

        private T create(Func<IEnumerable<string>> targets) { return ClientProxy.Create<T>(_hubName, targets); }

        public T All { get { return create(() => SignalRServer.Instance.ConnectionsOf(_hubName)); } }
        public T Caller { get { return Client(_connectionId); } }
        public T Others { get { return AllExcept(_connectionId); } }
        public T AllExcept(params string[] excludeConnectionIds) { return create(() => SignalRServer.Instance.ConnectionsOf(_hubName).Except(excludeConnectionIds)); }
        public T Client(string connectionId) { return create(() => new[] { connectionId }); }
        public T Group(string groupName, params string[] excludeConnectionIds) { return create(() => SignalRServer.Instance.GroupMembers(_hubName, groupName).Except(excludeConnectionIds)); }
    }

    internal class GroupManager : IGroupManager
    {
        private readonly string _hubName;

        public GroupManager(string hubName) { _hubName = hubName; }

        public Task Add(string connectionId, string groupName)
        {
            SignalRServer.Instance.AddToGroup(_hubName, groupName, connectionId);
            // The task is already complete once the id is stored, while SignalR's Groups.Add sends
            // a command whose task completes only when that command is acknowledged.
            return Task.FromResult(0);
        }

        public Task Remove(string connectionId, string groupName)
        {
            SignalRServer.Instance.RemoveFromGroup(_hubName, groupName, connectionId);
            return Task.FromResult(0);
        }
    }

    internal class HubContext<T> : IHubContext, IHubContext<T> where T : class
    {
        private readonly string _hubName;

        public HubContext(string hubName) { _hubName = hubName; }

        IHubConnectionContext<dynamic> IHubContext.Clients { get { return new HubConnectionContext<object>(_hubName, null); } }
        public IHubConnectionContext<T> Clients { get { return new HubConnectionContext<T>(_hubName, null); } }
        public IGroupManager Groups { get { return new GroupManager(_hubName); } }
    }

    internal class ConnectionManager : IConnectionManager
    {
        public IHubContext GetHubContext<THub>() where THub : IHub
        {
            return new HubContext<object>(SignalRServer.HubNameOf(typeof(THub)));
        }

        public IHubContext<TClient> GetHubContext<THub, TClient>() where THub : IHub where TClient : class
        {
            return new HubContext<TClient>(SignalRServer.HubNameOf(typeof(THub)));
        }
    }
}
