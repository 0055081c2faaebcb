// Stand-in for the SignalR 2 server runtime (PersistentConnection/HubDispatcher, MapSignalR): speaks
// the protocol of Microsoft.AspNet.SignalR.Client 2.x over the longPolling transport (negotiate,
// connect, start, poll, send, abort, ping); other transports are refused so clients fall back to it.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using Microsoft.AspNet.SignalR.Infrastructure;
using Microsoft.Owin;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;

namespace Microsoft.AspNet.SignalR.Infrastructure
{
    internal class SignalRServer
    {
        public static readonly SignalRServer Instance = new SignalRServer();

        private static readonly TimeSpan PollTimeout = TimeSpan.FromSeconds(110);
        private static readonly TimeSpan DisconnectTimeout = TimeSpan.FromSeconds(30);

        private class Connection
        {
            public string Id;
            public List<string> Hubs;
            public readonly Queue<string> Messages = new Queue<string>();
            public TaskCompletionSource<bool> Waiter;
            public long Cursor;
            public bool Polling;
            public DateTime LastSeen = DateTime.UtcNow;
        }

        private readonly ConcurrentDictionary<string, Connection> _connections = new ConcurrentDictionary<string, Connection>();
        private readonly ConcurrentDictionary<string, ConcurrentDictionary<string, byte>> _groups = new ConcurrentDictionary<string, ConcurrentDictionary<string, byte>>(StringComparer.OrdinalIgnoreCase);
        private readonly JsonSerializer _serializer = JsonSerializer.Create(new JsonSerializerSettings { MaxDepth = 20, ContractResolver = new NoDelegatesContractResolver() });
        private Dictionary<string, Type> _hubTypes;
        private HubConfiguration _configuration = new HubConfiguration();
        private readonly Timer _sweeper;

        private SignalRServer()
        {
            _sweeper = new Timer(_ => sweep(), null, 5000, 5000);
        }

        /// <summary>
        /// Delegate-typed members (e.g. LogEventInfo.MessageFormatter) cannot cross the wire and
        /// are left out of client-method arguments.
        /// </summary>
        private class NoDelegatesContractResolver : DefaultContractResolver
        {
            protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization memberSerialization)
            {
                var property = base.CreateProperty(member, memberSerialization);
                if (typeof(Delegate).IsAssignableFrom(property.PropertyType)) property.ShouldSerialize = _ => false;
                return property;
            }
        }

        public void Configure(HubConfiguration configuration)
        {
            _configuration = configuration;
            _hubTypes = null;
        }

        public static string HubNameOf(Type hubType)
        {
            var attr = hubType.GetCustomAttribute<HubNameAttribute>();
            return attr != null ? attr.HubName : hubType.Name;
        }

        private Type findHub(string name)
        {
            if (_hubTypes == null)
            {
                var types = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
                foreach (var asm in AppDomain.CurrentDomain.GetAssemblies())
                {
                    Type[] all;
                    try { all = asm.GetTypes(); }
                    catch (ReflectionTypeLoadException e) { all = e.Types.Where(t => t != null).ToArray(); }
                    foreach (var t in all.Where(t => typeof(IHub).IsAssignableFrom(t) && !t.IsAbstract && t.IsPublic))
                        types[HubNameOf(t)] = t;
                }
                _hubTypes = types;
            }
            Type type;
            return name != null && _hubTypes.TryGetValue(name, out type) ? type : null;
        }

        public IEnumerable<string> ConnectionsOf(string hubName)
        {
            return _connections.Values.Where(c => c.Hubs.Contains(hubName, StringComparer.OrdinalIgnoreCase)).Select(c => c.Id).ToList();
        }

        public IEnumerable<string> GroupMembers(string hubName, string groupName)
        {
            ConcurrentDictionary<string, byte> members;
            return _groups.TryGetValue(hubName + "." + groupName, out members) ? members.Keys.ToList() : new List<string>();
        }

        public void AddToGroup(string hubName, string groupName, string connectionId)
        {
            _groups.GetOrAdd(hubName + "." + groupName, _ => new ConcurrentDictionary<string, byte>())[connectionId] = 0;
        }

        public void RemoveFromGroup(string hubName, string groupName, string connectionId)
        {
            ConcurrentDictionary<string, byte> members;
            byte b;
            if (_groups.TryGetValue(hubName + "." + groupName, out members)) members.TryRemove(connectionId, out b);
        }

        public Task Send(IEnumerable<string> connectionIds, string hubName, string method, object[] args)
        {
            var tcs = new TaskCompletionSource<object>();
            try
            {
                var message = JObject.FromObject(new { H = hubName, M = method, A = args ?? new object[0] }, _serializer).ToString(Formatting.None);
                foreach (var id in connectionIds)
                {
                    Connection c;
                    if (!_connections.TryGetValue(id, out c)) continue;
                    lock (c)
                    {
                        c.Messages.Enqueue(message);
                        c.Waiter?.TrySetResult(true);
                    }
                }
                tcs.SetResult(null);
            }
            catch (Exception e)
            {
                tcs.SetException(e);
            }
            return tcs.Task;
        }

        public async Task Process(IOwinContext ctx, string basePath, string action)
        {
            var query = ctx.Request.Query;
            var token = query.Get("connectionToken");
            var transport = query.Get("transport");
            string result;
            Connection connection = null;
            if (token != null) _connections.TryGetValue(token, out connection);

            if (action == "negotiate")
            {
                var id = Guid.NewGuid().ToString("D");
                // The token is the bare connection id, and KeepAliveTimeout is null, which turns
                // off the client's keep-alive checks; SignalR sends a protected token and, with
                // its defaults, a numeric keep-alive timeout.
                result = new JObject
                {
                    ["Url"] = basePath, ["ConnectionToken"] = id, ["ConnectionId"] = id, ["KeepAliveTimeout"] = null,
                    ["DisconnectTimeout"] = DisconnectTimeout.TotalSeconds, ["ConnectionTimeout"] = PollTimeout.TotalSeconds,
                    ["TryWebSockets"] = false, ["ProtocolVersion"] = query.Get("clientProtocol") ?? "1.5",
                    ["TransportConnectTimeout"] = 5.0, ["LongPollDelay"] = 0.0
                }.ToString(Formatting.None);
            }
            else if (action == "ping")
            {
                result = "{\"Response\":\"pong\"}";
            }
            else if (token == null || transport != "longPolling")
            {
                ctx.Response.StatusCode = 400;
                await ctx.Response.WriteAsync(token == null ? "The connection token is missing." : "Unsupported transport.");
                return;
            }
            else if (action == "connect")
            {
                connection = new Connection { Id = token, Hubs = hubsOf(query.Get("connectionData")) };
                _connections[token] = connection;
                foreach (var hub in connection.Hubs) await lifecycle(hub, token, h => h.OnConnected());
                result = "{\"C\":\"0\",\"S\":1,\"M\":[]}";
            }
            else if (connection == null)
            {
                result = "{\"C\":\"0\",\"D\":1,\"M\":[]}";
            }
            else if (action == "start")
            {
                result = "{\"Response\":\"started\"}";
            }
            else if (action == "poll" || action == "reconnect")
            {
                // A reconnect is served as a plain poll and calls no hub's OnReconnected, whereas
                // SignalR calls OnReconnected when a client reconnects.
                result = await poll(connection);
            }
            else if (action == "send")
            {
                var form = await ctx.Request.ReadFormAsync();
                result = (await invoke(connection.Id, JObject.Parse(form.Get("data")))).ToString(Formatting.None);
            }
            else if (action == "abort")
            {
                await disconnect(connection, true);
                result = "";
            }
            else
            {
                ctx.Response.StatusCode = 400;
                return;
            }

            var callback = query.Get("callback");
            if (_configuration.EnableJSONP && !string.IsNullOrEmpty(callback))
            {
                ctx.Response.ContentType = "application/javascript; charset=UTF-8";
                result = callback + "(" + result + ");";
            }
            else
            {
                ctx.Response.ContentType = "application/json; charset=UTF-8";
            }
            ctx.Response.StatusCode = 200;
            ctx.Response.Headers.Set("Cache-Control", "no-cache");
            await ctx.Response.WriteAsync(result);
        }

        private List<string> hubsOf(string connectionData)
        {
            var hubs = new List<string>();
            if (string.IsNullOrEmpty(connectionData)) return hubs;
            foreach (var item in JArray.Parse(connectionData))
            {
                var type = findHub((string)(item["Name"] ?? item["name"]));
                if (type != null) hubs.Add(HubNameOf(type));
            }
            return hubs;
        }

        private async Task<string> poll(Connection c)
        {
            Task waiter;
            lock (c)
            {
                c.Polling = true;
                c.Waiter = new TaskCompletionSource<bool>();
                if (c.Messages.Count > 0) c.Waiter.TrySetResult(true);
                waiter = c.Waiter.Task;
            }
            await Task.WhenAny(waiter, Task.Delay(PollTimeout));
            lock (c)
            {
                var messages = c.Messages.ToList();
                c.Messages.Clear();
                c.Cursor += messages.Count;
                c.Polling = false;
                c.LastSeen = DateTime.UtcNow;
                return "{\"C\":\"" + c.Cursor + "\",\"M\":[" + string.Join(",", messages) + "]}";
            }
        }

        private Hub createHub(Type hubType, string connectionId)
        {
            var resolver = _configuration.Resolver ?? GlobalHost.DependencyResolver;
            var hub = (Hub)(resolver.GetService(hubType) ?? Activator.CreateInstance(hubType));
            hub.HubName = HubNameOf(hubType);
            hub.Context = new HubCallerContext(connectionId);
            hub.Clients = new HubConnectionContext<object>(hub.HubName, connectionId);
            hub.Groups = new GroupManager(hub.HubName);
            return hub;
        }

        private async Task lifecycle(string hubName, string connectionId, Func<Hub, Task> call)
        {
            try
            {
                using (var hub = createHub(findHub(hubName), connectionId))
                    await call(hub);
            }
            catch (Exception)
            {
                // A failing OnConnected/OnDisconnected does not stop the connection.
            }
        }

        private async Task<JObject> invoke(string connectionId, JObject invocation)
        {
            var hubName = (string)invocation["H"];
            var methodName = (string)invocation["M"];
            var args = invocation["A"] as JArray ?? new JArray();
            // The invocation's round-trip state (S) is neither read nor sent back, and the dynamic
            // Caller has no settable members, unlike SignalR, whose Caller carries that state
            // between client and hub method.
            var response = new JObject { ["I"] = invocation["I"] };
            try
            {
                var hubType = findHub(hubName);
                if (hubType == null) throw new InvalidOperationException("'" + hubName + "' Hub could not be resolved.");
                var method = hubType.GetMethods(BindingFlags.Public | BindingFlags.Instance).FirstOrDefault(m =>
                    !m.IsSpecialName && isHubMethod(m) && m.GetParameters().Length == args.Count &&
                    string.Equals(m.GetCustomAttribute<HubMethodNameAttribute>()?.MethodName ?? m.Name, methodName, StringComparison.OrdinalIgnoreCase));
                if (method == null) throw new InvalidOperationException("'" + methodName + "' method could not be resolved.");
                var parameters = method.GetParameters().Select((p, i) => args[i].ToObject(p.ParameterType, _serializer)).ToArray();
                using (var hub = createHub(hubType, connectionId))
                {
                    object value;
                    try { value = method.Invoke(hub, parameters); }
                    catch (TargetInvocationException e) { throw e.InnerException; }
                    var task = value as Task;
                    if (task != null)
                    {
                        await task;
                        value = method.ReturnType.IsGenericType ? method.ReturnType.GetProperty("Result").GetValue(task) : null;
                    }
                    if (method.ReturnType != typeof(void) && method.ReturnType != typeof(Task))
                        response["R"] = value == null ? JValue.CreateNull() : JToken.FromObject(value, _serializer);
                }
            }
            catch (Exception e)
            {
                response["E"] = _configuration.EnableDetailedErrors ? e.Message : "There was an error invoking Hub method '" + hubName + "." + methodName + "'.";
            }
            return response;
        }

        private static bool isHubMethod(MethodInfo m)
        {
            var declaring = m.GetBaseDefinition().DeclaringType;
            return declaring != typeof(object) && declaring != typeof(Hub) && !(declaring.IsGenericType && declaring.GetGenericTypeDefinition() == typeof(Hub<>));
        }

        private async Task disconnect(Connection c, bool stopCalled)
        {
            Connection removed;
            if (!_connections.TryRemove(c.Id, out removed)) return;
            lock (c) c.Waiter?.TrySetResult(true);
            foreach (var hub in c.Hubs) await lifecycle(hub, c.Id, h => h.OnDisconnected(stopCalled));
            foreach (var members in _groups.Values)
            {
                byte b;
                members.TryRemove(c.Id, out b);
            }
        }

        private void sweep()
        {
            var now = DateTime.UtcNow;
            foreach (var c in _connections.Values.ToList())
                if (!c.Polling && now - c.LastSeen > DisconnectTimeout)
                    disconnect(c, false).Wait();
        }
    }
}

namespace Owin
{
    public static class OwinExtensions
    {
        public static IAppBuilder MapSignalR(this IAppBuilder app, string path, HubConfiguration configuration)
        {
            SignalRServer.Instance.Configure(configuration);
            var basePath = new PathString(path);
            return app.Use(async (ctx, next) =>
            {
                PathString rest;
                if (!ctx.Request.Path.StartsWithSegments(basePath, out rest))
                {
                    await next();
                    return;
                }
                await SignalRServer.Instance.Process(ctx, basePath.Value, (rest.Value ?? "").Trim('/'));
            });
        }
    }
}
