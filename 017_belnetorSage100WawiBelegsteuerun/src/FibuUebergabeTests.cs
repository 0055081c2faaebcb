/*
 * Repeats the transfer of one existing Beleg. It loads a fixed handle, passes the Beleg's
 * Fibu-related handles to BelegFunctions.DeleteReweBeleg, sets a new Valutadatum and calls
 * ReweUebergabe with the current time.
 */
using Sagede.OfficeLine.Engine;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Sagede.OfficeLine.Wawi.Tools;
using System;
using belnetor.Sage100.Wawi.Belegsteuerung;
using Sagede.Core.Tools;
using Sagede.OfficeLine.Wawi.BelegBasic;
using Sagede.OfficeLine.Wawi.Basic;
using Sagede.OfficeLine.Wawi.BelegEngine;


namespace belnetor.Sage100.Wawi.Belegsteuerung.Tests
{
    [TestClass]
    public class FibuUebergabeTests
    {
        [TestMethod]
        public void FibuUebergabeTest_DEBUG()
        {
            Mandant mandant = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];
            mandant.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");


            Erfassungsart erfassungsart = Erfassungsart.AuftragEingang;

            var beleg = new Beleg(mandant, erfassungsart);
            // The handle is fixed, so this Beleg must already exist in the test database.
            beleg.Load(860);

            // The delete runs before the Valutadatum change and the new ReweUebergabe, while the
            // Beleg still holds the handles it was loaded with.
            BelegFunctions.DeleteReweBeleg(mandant, beleg.Erfassungsart, beleg.Handle, beleg.FibuHandle, beleg.VKFibuHandleWareneinsatz, beleg.VKFibuHandleWarenbestand, beleg.VKFibuHandleVerrechneteAnzahlung, beleg.VKFibuHandleVAROhneLeistungFremdwaehrung, beleg.VKFibuHandleVerrechneteAnzahlungOhneLeistung, false);

            beleg.Valutadatum = "05.08.2024".ToDateTime();

            beleg.ReweUebergabe(DateTime.Now);
        }

    }
}
