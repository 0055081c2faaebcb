/*
 * Integration tests that create a sales Beleg with article positions for the test client, attach a
 * Bedarfsdecker of one mode to each article position, save the Beleg and then check that the
 * matching coverage object exists. Each of the four test methods passes one mode to a shared
 * driver. The driver opens a transaction on the client's main connection, runs the create step and
 * then the validate step, and rolls back afterwards. Failures surface as exceptions, and the
 * driver returns true whenever none occurs. The test data must contain articles suited to each
 * mode.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Sagede.OfficeLine.Wawi.Tools;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic;
using belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker;
using belnetor.Sage100.Wawi.Verfuegbarkeit.DataAccess;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Extensions;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Tests.Belege
{
    [TestClass]
    public class BelegeTests
    {
        /// <summary>
        /// Document code and customer account used for every created Beleg. The create step checks
        /// that this account was actually set on the Beleg.
        /// </summary>
        private const string BelegKz = "VVA";
        private const string Kto = "D100001";

        [TestMethod]
        public void BelegVerfuegbarkeitBedarfsdeckerDispoStapelEinkaufTest()
        {
            // The four tests differ only in the mode they pass to the driver. The driver either
            // returns true or throws, so a test fails only through an exception.
            const Enums.BedarfsdeckerModus bedarfsdeckerModus = Enums.BedarfsdeckerModus.DispoStapelEinkauf;
            var isOk = BelegVerfuegbarkeitBedarfsdeckerModusTest(bedarfsdeckerModus);
            Assert.IsTrue(isOk);
        }

        [TestMethod]
        public void BelegVerfuegbarkeitBedarfsdeckerBestellungTest()
        {
            const Enums.BedarfsdeckerModus bedarfsdeckerModus = Enums.BedarfsdeckerModus.Bestellung;
            var isOk = BelegVerfuegbarkeitBedarfsdeckerModusTest(bedarfsdeckerModus);
            Assert.IsTrue(isOk);
        }

        [TestMethod]
        public void BelegVerfuegbarkeitBedarfsdeckerFertigungsauftragTest()
        {
            const Enums.BedarfsdeckerModus bedarfsdeckerModus = Enums.BedarfsdeckerModus.Fertigungsauftrag;
            var isOk = BelegVerfuegbarkeitBedarfsdeckerModusTest(bedarfsdeckerModus);
            Assert.IsTrue(isOk);
        }

        [TestMethod]
        public void BelegVerfuegbarkeitBedarfsdeckerDispoStapelProduktionTest()
        {
            const Enums.BedarfsdeckerModus bedarfsdeckerModus = Enums.BedarfsdeckerModus.DispoStapelProduktion;
            var isOk = BelegVerfuegbarkeitBedarfsdeckerModusTest(bedarfsdeckerModus);
            Assert.IsTrue(isOk);
        }

        private bool BelegVerfuegbarkeitBedarfsdeckerModusTest(Enums.BedarfsdeckerModus bedarfsdeckerModus)
        {
            // Tracks whether a transaction is still open, so the rollback runs once: either on the
            // success path or in finally.
            bool useTransaction = false;
            Beleg beleg;
            // Client stored in the shared test context by the assembly initializer.
            var man = (Mandant)_TestBootstrap.TestCtx.Properties["TestMandant"];

            try
            {
                // Everything the test writes happens inside this transaction on the main device
                // connection. Rolling it back leaves no Beleg or coverage data behind.
                man.MainDevice.GenericConnection.BeginTransaction();
                useTransaction = true;

                // Beleg mit Positionen und Bedarfsdeckern erstellen und speichern
                bool isSaved = CreateBelegUndBedarfsdecker(man, bedarfsdeckerModus, out beleg);
                bool isValid;
                // A null Beleg or a failed save aborts with an exception instead of returning
                // false. The exception still triggers the rollback in finally.
                if (beleg != null && isSaved)
                {
                    isValid = ValidateBelegPositionBedarfsdecker(man, beleg, bedarfsdeckerModus);
                }
                else
                {
                    throw new Exception("Beleg nicht gespeichert!");
                }

                if (useTransaction)
                {
                    // Clearing the flag after the rollback keeps the finally block from rolling
                    // back a second time.
                    man.MainDevice.GenericConnection.RollbackTransaction();
                    useTransaction = false;
                }
                // Validation either returns true or throws, and an unsaved Beleg has already
                // thrown, so this is true whenever execution reaches here.
                return isSaved && isValid;
            }
            catch (Exception e)
            {
                // Writes the message to debug output and rethrows, so the test framework still
                // records the original exception.
                Debug.Print(e.Message);
                throw;
            }
            finally
            {
                if (useTransaction)
                {
                    man.MainDevice.GenericConnection.RollbackTransaction();
                }
            }
        }

        [TestMethod]
        private static bool CreateBelegUndBedarfsdecker(Mandant man, Enums.BedarfsdeckerModus bedarfsdeckerModus, out Beleg beleg)
        {
            const Erfassungsart belegErfassungsart = Erfassungsart.Verkauf;

            try
            {
                // CreateAbfBeleg initializes a sales Beleg with BelegKz and today's date, then
                // sets the account. Comparing A0Konto confirms that the account was accepted.
                beleg = TestHelper.BelegHelper.CreateAbfBeleg(man, belegErfassungsart, BelegKz, Kto);
                if (beleg == null || !string.Equals(beleg.A0Konto, Kto))
                    throw new Exception("Beleg erstellen fehlgeschlagen!");

                // Adds two article positions, then recalculates the whole Beleg before any
                // Bedarfsdecker is attached.
                AddBelegPositionen(man, beleg, bedarfsdeckerModus, 2);
                beleg.Calculate(false);

                // für jede Artikelposition ohne Request einen Bedarfsdecker erzeugen
                foreach (var pos in beleg.Positionen)
                {
                    if (pos.Positionstyp != Positionstyp.Artikel)
                        continue;
                    // Positions that already carry a Bedarfsdecker request are skipped, so none of
                    // them gets a second one.
                    if (BedarfsdeckerManager.HatBedarfsDeckerRequest(pos))
                        continue;
                    BedarfsdeckerManager.CreateBedarfsdecker(man, pos, bedarfsdeckerModus, true);
                }

                bool isSaved = false;
                // Short-circuit evaluation means Save is attempted only after Validate succeeds.
                if (beleg.Validate(true) && beleg.Save(false))
                {
                    isSaved = true;
                }
                // Errors collected on the Beleg fail the test even when the save itself reported
                // success.
                if (beleg.Errors.NumberOfErrors > 0)
                {
                    throw new ApplicationException(beleg.Errors.GetDescriptionSummary());
                }
                return isSaved;
            }
            catch (Exception e)
            {
                Debug.Print(e.Message);
                throw;
            }
        }

        private static void AddBelegPositionen(Mandant man, Beleg beleg, Enums.BedarfsdeckerModus bedarfsdeckerModus, short anzahlPos)
        {
            // Every position uses characteristic id 0.
            int auspraegungId = 0;

            try
            {
                // Articles come from the mode-specific query, which returns at most 100. An empty
                // list means the test data cannot serve this mode.
                IList<string> artikelList = TestHelper.BelegData.GetVerkaufsartikelList(man, bedarfsdeckerModus).ToList();
                if (artikelList.Count == 0)
                    throw new ApplicationException($"Es wurden keine Verkaufsartikel für BedarfsdeckerModus '{bedarfsdeckerModus}' gefunden!");

                for (int i = 0; i < anzahlPos; i++)
                {
                    var pos = new BelegPosition(beleg);
                    // With fewer articles than positions, the last article is reused. For example,
                    // one article and two positions give both positions artikelList[0].
                    if (artikelList.Count > i)
                        pos.SetArtikel(artikelList[i], auspraegungId);
                    else
                        pos.SetArtikel(artikelList[artikelList.Count - 1], auspraegungId);
                    // Quantities are 10 for the first position and 11 for the second.
                    pos.Menge = 10 + i;
                    pos.RefreshBasismenge(true, 0);
                    beleg.Positionen.Add(pos);
                    pos.RefreshArtikelpreis();
                    // ohne Artikelpreis einen manuellen Einzelpreis setzen
                    if (pos.Einzelpreis == 0)
                    {
                        // The fallback price is i times 10. The first position therefore gets 0
                        // and the second 10, and both are flagged as manual.
                        pos.Einzelpreis = i * 10;
                        pos.IstEinzelpreisManuell = true;
                    }
                    pos.Calculate();
                }
            }
            catch (Exception e)
            {
                Debug.Print(e.Message);
                throw;
            }
        }

        private static bool ValidateBelegPositionBedarfsdecker(Mandant man, Beleg beleg, Enums.BedarfsdeckerModus bedarfsdeckerModus)
        {
            try
            {
                foreach (var pos in beleg.Positionen)
                {
                    if (pos.Positionstyp != Positionstyp.Artikel)
                        continue;

                    // Both the Bedarfsdecker on the position and its stored reference record must
                    // exist. The record is looked up by position handle and the loaded delivery
                    // date.
                    var bedarfsDecker = BedarfsdeckerManager.GetBedarfsDecker(pos);
                    var refItem = BedarfsDeckerRefData.GetBedarfsDeckerRefItem(man, pos.Handle, BelegExt.LieferterminLoaded(pos, man), default(DispositionBedarfsverursacher));
                    if (bedarfsDecker == null)
                    {
                        throw new ApplicationException("Pos. " + pos.Positionsnummer + ": BedarfsDecker ist Null.");
                    }
                    if (refItem == null)
                    {
                        throw new ApplicationException("Pos. " + pos.Positionsnummer + ": BedarfsDeckerRefItem ist Null.");
                    }

                    // prüfen, ob der Bedarfsdecker zum Modus vorhanden ist
                    switch (bedarfsdeckerModus)
                    {
                        // Each mode reads the id of its own kind from the reference record and
                        // loads that object. A zero id or a missing object fails the position. The
                        // lookup runs before the zero check, so it is also called with id 0.
                        case Enums.BedarfsdeckerModus.DispoStapelEinkauf:
                            var dispoStapelPos = BedarfsDeckerDispoStapel.GetDispoStapelPosition(man, refItem.DispoStapelPosId);
                            if (refItem.DispoStapelPosId == 0 || dispoStapelPos == null)
                            {
                                throw new ApplicationException("Pos. " + pos.Positionsnummer + ": BedarfsDecker Dispostapel ist nicht vorhanden.");
                            }
                            break;
                        case Enums.BedarfsdeckerModus.DispoStapelProduktion:
                            // Production mode reads the same DispoStapelPosId field as the
                            // purchase stack mode, but resolves it through the PPS stack.
                            var ppsDispoStapelPos = BedarfsDeckerFaStapel.GetDispoStapelPosition(man, refItem.DispoStapelPosId);
                            if (refItem.DispoStapelPosId == 0 || ppsDispoStapelPos == null)
                            {
                                throw new ApplicationException("Pos. " + pos.Positionsnummer + ": BedarfsDecker PPS-Dispostapel ist nicht vorhanden.");
                            }
                            break;
                        case Enums.BedarfsdeckerModus.Fertigungsauftrag:
                            // FaBelId is resolved to the production order Beleg.
                            var faBeleg = PpsData.GetFabeleg(man, refItem.FaBelId);
                            if (refItem.FaBelId == 0 || faBeleg == null)
                            {
                                throw new ApplicationException("Pos. " + pos.Positionsnummer + ": BedarfsDecker FA ist nicht vorhanden.");
                            }
                            break;
                        case Enums.BedarfsdeckerModus.Bestellung:
                            // The purchase position id is resolved to its purchase Beleg.
                            var ekBeleg = Helpers.BelegHelper.GetEkBeleg(man, refItem.BelPosIdEinkauf);
                            if (refItem.BelPosIdEinkauf == 0 || ekBeleg == null)
                            {
                                throw new ApplicationException("Pos. " + pos.Positionsnummer + ": BedarfsDecker Bestellung ist nicht vorhanden.");
                            }
                            break;
                        default:
                            // Any other mode value fails the test.
                            throw new NotSupportedException($"Der Bedarfsdecker-Modus '{bedarfsdeckerModus}' wird nicht unterstützt.");
                    }
                }
                // Reached only after every article position has passed. Positions of other types
                // are not checked.
                return true;
            }
            catch (Exception e)
            {
                Debug.Print(e.Message);
                throw;
            }
        }
    }
}
