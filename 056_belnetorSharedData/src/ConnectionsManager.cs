/*
 * Process-wide registry of database connections, created lazily on first use of Instance. The
 * constructor loads the JSON store once. Each change is made under one lock and then rewrites the
 * whole file. The matching event is raised after the lock is released. Lookups read the concurrent
 * dictionary without the lock.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.IO;
using Newtonsoft.Json;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// Holds the named connections and the global connection of the process. They are kept in
    /// connections.json in the application folder, so they survive a restart.
    /// </summary>
    public class ConnectionsManager
    {
        /// <summary>
        /// Lazy's default mode is thread-safe, so the constructor and its file read run once, even
        /// under concurrent first access.
        /// </summary>
        private static readonly Lazy<ConnectionsManager> lazy = new Lazy<ConnectionsManager>(() => new ConnectionsManager());

        public static ConnectionsManager Instance { get { return lazy.Value; } }

        /// <summary>
        /// The constructor reads this path only once, so a new value takes effect only if it is set
        /// before Instance is first used.
        /// </summary>
        public static string StoreFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "connections.json");

        private readonly object _lock = new object();

        public ConcurrentDictionary<string, DataConnection> DataConnections { get; private set; }

        public DataConnection GlobalConnection { get; private set; }

        public event EventHandler<DataConnectionEventArgs> GlobalConnectionAttached;
        public event EventHandler<DataConnectionEventArgs> ConnectionAttached;
        public event EventHandler<DataConnectionEventArgs> ConnectionDetached;

        private ConnectionsManager()
        {
            // Names are case-insensitive: "Main" and "main" are the same key.
            DataConnections = new ConcurrentDictionary<string, DataConnection>(StringComparer.OrdinalIgnoreCase);
            // Without a store file the manager starts with no connections and a null
            // GlobalConnection.
            if (!File.Exists(StoreFile)) return;
            var store = JsonConvert.DeserializeObject<Store>(File.ReadAllText(StoreFile));
            GlobalConnection = store.GlobalConnection;
            // When the file repeats a name, the later entry wins. A missing list adds nothing.
            foreach (var c in store.Connections ?? new List<DataConnection>())
                DataConnections[c.Name] = c;
        }

        /// <summary>
        /// Adds the connection under its name; one of the same name is replaced (detached first).
        /// </summary>
        public void AddConnection(DataConnection connection)
        {
            if (string.IsNullOrWhiteSpace(connection.Name))
                throw new ArgumentException("The connection has no name.");
            DataConnection old;
            lock (_lock)
            {
                // Reading the old entry and replacing it under the lock keeps the detached event
                // paired with what was actually overwritten.
                DataConnections.TryGetValue(connection.Name, out old);
                DataConnections[connection.Name] = connection;
                save();
            }
            // Handlers run outside the lock, with the detach of the replaced entry before the
            // attach of the new one.
            if (old != null) ConnectionDetached?.Invoke(this, new DataConnectionEventArgs(old));
            ConnectionAttached?.Invoke(this, new DataConnectionEventArgs(connection));
        }

        public void DeleteConnection(string name)
        {
            DataConnection old;
            lock (_lock)
            {
                // An unknown name throws before anything is saved or raised.
                if (!DataConnections.TryRemove(name, out old))
                    throw new KeyNotFoundException("Connection '" + name + "' not found.");
                save();
            }
            ConnectionDetached?.Invoke(this, new DataConnectionEventArgs(old));
        }

        public void AttachGlobalConnection(DataConnection connection)
        {
            lock (_lock)
            {
                GlobalConnection = connection;
                save();
            }
            GlobalConnectionAttached?.Invoke(this, new DataConnectionEventArgs(connection));
        }

        public DataConnection GetDataConnection(string name)
        {
            DataConnection connection;
            // The explicit null check turns a null name into the same KeyNotFoundException as an
            // unknown one.
            if (name == null || !DataConnections.TryGetValue(name, out connection))
                throw new KeyNotFoundException("Connection '" + name + "' not found.");
            return connection;
        }

        public IDbConnection GetDbConnection(string name)
        {
            // Each call returns a new, closed connection that the caller must open and dispose.
            return GetDataConnection(name).GetDbConnection();
        }

        private void save()
        {
            // Snapshot of the current values; the file is fully overwritten, not appended.
            var store = new Store { GlobalConnection = GlobalConnection, Connections = new List<DataConnection>(DataConnections.Values) };
            File.WriteAllText(StoreFile, JsonConvert.SerializeObject(store, Formatting.Indented));
        }

        private class Store
        {
            public DataConnection GlobalConnection { get; set; }
            public List<DataConnection> Connections { get; set; }
        }
    }
}
