/*
 * Checks the pallet start in online picking by calling the main form's private
 * initPositionKommissionierungStart through reflection. It runs for a WK document with picking
 * mode 1 and for a WA document with mode 0. For WK exactly one position must appear: it has the
 * picking start type, is marked as not kept and holds one reference, while WA must stay empty. The
 * device database is generated from the server database, so both document types exist locally.
 */
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Online picking with pallet start/end (picking mode 1): "VE Start" opens the pallet with a start position of the document.</summary>
    [Collection("device folder")]
    public class PalletStartTests
    {
        [Fact]
        public void PalletStartAddsThePickingStartPositionThatIsNotKept()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = ServerProcedureTests.Database(server, "SqlFiles/abaSync_abaMdeBelegerfassungCE35.sql", "SqlFiles/abaMdeBelege.sql", "SqlFiles/abaMdeGeraetDaten.sql",
                    "SqlFiles/abaEigenschaften.sql", "Tables/USysClassFields.sql");
                using (var con = new SqlConnection(cs))
                {
                    con.Open();
                    // WK has OnlineKommissionierungModus 1 and WA has 0; apart from names and
                    // display index, the rows match.
                    new SqlCommand("INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MaxAnzahlPositionen, MaxMenge, OnlineKommissionierungModus)"
                        + " VALUES ('WK', 'Kommissionierung', -1, 2, 1, -1, 0, -1, 0, 99, 100000, 1), ('WA', 'Warenausgang', -1, 2, 2, -1, 0, -1, 0, 99, 100000, 0)", con).ExecuteNonQuery();
                }
                // GenerateSqlCeDB builds DEV.sdf in the folder from the server database, which is
                // why DataBasePath below points at DEV.sdf.
                new belnetor.MDE.SqlCeTools.DbManager().GenerateSqlCeDB(folder.Path, "DEV", cs, false);
                // The resource database with the app's texts is created alongside the device
                // database.
                folder.CreateDatabase("Resources35.sdf", "Resources35.sql", "../SqlFiles/abaSync_Texte.sql");
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = Path.Combine(folder.Path, "DEV.sdf");
                konfigurator.Settings.Online = false;
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Mandant mandant = new Mandant(1, 2026, db);
                Tools tools = new Tools(db, 1);
                Belegarten belegarten = new Belegarten(db, tools, 1);

                foreach (string kennzeichen in new[] { "WK", "WA" })
                {
                    // Each type gets its own session and new document, so WK's start position
                    // cannot show up in WA's document.
                    belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, belegarten, tools);
                    session.InitSession(1, belegarten.GetBelegart(kennzeichen), "Lager1", "DEV");
                    Assert.True(session.NeuerBeleg(0, string.Empty, (MDEGeraet)FormatterServices.GetUninitializedObject(typeof(MDEGeraet))));
                    // The form receives the session, database, tools and client through the named
                    // fields.
                    frmMain form = SollbelegTests.Form("_session", session, "_dbManager", db, "_tools", tools, "_mandant", mandant);

                    // Invoked with no arguments; its effect is read only through
                    // session.aktuellerBeleg.
                    typeof(frmMain).GetMethod("initPositionKommissionierungStart", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null);

                    if (kennzeichen == "WA")
                    {
                        // a type without online picking gets no start position
                        Assert.Empty(session.aktuellerBeleg.BelPosList);
                        continue;
                    }
                    BelegPosition start = Assert.Single(session.aktuellerBeleg.BelPosList);
                    // PosType is cast to int to compare it with the constant in
                    // Enumerations.POSType.
                    Assert.Equal(Enumerations.POSType.Kommisionierungbeginn, (int)start.PosType);
                    Assert.True(start.IstPositionNichtBeibehalten);
                    Assert.Single(start.BelPosReferenzListe);
                }
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }
    }
}
