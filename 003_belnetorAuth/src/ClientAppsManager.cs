using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Text;
using System.Security.Cryptography;
using Microsoft.Owin.Security.DataHandler.Encoder;
using NLog;

namespace belnetor.Auth
{
    public class ClientAppsManager
    {
        /// <summary>
        /// Cache of client apps keyed by Id, filled once from the repository; lookups read only
        /// this dictionary and never touch the repository.
        /// </summary>
        private ConcurrentDictionary<string, ClientAppItem> _clientAppsList = null;

        private static NLog.Logger logger = NLog.LogManager.GetLogger("ClientAppsStore");

        /// <summary>
        /// Lazy&lt;T&gt; defaults to thread-safe initialization, so the private constructor and its
        /// repository load run once, on the first access to Instance.
        /// </summary>
        private static readonly Lazy<ClientAppsManager> lazy = new Lazy<ClientAppsManager>(() => new ClientAppsManager());

        public static ClientAppsManager Instance { get { return lazy.Value; } }

        private ClientAppsManager()
        {
            logger.Info("Initializing...");

            _clientAppsList = new ConcurrentDictionary<string, ClientAppItem>();

            var clientApps = ClientAppsRepository.GetAll();
            foreach (var ca in clientApps)
            {
                // TryAdd skips a duplicate Id, so the first app loaded with that Id is the one
                // kept.
                _clientAppsList.TryAdd(ca.Id, ca);

                logger.Info("ClientApp Id: {0}, Name {1} initialized", ca.Id, ca.Name);
            }
        }

        public ClientAppItem AddClientApp(string name)
        {
            // Format "N" gives 32 hex digits without hyphens.
            var id = Guid.NewGuid().ToString("N");

            var newApp = new ClientAppItem { Id = id, Secret = getNewSecret(), Name = name };

            _clientAppsList.TryAdd(id, newApp);

            ClientAppsRepository.Add(newApp);

            logger.Info("ClientApp Id: {0}, Name {1} added", newApp.Id, newApp.Name);

            return newApp;
        }

        public ClientAppItem FindClientApp(string clientId)
        {
            ClientAppItem client = null;

            // ConcurrentDictionary throws on a null key, so a null clientId raises
            // ArgumentNullException instead of returning null.
            if (_clientAppsList.TryGetValue(clientId, out client))
                return client;

            return null;
        }

        public void DeleteClientApp(string clientId)
        {
            ClientAppItem client = null;

            // A missing Id is ignored here; the repository delete and the log line still run.
            _clientAppsList.TryRemove(clientId, out client);

            ClientAppsRepository.Delete(clientId);

            logger.Info("ClientApp Id: {0} deleted", clientId);
        }

        public ClientAppItem UpdateSecret(string clientId)
        {
            var app = FindClientApp(clientId);

            if (app != null)
            {
                // Changes the cached instance in place, so every holder of this object sees the
                // new secret at once.
                app.Secret = getNewSecret();

                ClientAppsRepository.Update(app);

                logger.Info("ClientApp Id: {0}, Name {1} secret updated", app.Id, app.Name);
            }

            return app;
        }

        private string getNewSecret()
        {
            // 32 random bytes, Base64Url-encoded with padding stripped, give a 43-character
            // secret.
            var key = new byte[32];

            var rngCsp = RandomNumberGenerator.Create();

            rngCsp.GetBytes(key);

            return TextEncodings.Base64Url.Encode(key);
        }
    }
}
