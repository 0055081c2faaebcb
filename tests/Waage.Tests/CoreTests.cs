/*
 * Drives the scale core the way the handheld does. Open gets a scale object for a client and scale
 * id over a short-lived SQL connection. Each test then sets the simulator's weight, calls Wiegen,
 * Tara, ReferenzAnzahl, Zaehlen or Zuwiegen, and checks the reply. Where a log row is expected,
 * the test reads abaWaageProtokoll with Dapper. The simulators and the database are shared by
 * every test class, and the assembly attribute turns off parallel runs so one test's weights and
 * tare never mix with another's.
 */
using System.Data.SqlClient;
using System.Linq;
using belnetor.Waage.Core;
using Dapper;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Waage.Tests
{
    /// <summary>belnetor.Waage.Core called the way the handheld's WaageManager calls it, against the simulator.</summary>
    public class CoreTests
    {
        /// <summary>As WaageManager.initWaage: an open SqlConnection, closed again right after GetWaage.</summary>
        internal static belnetor.Waage.Core.Waage Open(short manId, int waageId)
        {
            // Reading Client runs the fixture's one-time start, which sets ConnectionString and
            // starts the simulators before the connection below is built.
            var client = WaageFixture.Client;
            var verbindung = new SqlConnection(WaageFixture.ConnectionString);
            verbindung.Open();
            try
            {
                return WaageProviderFactory.GetWaage("Anna", verbindung, manId, waageId);
            }
            finally
            {
                verbindung.Close();
            }
        }

        [Fact]
        public void Weighing_reads_the_scale_and_logs_it_with_its_memory_slot()
        {
            var waage = Open(1, 1);
            WaageFixture.Waage1.Gewicht = 2.5m;
            // 2.5 on the scale less 0.5 tare gives the 2.0 net expected for the call whose first
            // argument is true; the same reading gives 2.5 when it is false.
            waage.Tara(0.5m);

            Assert.Equal(2.0m, waage.Wiegen(true, 4711, "Apfel", "MDE01", 100, 1).GewichtLesenReply.Nettogewicht);
            Assert.Equal(2.5m, waage.Wiegen(false, 0, "", "MDE01", 100, 1).GewichtLesenReply.Nettogewicht);
            // Clears the tare, because Waage1 keeps its state for later tests.
            waage.Tara(0);

            using (var db = new SqlConnection(WaageFixture.ConnectionString))
            {
                // Single() needs exactly one log row for slot 4711; the second weighing passed
                // slot 0, so it does not match.
                var row = db.Query("SELECT WaageId, Nettogewicht, Taragewicht, Memo, Benutzer, MdeBelID FROM abaWaageProtokoll WHERE MachineId = 'MDE01' AND Speicherplatz = 4711").Single();
                Assert.Equal(1, (int)row.WaageId);
                Assert.Equal(2.0m, (decimal)row.Nettogewicht);
                Assert.Equal(0.5m, (decimal)row.Taragewicht);
                Assert.Equal("Apfel", (string)row.Memo);
                Assert.Equal("Anna", (string)row.Benutzer);
                Assert.Equal(100L, (long)row.MdeBelID);
            }
        }

        [Fact]
        public void Counting_uses_the_reference_kept_under_its_name()
        {
            var waage = Open(1, 1);
            WaageFixture.Waage1.Gewicht = 2.0m;
            // Four pieces weighing 2.0, kept under the name 4711100, give 0.5 per piece.
            Assert.Equal(MessageType.OK, waage.ReferenzAnzahl(4, "4711100", false).MessageType);

            WaageFixture.Waage1.Gewicht = 6.0m;
            var reply = waage.Zaehlen("4711100", false, "", "MDE01", 100, 2);
            // 6.0 / 0.5 = 12 pieces.
            Assert.Equal(12, reply.GewichtLesenReply.Anzahl);
            Assert.Equal(0.5m, reply.GewichtLesenReply.ReferenzGewicht);

            Assert.Equal(MessageType.Error, waage.Zaehlen("unbekannt", false, "", "MDE01", 100, 2).MessageType);
        }

        [Fact]
        public void Adding_weight_answers_what_was_put_on_since_the_last_weighing()
        {
            var waage = Open(1, 2);
            WaageFixture.Waage2.Gewicht = 6.0m;
            waage.Wiegen(false, 0, "", "MDE01", 100, 3);
            WaageFixture.Waage2.Gewicht = 7.5m;
            Assert.Equal(1.5m, waage.Zuwiegen(false, 0, "", "", 0, 0).GewichtLesenReply.Nettogewicht);
        }

        [Fact]
        public void A_scale_that_does_not_answer_gives_an_error_and_no_log()
        {
            // Scale 3 is stored for client 2, so client 1 gets null for it.
            Assert.Null(Open(1, 3));

            // For client 2 the row exists, but its port was only reserved by FreePort and then
            // released, so nothing answers.
            var reply = Open(2, 3).Wiegen(false, 0, "", "MDE02", 0, 0);
            Assert.Equal(MessageType.Error, reply.MessageType);
            Assert.False(string.IsNullOrEmpty(reply.Message));
            Assert.Null(reply.GewichtLesenReply);
            using (var db = new SqlConnection(WaageFixture.ConnectionString))
                Assert.Equal(0, db.ExecuteScalar<int>("SELECT COUNT(*) FROM abaWaageProtokoll WHERE MachineId = 'MDE02'"));
        }
    }
}
