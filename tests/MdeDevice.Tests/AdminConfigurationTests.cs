/*
 * Exercises the calls behind the admin form's connection test. A TcpListener on the configured
 * server port is what DBManager.PingSqlServer reaches, and a WCF ServiceHost running
 * ZentraleServiceClientTests.Zentrale listens at the URL the Konfigurator builds from its
 * publisher address and port. After the listener is stopped the ping must fail with a message
 * naming the address.
 */
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using belnetor.MDE.Device.App;
using Server = belnetor.MDE.BelegeServices;
using Xunit;

namespace MdeDevice.Tests
{
    [Collection("device folder")]
    public class AdminConfigurationTests
    {
        /// <summary>
        /// Lets the system pick a free port, then releases it for the service host.
        /// </summary>
        static int FreePort()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>
        /// The admin form's connection test (SQL Server reachable, service version) and its alias
        /// list, as the form calls them with the URL the settings make.
        /// </summary>
        [Fact]
        public void ConnectionTestAndAliasListReachTheService()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                // An accepting TCP port is all this ping needs to succeed in the test.
                TcpListener sqlServer = new TcpListener(IPAddress.Loopback, 0);
                sqlServer.Start();
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.Server = "127.0.0.1";
                konfigurator.ServerPort = ((IPEndPoint)sqlServer.LocalEndpoint).Port.ToString();
                konfigurator.WCFPublisherIP = "127.0.0.1";
                konfigurator.WCFPublisherPort = FreePort().ToString();
                ServiceHost host = new ServiceHost(new ZentraleServiceClientTests.Zentrale());
                // The endpoint uses WCFZentraleServiceUrl, so host and client agree on the address
                // derived from WCFPublisherIP and WCFPublisherPort.
                host.AddServiceEndpoint(typeof(Server.IZentraleService), new BasicHttpBinding(), konfigurator.WCFZentraleServiceUrl);
                host.Open();
                try
                {
                    string message;
                    Assert.True(new DBManager(konfigurator).PingSqlServer(out message));
                    // Init takes URL, credential type, client certificate thumbprint and proxy
                    // settings from the same Konfigurator, as the form passes them.
                    ZentraleServiceManager.Init(konfigurator.WCFZentraleServiceUrl, konfigurator.MdeHttpClientCredentialType, konfigurator.ClientCertThumbprint,
                        konfigurator.WCFProxy, konfigurator.WCFProxyIP, konfigurator.WCFProxyPort, konfigurator.WCFProxyUser, konfigurator.WCFProxyPasswort);
                    // The version and the alias list are whatever the Zentrale test service
                    // returns.
                    Assert.Equal("1.2.3", ZentraleServiceManager.ServerVersion(out message));
                    Assert.Equal(new[] { "Mandant1", "Mandant2" }, ZentraleServiceManager.GetSyncWcfAliaceList().ToArray());

                    // With the port closed the second ping fails and its message contains the
                    // server address.
                    sqlServer.Stop();
                    Assert.False(new DBManager(konfigurator).PingSqlServer(out message));
                    Assert.Contains("127.0.0.1", message);
                }
                finally
                {
                    host.Close();
                    // Stopped again in finally so the port is released even if an assertion fails
                    // before the first Stop.
                    sqlServer.Stop();
                }
            }
        }
    }
}
