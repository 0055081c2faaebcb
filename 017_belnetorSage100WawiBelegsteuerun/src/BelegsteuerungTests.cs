/*
 * Runs a BelegCreator end to end against the shared test Mandant. It uses a named query and the
 * AuftragEingang Erfassungsart, and the test asserts nothing beyond finishing without an
 * exception.
 */
using Sagede.OfficeLine.Engine;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Sagede.OfficeLine.Wawi.Tools;
using belnetor.Sage100.Wawi.Belegsteuerung;
using Sagede.Core.Tools;
using Sagede.OfficeLine.Wawi.BelegBasic;
using Sagede.OfficeLine.Wawi.Basic;


namespace belnetor.Sage100.Wawi.Belegsteuerung.Tests
{
    [TestClass]
    public class BelegsteuerungTests
    {

        [TestMethod]
        public void BelegCreatorTest_DEBUG()
        {
            Mandant mandant = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];
            // SET DATEFORMAT dmy makes SQL Server read date strings on this connection in
            // day-month-year order for the statements that follow.
            mandant.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");

            string queryName = "abavwBelegSteuerungCreate_Leis_SammelAuftrag";
            Erfassungsart erfassungsart = Erfassungsart.AuftragEingang;

            BelegCreator belegCreator = new BelegCreator(mandant, queryName, erfassungsart, null);
            // Prepare runs before Execute, which is the order the creator is driven in here.
            belegCreator.Prepare();
            belegCreator.Execute();

        }
    }
}
