/*
 * Creates the Mandant once per test assembly run, and every test here reads it from the shared
 * TestContext. Initialization stores the context statically, bootstraps Dapper, builds a
 * DataConnection and gets the Mandant from MandantProvider. Both objects are published in the
 * context properties under fixed keys. After all tests finish, cleanup disposes the Mandant.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;
using belnetor.Shared.Data;
using belnetor.Sage100.Integration;
using Sagede.OfficeLine.Engine;





namespace belnetor.Sage100.Wawi.Belegsteuerung.Tests
{
    [TestClass]
    public sealed class TestBootstrap
    {
        /// <summary>
        /// Static so the cleanup method and the test classes can reach the properties stored during
        /// initialization.
        /// </summary>
        public static TestContext TestCtx { get; set; }

        [AssemblyInitialize]
        public static void TestInitialize(TestContext testContext)
        {
            TestCtx = testContext;

            belnetor.Shared.Data.Bootstrap.BoostrapDapper();

            var dataConnection = new DataConnection
            {
                Server = TestSettings.SqlServer,
                Database = "OLDemoReweAbfD",
                ManId = 123,
                OLDatabase = "OLDemoReweAbfD1",
                User = "sa",
                Password = "<password>",
                OLUser = "Sage",
                OLPassword = ""
            };


            var provider = new MandantProvider();
            Mandant testMandant = (Mandant)provider.GetMandant(dataConnection);

            testContext.Properties.Add("TestDataConnection", dataConnection);
            // Tests fetch the Mandant by this exact key, so renaming it here breaks every test.
            testContext.Properties.Add("TestMandant", testMandant);
        }


        [AssemblyCleanup]
        public static void TestCleanup()
        {
            Mandant testMandant = (Mandant)TestCtx.Properties["TestMandant"];
            // The null-conditional call skips Dispose when the stored Mandant is null.
            testMandant?.Dispose();
        }
    }
}
