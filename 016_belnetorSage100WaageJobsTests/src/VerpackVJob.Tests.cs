/*
 * Runs the VerpackV import and upload jobs against the shared test Mandant, each given a folder
 * from TestSettings and the ".xml" argument. Neither test asserts, so success means Execute did
 * not throw.
 */
using belnetor.Sage100.Waage.Jobs;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Waage.Jobs.Tests {
  [TestClass]
  public class VerpackVJobTests {
    [TestMethod]
    public void ImportVerpackVJobTests_DEBUG() {
      var mand = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];

      // Sets day-month-year date order on the connection before the job runs; the upload test
      // repeats this step.
      mand.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");
      var job = new ImportVerpackVJob(mand, TestSettings.ImportFolder, @".xml");
      job.Execute();
    }
    [TestMethod]
    public void UploadVerpackVJobTests_DEBUG() {
      var mand = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];

      mand.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");
      var job = new UploadVerpackVJob(mand, TestSettings.UploadFolder, @".xml");
      job.Execute();
    }

  }
}
