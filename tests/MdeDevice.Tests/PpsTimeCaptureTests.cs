/*
 * Tests time capture and production-order reads on the device. The first test copies only the
 * abaMdeRueckMeldungen table definition from the server into the device database and saves a begin
 * through PPSZeitErfassung. It checks that the begin is found open only for its employee, ends it,
 * and counts the lines written to the DML file. The second test seeds an order, an article and two
 * bill-of-materials levels on the server. It reads the order header through
 * Beleg.GetFertigungsauftrag and walks the resource levels through DirektProduktion.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>PPS on the device: time capture offline (the rebuilt device database holds abaMdeRueckMeldungen with its column defaults, so a begin saved there is
    /// found open and closed by its end; both go to the DML file), and production documents read on the server.</summary>
    [Collection("device folder")]
    public class PpsTimeCaptureTests
    {
        [Fact]
        public void ABeginAndEndRecordedOfflineGoToTheRebuiltDeviceDatabaseAndTheDmlFile()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                // The server needs only these scripts, because the first test takes nothing from
                // it but the create statement of abaMdeRueckMeldungen.
                string cs = ServerProcedureTests.Database(server, "SqlFiles/abaSync_abaMdeBelegerfassungCE35.sql", "SqlFiles/abaMdeGeraetDaten.sql", "SqlFiles/abaMdeRueckMeldungen.sql");

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                using (var con = new SqlConnection(cs))
                using (var cmd = new SqlCommand("EXEC abaMDEsp_getScriptCreateTables", con))
                {
                    con.Open();
                    // Of all create statements the procedure returns, only the one for
                    // abaMdeRueckMeldungen runs on the device database.
                    using (SqlDataReader r = cmd.ExecuteReader())
                        while (r.Read())
                            if (Convert.ToString(r[0]).StartsWith("CREATE TABLE [abaMdeRueckMeldungen]"))
                                db.ExecuteNonQueryCE(Convert.ToString(r[0]), false);
                }

                Mandant mandant = new Mandant(1, 2026, db);
                belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, null, null);
                // Beleg and Belegart are created without constructors; the time capture only needs
                // the session to hold a current document with a document type.
                session.aktuellerBeleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                session.aktuellerBeleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                PPSZeitErfassung pps = new PPSZeitErfassung(mandant, "Lager1", db, session);
                // the begin as the time capture form saves it: the columns it leaves out (Status, AenderungsNummer, RowGuid) take the defaults the rebuilt table carries
                Structurs.RueckMeldung begin = new Structurs.RueckMeldung { ReferenzBelID = 4711, ReferenzBelPosID = 1, MdeErfasserStart = "Lager1", Typ = (short)Typ_MDeRueckmeldungen.Zeit,
                    Mitarbeiter = "M1", DatumZeitStart = new DateTime(2026, 12, 14, 8, 30, 0), Arbeitsplatznummer = "AP1" };
                // PositionSave returns 1 for the one row it writes.
                Assert.Equal(1, pps.PositionSave(begin));

                // An open begin is looked up by document, position and employee: M1 gets the saved
                // start, while M2 has none and gets default(DateTime).
                Assert.Equal(new DateTime(2026, 12, 14, 8, 30, 0), pps.GetPositionDatumZeitStart(4711, 1, "M1"));
                Assert.Equal(new DateTime(), pps.GetPositionDatumZeitStart(4711, 1, "M2"));
                // PositionEnde closes M1's begin at 9:45. Afterwards the lookup returns
                // default(DateTime) again, so an ended record no longer counts as open.
                Assert.Equal(1, pps.PositionEnde(4711, 1, true, false, "M1", 5, 4, new DateTime(2026, 12, 14, 9, 45, 0)));
                Assert.Equal(new DateTime(), pps.GetPositionDatumZeitStart(4711, 1, "M1"));
                // Two lines, one for the begin and one for the end, in the file named after the
                // machine id under DML and the server database name inside the folder.
                Assert.Equal(2, File.ReadAllLines(Path.Combine(folder.Path, "DML", konfigurator.ServerDatabase, konfigurator.MachineID + ".dat")).Length);
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void TheOrderHeaderAndTheBillOfMaterialsLevelsAreReadFromTheServer()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = ServerProcedureTests.Database(server, "Tables/KHKArtikel.sql", "Tables/KHKArtikelMengeneinheiten.sql", "Tables/KHKArtikelStueckliste.sql", "Tables/KHKPpsFaBelege.sql", "SqlFiles/abaMdeGetRessourcenliste.sql");
                using (var con = new SqlConnection(cs))
                {
                    con.Open();
                    // Order 4711 for T120 has target 10 and actual 2.5. The bill of materials has
                    // T120 needing 4 of A100, and A100 needing 0.25 of B200, which gives two
                    // levels below the product.
                    new SqlCommand("INSERT INTO KHKPpsFaBelege (Mandant, BelID, Matchcode, Artikelnummer, Sollmenge, Istmenge, PlatzID) VALUES (1, 4711, 'Tisch 120', 'T120', 10, 2.5, 1)"
                        + " INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'A100', 'Schraube M8', 'Stk')"
                        + " INSERT INTO KHKArtikelStueckliste (Mandant, Stueckliste, Element, AuspraegungID, Menge, Sortierung) VALUES (1, 'T120', 'A100', 0, 4, 1), (1, 'A100', 'B200', 0, 0.25, 1)", con).ExecuteNonQuery();
                }

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Mandant mandant = new Mandant(1, 2026, db);
                belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, null, null);
                // This Beleg is built with its constructor. Its Belegart is created without one
                // and only gets the code PD.
                session.aktuellerBeleg = new Beleg(session, db, mandant, null, null);
                session.aktuellerBeleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                session.aktuellerBeleg.Belegart.Kennzeichen = "PD";

                // the order number asked at the start of a production document: its header with the summed quantities
                int faBelID = 4711, auspraegungID = 0, platzID = 0;
                string matchcode = "", artikelnummer = "";
                decimal sollmenge = 0, istmenge = 0;
                Assert.Single(session.aktuellerBeleg.GetFertigungsauftrag(ref faBelID, ref matchcode, ref artikelnummer, ref auspraegungID, ref sollmenge, ref istmenge, ref platzID).Rows);
                // The expected values use decimal literals, because a boxed int 10 does not equal
                // a boxed decimal 10 in the element-wise comparison.
                Assert.Equal(new object[] { 4711, "Tisch 120", "T120", 10m, 2.5m, 1 }, new object[] { faBelID, matchcode, artikelnummer, sollmenge, istmenge, platzID });

                // direct production: the product can be resolved into its resources, which are valid one level down with their quantity per unit
                DirektProduktion direkt = new DirektProduktion(1, session, db, null);
                // After loading T120, T120 has a lower level but A100 is not yet a resource.
                direkt.InitresourceList("T120", 0);
                Assert.True(direkt.IstArtikelAufNexteEbeneExist("T120", 0));
                Assert.False(direkt.IstArtikelInRessourceExist("A100", 0));
                // Resolving replaces T120 by its components: A100 becomes a resource with 4 per
                // unit from the bill of materials, and T120 leaves the list. A100 still has a
                // level below it (B200).
                direkt.Aufloesen();
                Assert.True(direkt.IstArtikelInRessourceExist("A100", 0));
                Assert.False(direkt.IstArtikelInRessourceExist("T120", 0));
                Assert.Equal(4.0, direkt.GetSollMengePro1Dbl("A100", 0));
                Assert.True(direkt.IstArtikelAufNexteEbeneExist("A100", 0));
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

    }
}
