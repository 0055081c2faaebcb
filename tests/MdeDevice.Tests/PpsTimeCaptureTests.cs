using System;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>PPS time capture offline: the rebuilt device database holds abaMdeRueckMeldungen with its column defaults, so a begin saved there is found open and closed by its end; both go to the DML file.</summary>
    [Collection("device folder")]
    public class PpsTimeCaptureTests
    {
        [Fact]
        public void ABeginAndEndRecordedOfflineGoToTheRebuiltDeviceDatabaseAndTheDmlFile()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string bin = Path.GetDirectoryName(typeof(PpsTimeCaptureTests).Assembly.Location);
                string cs = server.ConnectionString("MDE");
                using (var con = new SqlConnection(server.ConnectionString("master"))) { con.Open(); new SqlCommand("CREATE DATABASE MDE", con).ExecuteNonQuery(); }
                foreach (string script in new[] { "abaSync_abaMdeBelegerfassungCE35.sql", "abaMdeGeraetDaten.sql", "abaMdeRueckMeldungen.sql" })
                    ServerProcedureTests.RunScript(cs, Path.Combine(bin, "SqlFiles", script));

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                using (var con = new SqlConnection(cs))
                using (var cmd = new SqlCommand("EXEC abaMDEsp_getScriptCreateTables", con))
                {
                    con.Open();
                    using (SqlDataReader r = cmd.ExecuteReader())
                        while (r.Read())
                            if (Convert.ToString(r[0]).StartsWith("CREATE TABLE [abaMdeRueckMeldungen]"))
                                db.ExecuteNonQueryCE(Convert.ToString(r[0]), false);
                }

                Mandant mandant = new Mandant(1, 2026, db);
                belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, null, null);
                session.aktuellerBeleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                session.aktuellerBeleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                PPSZeitErfassung pps = new PPSZeitErfassung(mandant, "Lager1", db, session);
                // the begin as the time capture form saves it: the columns it leaves out (Status, AenderungsNummer, RowGuid) take the defaults the rebuilt table carries
                Structurs.RueckMeldung begin = new Structurs.RueckMeldung { ReferenzBelID = 4711, ReferenzBelPosID = 1, MdeErfasserStart = "Lager1", Typ = (short)Typ_MDeRueckmeldungen.Zeit,
                    Mitarbeiter = "M1", DatumZeitStart = new DateTime(2026, 12, 14, 8, 30, 0), Arbeitsplatznummer = "AP1" };
                Assert.Equal(1, pps.PositionSave(begin));

                Assert.Equal(new DateTime(2026, 12, 14, 8, 30, 0), pps.GetPositionDatumZeitStart(4711, 1, "M1"));
                Assert.Equal(new DateTime(), pps.GetPositionDatumZeitStart(4711, 1, "M2"));
                Assert.Equal(1, pps.PositionEnde(4711, 1, true, false, "M1", 5, 4, new DateTime(2026, 12, 14, 9, 45, 0)));
                Assert.Equal(new DateTime(), pps.GetPositionDatumZeitStart(4711, 1, "M1"));
                Assert.Equal(2, File.ReadAllLines(Path.Combine(folder.Path, "DML", konfigurator.ServerDatabase, konfigurator.MachineID + ".dat")).Length);
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }
    }
}
