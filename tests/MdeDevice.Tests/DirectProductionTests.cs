/*
 * Exercises direct production on the device, where the first test resolves a product position into
 * its bill of materials. Positions scanned afterwards collect as its sub positions, and once the
 * resource position is cleared, new positions are lines of the document again. The second test
 * reads a target document from the server and checks that its bill of materials position arrives
 * with the component linked beneath it. Both tests run a local SQL server inside the test folder
 * next to a device database, and they close connections and clear the client pools before the
 * folder is disposed.
 */
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Direct production (document type PD): after "Auflösen" of the product, the positions scanned are its sub positions
    /// (the resource checks and "Buchen" read them there); after booking, positions are lines of the document again.</summary>
    [Collection("device folder")]
    public class DirectProductionTests
    {
        [Fact]
        public void ComponentsScannedAfterResolvingTheProductAreItsSubPositions()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                // The server gets the article, unit and bill-of-materials tables and the resource
                // list procedure; the single bill row makes A100, quantity 4, a component of T120.
                string cs = ServerProcedureTests.Database(server, "Tables/KHKArtikel.sql", "Tables/KHKArtikelMengeneinheiten.sql", "Tables/KHKArtikelStueckliste.sql", "SqlFiles/abaMdeGetRessourcenliste.sql");
                using (var con = new SqlConnection(cs))
                {
                    con.Open();
                    new SqlCommand("INSERT INTO KHKArtikelStueckliste (Mandant, Stueckliste, Element, AuspraegungID, Menge, Sortierung) VALUES (1, 'T120', 'A100', 0, 4, 1)", con).ExecuteNonQuery();
                }

                Konfigurator konfigurator = new Konfigurator();
                // The device uses a local database built from Local.sql and reaches the server on
                // loopback in the host,port form, with the port read back from the started server.
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                // a new position reads the user fields of its class from the device database
                db.ExecuteNonQueryCE("CREATE TABLE abaMdeBelegartenUserFields (Mandant SMALLINT, Kennzeichen NVARCHAR(50), Class NVARCHAR(50), Field NVARCHAR(128), Aktiv SMALLINT)", false);
                db.ExecuteNonQueryCE("CREATE TABLE USysClassFields (Class NVARCHAR(50), Field NVARCHAR(128), Description NVARCHAR(80))", false);
                Mandant mandant = new Mandant(1, 2026, db);
                belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, null, null);
                Beleg beleg = session.aktuellerBeleg = new Beleg(session, db, mandant, null, null);
                // The document type is created without running its constructor, so only
                // Kennzeichen is set; PD selects direct production.
                beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                beleg.Belegart.Kennzeichen = "PD";
                session.Direktproduktion = new DirektProduktion(1, session, db, null);
                // Loads the resource list for T120, variant 0, before the product position exists.
                session.Direktproduktion.InitresourceList("T120", 0);

                // the product, resolved as "Auflösen" does it
                BelegPosition t120 = beleg.InitBelegPosition();
                t120.Artikelnummer = "T120";
                // While T120 is the resource position, InitBelegPosition attaches new positions
                // under it instead of to the document, as the asserts below show.
                beleg.SetResourcePosition(t120);
                session.Direktproduktion.Aufloesen();
                // Right after resolving, no component quantity has been scanned, so the resources
                // are not yet done.
                Assert.False(session.Direktproduktion.IstMenge2RessourcenErledigt(t120));

                BelegPosition a100 = beleg.InitBelegPosition();
                a100.Artikelnummer = "A100";
                a100.Menge = 8;
                // A100 lands under T120: it names T120 as parent, is its only sub position, and
                // the document itself still lists only T120.
                Assert.Same(t120, a100.ParentPosition);
                Assert.Equal(new[] { a100 }, t120.BelPosSubPosListe);
                Assert.Equal(new[] { t120 }, beleg.BelPosList);
                // GetMenge2Artikel finds the 8 of A100 although it sits in a sub position, and
                // with those 8 scanned the resources count as done.
                Assert.Equal(8m, beleg.GetMenge2Artikel(0, "A100", 0, 0, "", 0, 0, 0, 0));
                Assert.True(session.Direktproduktion.IstMenge2RessourcenErledigt(t120));

                // a position dropped again is taken from the product by its index
                BelegPosition leer = beleg.InitBelegPosition();
                // Index 1 follows A100 at index 0 under T120; deleting by that index must leave
                // A100 as the only sub position.
                Assert.Equal(1, leer.Index);
                beleg.DeleteBelegPosition(leer.Index);
                Assert.Equal(new[] { a100 }, t120.BelPosSubPosListe);

                // booked: the next position is a line of the document
                beleg.SetResourcePosition(null);
                // With the resource position cleared, the new position gets index 1 after T120 at
                // index 0 and joins the document, giving two lines.
                Assert.Equal(1, beleg.InitBelegPosition().Index);
                Assert.Equal(2, beleg.BelPosList.Count);
                // Closing the device connection and clearing the SQL client pools let go of both
                // databases before the server and folder are disposed.
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void AWorkOrderPositionCarriesItsResourcesForAuflösen()
        {
            // production against a work order (OnlineProduktionModus 1) resolves a target position only when it holds sub positions
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = SollbelegTests.ServerDatabase(server);
                // A target document (IstSollBeleg -1) of type WES is stored under machine ERP,
                // session 1, id 9004.
                SollbelegTests.Exec(cs, "INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Referenznummer, ReferenzBelID, IstSollBeleg) VALUES (1, 'ERP', 1, 9004, 'WES', 'AA-9004', 504, -1)");
                // T120 sits at index 0 with StuecklistenTyp 1 and no parent; A100 sits at index 1,
                // and its MdeBelPosStID 1 points at T120's MdeBelPosID 1; quantities are 2 and 8
                // with factor 1.
                SollbelegTests.Exec(cs, "INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, StuecklistenTyp, MdeBelPosStID)"
                    + " VALUES (1, 'ERP', 1, 9004, 1, 0, 'T120', 0, 2, 2, 'Stk', 1, 1, NULL), (1, 'ERP', 1, 9004, 2, 1, 'A100', 0, 8, 8, 'Stk', 1, 0, 1)");
                DBManager db = SollbelegTests.Device(folder, server, cs);
                SollBeleg soll = SollbelegTests.NewSollBeleg(db);

                // Reading rebuilds the tree: position 0 is T120, which carries A100 with quantity
                // 8 as its single sub position, and A100 points back to T120 as parent.
                Assert.True(soll.ReadBeleg("ERP", 1, 9004));
                BelegPosition t120 = soll.GetBelegPosition(0);
                Assert.Equal("T120", t120.Artikelnummer);
                Assert.Equal(1, t120.StuecklistenTyp);
                BelegPosition a100 = Assert.Single(t120.BelPosSubPosListe);
                Assert.Equal("A100", a100.Artikelnummer);
                Assert.Equal(8m, a100.Menge);
                Assert.Same(t120, a100.ParentPosition);
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }
    }
}
