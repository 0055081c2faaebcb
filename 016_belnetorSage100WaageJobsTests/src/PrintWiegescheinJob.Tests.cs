/*
 * Runs PrintWiegescheinJob once against the shared test Mandant; with no assertions, the test
 * passes if Execute does not throw.
 */
using belnetor.Sage100.Waage.Jobs;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Waage.Jobs.Tests {
  [TestClass]
  public class PrintWiegescheinJobTests {
    [TestMethod]
    public void PrintWiegescheinJobTests_DEBUG() {

      var mand = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];

      // Sets day-month-year date order on the Mandant's connection before the job runs.
      mand.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");

      var job = new PrintWiegescheinJob(mand);
      job.Execute();
    }

  }
}
