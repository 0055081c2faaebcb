/*
 * Creates one Mandant for the whole test assembly before any test runs and disposes it after all
 * tests finish. A DataConnection aimed at the SQL Server named in TestSettings goes to
 * MandantProvider, which builds the Mandant. Both objects are stored in TestContext.Properties
 * under string keys, and the test classes read them back through TestCtx.
 */
using belnetor.Sage100.Waage.Jobs;
using belnetor.Sage100.Integration;
using belnetor.Shared.Data;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Waage.Jobs.Tests {
  [TestClass]
  public sealed class TestBootstrap {
    public static TestContext TestCtx { get; set; }

    [AssemblyInitialize()]
    public static void TestInitialize(TestContext testContext) {
      // Kept in a static property so test classes, and the cleanup below, can reach the properties
      // added here.
      TestCtx = testContext;

      // belnetor.Shared.Data
      Bootstrap.BoostrapDapper();

      var testDataConnection = new DataConnection {
        Server = TestSettings.SqlServer,
        Database = "Lannelia",
        ManId = 1,
        OLDatabase = "Lannelia",

        User = "sa",
        Password = "<password>",
        OLUser = "sa",
        OLPassword = "<password>"
      };

      var mp = new MandantProvider();
      var testMand = (Mandant)mp.GetMandant(testDataConnection);

      testContext.Properties.Add("TestDataConnection", testDataConnection);
      testContext.Properties.Add("TestMandant", testMand);

    }

    [AssemblyCleanup()]
    public static void TestCleanup() {

      var testMand = (Mandant)TestCtx.Properties["TestMandant"];
      // The null-conditional call skips Dispose when the stored value is null.
      testMand?.Dispose();
    }
  }
}
