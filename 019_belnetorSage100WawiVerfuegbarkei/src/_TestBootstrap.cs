/*
 * Runs once per test assembly. Before any test, it prepares Dapper, obtains the test client
 * through MandantProvider from a fixed connection description, and stores the connection and the
 * client in the shared TestContext properties. After all tests, it disposes that client. Every
 * test reads the client from TestCtx, so this setup must succeed first.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;
using belnetor.Shared.Data;
using belnetor.Sage100.Integration;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Tests
{
    [TestClass]
    public sealed class _TestBootstrap
    {
        /// <summary>
        /// Static, so tests in other classes can reach the context saved by the initializer.
        /// </summary>
        public static TestContext TestCtx { get; set; }

        [AssemblyInitialize]
        public static void TestInitialize(TestContext testContext)
        {
            TestCtx = testContext;
            // Dapper is prepared before the client is created and before any query runs.
            belnetor.Shared.Data.Bootstrap.BoostrapDapper();
            // Verbindung zur Test-Datenbank
            DataConnection testDataConnection = new DataConnection
            {
                Server = TestSettings.SqlServer,
                Database = "belnetorTest90",
                ManId = 123,
                OLDatabase = "belnetorTest90",
                User = "sa",
                Password = "<db-password>",
                OLUser = "Sage",
                OLPassword = ""
            };

            MandantProvider prov = new MandantProvider();
            Mandant testMandant = (Mandant)prov.GetMandant(testDataConnection);
            // Add to TestContext
            testContext.Properties.Add("TestDataConnection", testDataConnection);
            testContext.Properties.Add("TestMandant", testMandant);
        }

        [AssemblyCleanup]
        public static void TestCleanup()
        {
            var testMandant = (Mandant)TestCtx.Properties["TestMandant"];
            // The null-conditional call skips disposal when no client was stored.
            testMandant?.Dispose();
            testMandant = null;
        }
    }
}
