/*
 * Tests that run against the test client provided by the assembly setup. The two job tests build a
 * manager for the client and call Execute without assertions, so they fail only when the job
 * throws. The remaining tests check that a ParameterBag copy has as many keys as its source, and
 * that a BedarfsDeckerRefItem keeps its Mode through a Newtonsoft.Json serialize and deserialize
 * round trip.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;
using Sagede.OfficeLine.Shared;
using belnetor.Sage100.Integration.Extensions;
using belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker;
using Newtonsoft.Json;
using static belnetor.Sage100.Wawi.Verfuegbarkeit.Enums;
using Sagede.OfficeLine.Engine;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Entities;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Tests
{
    [TestClass]
    public class VerfuegbarkeitTests
    {
        [TestMethod]
        public void VerfuegbarkeitMengeHeuteJobTest()
        {
            // Reads the client that the assembly initializer stored in the shared context.
            var tc = _TestBootstrap.TestCtx;
            var man = (Sagede.OfficeLine.Engine.Mandant)tc.Properties["TestMandant"];
            var manager = new VerfuegbarkeitMengeHeuteManager(man);
            manager.Execute();
        }

        [TestMethod]
        public void VerfuegbarkeitLieferterminVerschiebungJobTest()
        {
            var tc = _TestBootstrap.TestCtx;
            var man = (Sagede.OfficeLine.Engine.Mandant)tc.Properties["TestMandant"];
            var manager = new VerfuegbarkeitLieferterminVerschiebungManager(man);
            manager.Execute();
        }

        /// <summary>
        /// Testet die Methode ParameterBag()
        /// </summary>
        [TestMethod]
        public void ParameterBagTest()
        {
            // Prepare: erstelle Test-Objekte
            var par = new ParameterBag();
            // Values go into the string, short and integer collections plus one object entry, so
            // the copy has several kinds to handle.
            par.StringValues["s1"] = "string1";
            par.StringValues["s2"] = "string2";
            par.ShortValues["n1"] = 1;
            par.IntegerValues["i1"] = 1;
            // ObjectValues 
            par.ObjectValues.Add("o1", new BedarfsDeckerRequest());

            // Execute
            var nPar = new ParameterBag();
            // CopyTo fills the new, empty bag from the source. The assertion then compares key
            // counts only, not the values.
            par.CopyTo(nPar);

            // Assert
            Assert.AreEqual(par.Keys.Count, nPar.Keys.Count);
        }

        /// <summary>
        /// Testet die Implementierung des Enums BedarfsDeckerModus
        /// 1. Serialisierung BedarfsdeckerRefItem - "ModeName" muss enthalten sein
        /// 2. Deserialisierung BedarfsdeckerRefItem, anschließend "Mode"-Eigenschaft prüfen auf notwendige Set-Konvertierung
        /// </summary>
        [TestMethod]
        public void BedarfsdeckerTest()
        {
            var man = (Mandant)_TestBootstrap.TestCtx.Properties["TestMandant"];
            BedarfsdeckerModus bedarfsdeckerModus = BedarfsdeckerModus.Fertigungsauftrag;

            //BedarfsdeckerRefItem erzeugen, und dann Mode setzen - wichtig für die anschließende Json-Umwandlung (ModeName-Eigenschaft)
            var item = new BedarfsDeckerRefItem { DispoStapelPosId = 123, MengeBasis = 1, Uuid = System.Guid.NewGuid().ToString() };
            // The item carries DispoStapelPosId 123 although the mode is Fertigungsauftrag. Only
            // Mode is asserted after the round trip.
            item.SetMode(man, bedarfsdeckerModus);
            string jsonStr = JsonConvert.SerializeObject(item);
            var newItem = JsonConvert.DeserializeObject<BedarfsDeckerRefItem>(jsonStr);
            // The null check comes first, so a failed deserialization fails the assertion instead
            // of throwing.
            Assert.IsTrue(newItem != null && newItem.Mode == bedarfsdeckerModus);
        }
    }
}
