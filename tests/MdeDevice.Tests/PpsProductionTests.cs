using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Production documents read on the server: the production order header at the start of a document and the resource list of direct production.</summary>
    [Collection("device folder")]
    public class PpsProductionTests
    {
        [Fact]
        public void TheOrderHeaderAndTheBillOfMaterialsLevelsAreReadFromTheServer()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string bin = Path.GetDirectoryName(typeof(PpsProductionTests).Assembly.Location);
                string cs = server.ConnectionString("MDE");
                using (var con = new SqlConnection(server.ConnectionString("master"))) { con.Open(); new SqlCommand("CREATE DATABASE MDE", con).ExecuteNonQuery(); }
                foreach (string table in new[] { "KHKArtikel", "KHKArtikelMengeneinheiten", "KHKArtikelStueckliste", "KHKPpsFaBelege" })
                    ServerProcedureTests.RunScript(cs, Path.Combine(bin, "Tables", table + ".sql"));
                ServerProcedureTests.RunScript(cs, Path.Combine(bin, "SqlFiles", "abaMdeGetRessourcenliste.sql"));
                using (var con = new SqlConnection(cs))
                {
                    con.Open();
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
                session.aktuellerBeleg = new Beleg(session, db, mandant, null, null);
                session.aktuellerBeleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                session.aktuellerBeleg.Belegart.Kennzeichen = "PD";

                // the order number asked at the start of a production document: its header with the summed quantities
                int faBelID = 4711, auspraegungID = 0, platzID = 0;
                string matchcode = "", artikelnummer = "";
                decimal sollmenge = 0, istmenge = 0;
                Assert.Single(session.aktuellerBeleg.GetFertigungsauftrag(ref faBelID, ref matchcode, ref artikelnummer, ref auspraegungID, ref sollmenge, ref istmenge, ref platzID).Rows);
                Assert.Equal(new object[] { 4711, "Tisch 120", "T120", 10m, 2.5m, 1 }, new object[] { faBelID, matchcode, artikelnummer, sollmenge, istmenge, platzID });

                // direct production: the product can be resolved into its resources, which are valid one level down with their quantity per unit
                DirektProduktion direkt = new DirektProduktion(1, session, db, null);
                direkt.InitresourceList("T120", 0);
                Assert.True(direkt.IstArtikelAufNexteEbeneExist("T120", 0));
                Assert.False(direkt.IstArtikelInRessourceExist("A100", 0));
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
