using System;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>PPS time capture offline: the rebuilt device database holds abaMdeRueckMeldungen, where the open begin of a worker is found.</summary>
    [Collection("device folder")]
    public class PpsTimeCaptureTests
    {
        [Fact]
        public void ABeginRecordedOfflineIsFoundOpenInTheRebuiltDeviceDatabase()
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
                // the begin record as PositionSave stores it (its CONVERT(DATETIME, ..., 101) is not run by the SQL CE stand-in)
                db.ExecuteNonQueryCE("INSERT INTO abaMdeRueckMeldungen (Mandant, MachineID, MdeRueckMeldungID, ReferenzBelID, ReferenzBelPosID, Typ, Mitarbeiternummer, IstRuesten, DatumZeitStart, Menge, MengeGut, IstEnde, Status, AenderungsNummer, RowGuid)"
                    + " VALUES (1, 'M', 1, 4711, 1, " + (int)Typ_MDeRueckmeldungen.Zeit + ", 'M1', 0, '2026-12-14 08:30:00', 0, 0, 0, 0, 0, NEWID())", false);

                Assert.Equal(new DateTime(2026, 12, 14, 8, 30, 0), pps.GetPositionDatumZeitStart(4711, 1, "M1"));
                Assert.Equal(new DateTime(), pps.GetPositionDatumZeitStart(4711, 1, "M2"));
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }
    }
}
