using System;
using System.Collections.Concurrent;
using belnetor.Shared.Data;
using Sagede.OfficeLine.Engine;
using Sagede.Shared.Tools;

namespace belnetor.Sage100.Integration
{
    /// <summary>
    /// Opens the ERP company (Mandant) of a connection (OL login, ManId) and keeps it per
    /// connection and cache name when asked to.
    /// </summary>
    public partial class MandantCache
    {
        private readonly ConcurrentDictionary<string, Mandant> _mandanten = new ConcurrentDictionary<string, Mandant>();

        private static string key(DataConnection conn, string name)
        {
            return conn.Name + "||" + name;
        }

        /// <summary>
        /// The cached Mandant of this connection and name, else a newly opened one (kept when
        /// cache is true). Failing to open it throws MandantInstantinateException.
        /// </summary>
        public IDisposable Get(DataConnection conn, string name, bool cache)
        {
            Mandant mandant;
            if (_mandanten.TryGetValue(key(conn, name), out mandant)) return mandant;
            try
            {
                var session = ApplicationEngine.CreateSession(string.IsNullOrEmpty(conn.OLDatabase) ? conn.Database : conn.OLDatabase,
                    ApplicationToken.Abf, null, new NamePasswordCredential(conn.OLUser, conn.OLPassword), SessionBehavior.None);
                mandant = session.CreateMandant(conn.ManId);
            }
            catch (Exception ex)
            {
                throw new MandantInstantinateException("Mandant " + conn.ManId + " of connection '" + conn.Name + "' could not be opened: " + ex.Message, ex);
            }
            if (cache) _mandanten[key(conn, name)] = mandant;
            return mandant;
        }

        public bool Contains(DataConnection conn, string name)
        {
            return _mandanten.ContainsKey(key(conn, name));
        }

        public void DisposeMandant(IDisposable mandant)
        {
            mandant?.Dispose();
        }

        /// <summary>
        /// Drops and closes the cached Mandant, so the next Get opens a fresh one.
        /// </summary>
        public void Reset(DataConnection conn, string name)
        {
            Mandant mandant;
            if (_mandanten.TryRemove(key(conn, name), out mandant)) mandant.Dispose();
        }
    }
}
