/*
 * Hosts Zentrale, an implementation of the server's IZentraleService contract, with WCF on a free
 * loopback port over BasicHttpBinding. The test drives the device's ZentraleServiceClient against
 * it. Each call checks the returned value, and for ExecuteSql it also checks what reached the
 * service, so a change in the wire form on either side fails the test.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using belnetor.MDE.Device.App;
using Server = belnetor.MDE.BelegeServices;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>
    /// The device's service client against the server's own contract (006 IZentraleService,
    /// XmlSerializerFormat) hosted on loopback: requests and replies must keep their wire form.
    /// </summary>
    public class ZentraleServiceClientTests
    {
        /// <summary>
        /// Single instance mode is required when ServiceHost is given an object, and it lets the
        /// test read LastSql from the same object afterwards. Exception details go into faults, so
        /// a service-side error shows its message in the client.
        /// </summary>
        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true)]
        internal class Zentrale : Server.IZentraleService
        {
            /// <summary>
            /// Set by ExecuteSql to "alias:sql", so the test can see the arguments as received.
            /// </summary>
            public string LastSql;

            public string GetServerVersion() { return "1.2.3"; }
            public List<string> GetAliasList() { return new List<string> { "Mandant1", "Mandant2" }; }
            public int ExecuteSql(string alias, string sql) { LastSql = alias + ":" + sql; return 7; }
            public int UploadSql(string alias, string fileName, long length, byte[] fileByteStream)
            {
                // Checks that the byte array and its declared length arrive consistent, then
                // echoes the length.
                if (fileByteStream.Length != length) throw new InvalidOperationException("length");
                return (int)length;
            }
            /// <summary>
            /// Operations the test does not call throw NotSupportedException.
            /// </summary>
            public string GenerateSqlCeDB(string machineID, string alias) { throw new NotSupportedException(); }
            public string CreateSqlCeDB(string machineID, string alias, bool isOnline) { return machineID + "/" + alias + "/" + isOnline; }
            public string CreateSQLiteDB(string machineID, string alias, bool isOnline) { throw new NotSupportedException(); }
            public byte[] ExecuteSp(string alias, string storageProcedure, params SqlParameter[] parameters) { throw new NotSupportedException(); }
            public byte[] GetDataTable(string alias, string query, string table) { throw new NotSupportedException(); }
            public byte[] GetDataSet(string alias, string query, string table) { throw new NotSupportedException(); }
        }

        [Fact]
        public void DeviceCallsReachTheServerContract()
        {
            // Port 0 lets the system pick a free port. The listener is stopped so that the service
            // host can bind that port.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string url = "http://127.0.0.1:" + port + "/Belnetor/MDE/ZentraleService";
            Zentrale zentrale = new Zentrale();
            // The host serves this one instance, so its LastSql is the one checked below.
            ServiceHost host = new ServiceHost(zentrale);
            host.AddServiceEndpoint(typeof(Server.IZentraleService), new BasicHttpBinding(), url);
            host.Open();
            try
            {
                ZentraleServiceClient client = new ZentraleServiceClient(new BasicHttpBinding(), new EndpointAddress(url));

                Assert.Equal("1.2.3", client.GetServerVersion());
                Assert.Equal(new[] { "Mandant1", "Mandant2" }, client.GetAliasList());
                Assert.Equal(7, client.ExecuteSql("Mandant1", "UPDATE abaMdeTan SET Tan = 1"));
                Assert.Equal("Mandant1:UPDATE abaMdeTan SET Tan = 1", zentrale.LastSql);
                // The service joins machine, alias and flag, with true formatted as "True".
                Assert.Equal("MDE-1/Mandant2/True", client.CreateSqlCeDB("MDE-1", "Mandant2", true));
                Assert.Equal(3, client.UploadSql("Mandant1", "MDE-1.sql", 3, new byte[] { 1, 2, 3 }));
            }
            finally
            {
                // Closed in finally so the port is released even when an assertion fails.
                host.Close();
            }
        }
    }
}
