/*
 * Drives the Beleg API directly for the Bestellung Erfassungsart. One test builds and saves a new
 * Beleg with a single article position. The other loads an existing Beleg by handle, changes one
 * position's quantity and saves it again. Both follow the same sequence: refresh the quantity,
 * calculate the position, renumber, calculate the Beleg, then save. A failed save becomes an
 * exception carrying the error summary.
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
using System.Linq;

namespace belnetor.Sage100.Wawi.Belegsteuerung.Tests
{
    [TestClass]
    public class EKBelegZubehoerTests
    {
        [TestMethod]
        public void EKBelegZubehoerTest_DEBUG()
        {
            // This is the Mandant created once in TestBootstrap and shared through the test
            // context properties.
            Mandant mandant = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];
            mandant.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");



            Erfassungsart erfassungsart = Erfassungsart.Bestellung;

            var beleg = new Beleg(mandant, erfassungsart);
            // Initialize runs before SetKonto and the Matchcode assignment, so those values are
            // applied to an already initialized Beleg.
            beleg.Initialize("EBB", DateTime.Now, (short)DateTime.Now.Year);
            beleg.SetKonto("K100000", false);
            beleg.Matchcode = "EKBelegZubehoerTest_DEBUG()";

            var position = new BelegPosition(beleg);
            position.Initialize(Positionstyp.Artikel);
            position.SetArtikel("10300000", 0);
            position.Mengenart = ArtikelMengenart.Verkaufsmengeneinheit;

            // The position is added to the Beleg before MengeBasis is set and recalculated, so the
            // refresh and calculation run while it belongs to the Beleg.
            beleg.Positionen.Add(position);
            position.MengeBasis = 5;
            position.RefreshMenge(true, 0);
            position.Calculate();
            beleg.Renumber();
            beleg.Calculate(false);
            // Save reports failure through its return value, so the result is checked and the
            // collected Errors go into the exception message.
            if (!beleg.Save(true))
            {
                throw new Exception("Fehler beim Speichern des Beleges: " + beleg.Errors.GetDescriptionSummary());
            }
        }

        [TestMethod]
        public void EKBelegLoadZubehoerTest_DEBUG()
        {
            Mandant mandant = (Mandant)TestBootstrap.TestCtx.Properties["TestMandant"];
            mandant.MainDevice.GenericConnection.ExecuteNonQuery("SET DATEFORMAT dmy;");

            Erfassungsart erfassungsart = Erfassungsart.Bestellung;

            var beleg = new Beleg(mandant, erfassungsart);
            // The handle is fixed, so this test needs that Beleg to already exist in the test
            // database.
            beleg.Load(1946);

            // Selects the first position whose VKUrsprungsHandle equals its own Handle.
            var position = beleg.Positionen.FirstOrDefault(p => p.VKUrsprungsHandle == p.Handle);
            position.MengeBasis = 3;
            position.RefreshMenge(true, 0);
            position.Calculate();
            beleg.Renumber();
            beleg.Calculate(false);
            if (!beleg.Save(true))
            {
                throw new Exception("Fehler beim Speichern des Beleges: " + beleg.Errors.GetDescriptionSummary());
            }
        }

    }
}
