/*
 * Checks the batch DCM handlers as the host calls them through Mandant.ExecuteDCM. The static
 * constructor registers DcmHandler for ChargeMainContainer.DcmListLoad and a DcmProxyHandler under
 * each of the two proxy list names. Each test seeds batch CH1 of A100, two packing orders and
 * their statistics, loads the batch with ChargeMainContainer.Load and passes it in a
 * DcmContextChargeMainContainerProxy. The tests cover copying batch data into a
 * ChargeMainDataContainer and back, error reporting with and without an Errors entry, and refusing
 * list names that are not handled.
 */
using System.Collections.Generic;
using belnetor.Sage100.Wawi.RENROZO.Chargen;
using belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DCM;
using belnetor.Sage100.Wawi.Waage.RENROZO.DCM;
using belnetor.Sage100.Wawi.Waage.RENROZO.Helper;
using belnetor.Sage100.Wawi.Waage.RENROZO.RealTimeData.DataContainers.Charge;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Shared.Customizing;
using Xunit;

namespace Sage100.Tests
{
    /// <summary>
    /// 020: the host raises the batch hooks (Mandant.ExecuteDCM) and the registered handlers answer.
    /// </summary>
    [Collection("SQL Server stand-in")]
    public class WaageDcmTests
    {
        readonly SqlServerFixture fx;

        /// <summary>
        /// A static constructor runs once per process, while xUnit creates a new instance for each
        /// test, so the handlers are not registered again for every test.
        /// </summary>
        static WaageDcmTests()
        {
            DcmDefinitionManager.Register(ChargeMainContainer.DcmListLoad, new DcmHandler());
            DcmDefinitionManager.Register("belnetorChargeMainContainerProxyChargeToContainer", new DcmProxyHandler());
            DcmDefinitionManager.Register("belnetorChargeMainContainerProxyContainerToCharge", new DcmProxyHandler());
        }

        public WaageDcmTests(SqlServerFixture fx)
        {
            this.fx = fx;
        }

        string CreateBatchDatabase()
        {
            var db = fx.CreateDatabase();
            // Order 1 belongs to CH1 and order 2 to CH2; the statistics rows map by AuftragID,
            // giving order 1 a count of 120 and order 2 a count of 80.
            fx.Run(db, @"INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Langtext, Verfallsdatum) VALUES (1, 'A100', 0, 'CH1', 'Los 1', '2027-01-31');
INSERT INTO abaVerpackVAuftraege (Mandant, Artikelnummer, AuspraegungID, Charge, Nennfuellmenge, Tara) VALUES (1, 'A100', 0, 'CH1', 500, 12);
INSERT INTO abaVerpackVAuftraege (Mandant, Artikelnummer, AuspraegungID, Charge, Nennfuellmenge, Tara) VALUES (1, 'A100', 0, 'CH2', 250, 10);
INSERT INTO abaVerpackVStatistik (Mandant, AuftragID, Anzahl, Mittelwert, AnzahlTU1) VALUES (1, 1, 120, 503.5, 2);
INSERT INTO abaVerpackVStatistik (Mandant, AuftragID, Anzahl, Mittelwert, AnzahlTU1) VALUES (1, 2, 80, 251, 0);");
            return db;
        }

        [Fact]
        public void LoadedBatchCarriesItsOrdersAndStatisticsIntoTheScreenAndBack()
        {
            using (var man = fx.OpenMandant(CreateBatchDatabase()))
            {
                var errors = new ApplicationStateInfo();
                // Load reports problems into the ApplicationStateInfo it is given; the test
                // expects none.
                var charge = ChargeMainContainer.Load(man, "A100", 0, "CH1", errors);
                Assert.Equal(0, errors.Count);

                var container = new ChargeMainDataContainer();
                var toContainer = new DcmContextChargeMainContainerProxy { ChargeMainContainer = charge, DataContainer = container };
                // The copy returns true and brings over only CH1's order (500) and its statistic
                // (120), plus the Langtext.
                Assert.True(man.ExecuteDCM("belnetorChargeMainContainerProxyChargeToContainer", toContainer));
                var order = Assert.Single(container.VerpackungVAuftraege);
                Assert.Equal(500m, order.Nennfuellmenge);
                var stat = Assert.Single(container.VerpackungVStatistik);
                Assert.Equal(120, stat.Anzahl);
                Assert.Equal("Los 1", container.Langtext);

                // The edit is made on the container and reaches the batch only through the
                // opposite list name.
                container.Langtext = "Los 1 geprueft";
                var toCharge = new DcmContextChargeMainContainerProxy { ChargeMainContainer = charge, DataContainer = container };
                Assert.True(man.ExecuteDCM("belnetorChargeMainContainerProxyContainerToCharge", toCharge));
                Assert.Equal("Los 1 geprueft", charge.Langtext);
            }
        }

        [Fact]
        public void HandlerErrorBecomesError25020WhenTheCallerPassesErrorsElseItIsThrown()
        {
            using (var man = fx.OpenMandant(CreateBatchDatabase()))
            {
                var charge = ChargeMainContainer.Load(man, "A100", 0, "CH1", new ApplicationStateInfo());
                // a data container of another kind: the copy fails
                var withErrors = new DcmContextChargeMainContainerProxy { ChargeMainContainer = charge, DataContainer = new object() };
                var errors = new ApplicationStateInfo();
                // An ApplicationStateInfo under the "Errors" key makes the handler return false
                // and record error 25020 instead of throwing.
                withErrors.ParameterBag.ObjectValues["Errors"] = errors;
                Assert.False(man.ExecuteDCM("belnetorChargeMainContainerProxyChargeToContainer", withErrors));
                Assert.Equal(25020, errors[0].Number);

                var withoutErrors = new DcmContextChargeMainContainerProxy { ChargeMainContainer = charge, DataContainer = new object() };
                // Without that key, the same failure escapes from ExecuteDCM as an exception.
                Assert.ThrowsAny<System.Exception>(() => man.ExecuteDCM("belnetorChargeMainContainerProxyChargeToContainer", withoutErrors));
            }
        }

        [Fact]
        public void OtherListsAreNotHandled()
        {
            // Only Listname is set, and no Mandant is needed: both handlers check the name first
            // and return false.
            var context = new DcmContextChargeMainContainerProxy { Listname = "belnetorSomethingElse" };
            Assert.False(new DcmProxyHandler().Entry(context));
            Assert.False(new DcmHandler().Entry(context));
        }
    }
}
