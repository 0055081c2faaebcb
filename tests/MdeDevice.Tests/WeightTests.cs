/*
 * Tests the weight of a position in three ways. The package-weight form frmPositionGewicht is
 * driven through its private event handlers by reflection against a local SQL CE database, and the
 * test checks what it writes into the position's reference and how the pallet's packages are
 * numbered on save. WaageManager sends scale codes to a simulated scale whose address comes from a
 * SqlServerStandIn database. The test then checks the answer and the logged row.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using WaageSimulator;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>The weight of a position: package labels (GS1 310x) in the package-weight form, and a scale code weighed on the scale.</summary>
    [Collection("device folder")]
    public class WeightTests
    {
        [Fact]
        public void PackageLabelsAddUpToThePositionsWeightAndEachPackageIsSavedUnderItsOwnNumber()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                // The local SQL CE database is created in the device folder from Local.sql.
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Mandant mandant = new Mandant(1, 2026, db);
                BelegPosition position = ArticlePosition(db, mandant);
                BelegPositionReferenz referenz = new BelegPositionReferenz(db, position, mandant);
                // The reference starts from an empty structure. It is added to the position's
                // list, and the form's results are read from it afterwards.
                referenz.InitBelegPosition(new Structurs.BelegPositionRefStructur());
                position.BelPosReferenzListe.Add(referenz);

                // the label scanned into the quantity field comes with the form, a second one is scanned in it, then OK
                using (frmPositionGewicht form = new frmPositionGewicht(null, position.ParentBeleg.Belegart, position, new Tools(db, 1), new StringBuilder("01040000000000193103012500")))
                {
                    // The label passed to the constructor is counted straight away. In GS1, AI
                    // 3103 is the net weight in kg with three decimals, so 012500 gives 12.5.
                    Assert.Equal(12.5m, form.Gesamtgewicht);
                    // Each character is passed as if typed, and the carriage return ends the scan;
                    // 007250 gives 7.25.
                    foreach (char c in "3103007250\r")
                        Handler(form, "txtScanFeld_KeyPress", new KeyPressEventArgs(c));
                    // After OK, the total is 12.5 + 7.25 = 19.75.
                    Handler(form, "imgOK_Click", EventArgs.Empty);
                    Assert.Equal(DialogResult.OK, form.DialogResult);
                    Assert.Equal(19.75m, form.Gesamtgewicht);
                }
                // The form writes the total weight and the package count (two labels) into the
                // reference.
                Assert.Equal(19.75m, referenz.GetColliMenge());
                Assert.Equal(2, referenz.GetColliAnzahl());

                // The packages sit on the reference's first pallet. Saving it inside a transaction
                // gives each package its own number.
                BelegPositionReferenzPal pal = referenz.BelPosReferenzPalettenList[0];
                using (SqlCeTransaction t = db.LokaleVerbindung.BeginTransaction())
                    pal.Save(t);
                // The numbers follow scan order: 1 for the first label and 2 for the second.
                Assert.Equal(new[] { 1, 2 }, pal.PalettenReferenzCollisList.ConvertAll(c => c.MdeBelPosPalColliID).ToArray());
                db.CloseConnection();
            }
        }

        /// <summary>
        /// The code "12" carries no 310x weight. It must not stay in the scan buffer, or the next
        /// label would be read together with it instead of alone as 7.25.
        /// </summary>
        [Fact]
        public void AShortCodeScannedInThePackageWeightFormDoesNotSpoilTheNextLabel()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Mandant mandant = new Mandant(1, 2026, db);
                BelegPosition position = ArticlePosition(db, mandant);

                // a count typed into the scan field by mistake, then a package label
                using (frmPositionGewicht form = new frmPositionGewicht(null, position.ParentBeleg.Belegart, position, new Tools(db, 1), null))
                {
                    foreach (char c in "12\r3103007250\r")
                        Handler(form, "txtScanFeld_KeyPress", new KeyPressEventArgs(c));
                    Assert.Equal(7.25m, form.Gesamtgewicht);
                }
                db.CloseConnection();
            }
        }

        [Fact]
        public void AScaleCodeWeighsOnTheScaleAndTheWeighingIsLoggedForTheDocument()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            using (Simulator waage = Simulator.Start(0))
            {
                string bin = Path.GetDirectoryName(typeof(WeightTests).Assembly.Location);
                // Builds the MDE database, used by the connections below, from every script in
                // WaageSql.
                ServerProcedureTests.Database(server, Directory.GetFiles(Path.Combine(bin, "WaageSql"), "*.sql"));
                using (var con = new SqlConnection(server.ConnectionString("MDE")))
                {
                    con.Open();
                    // The scale row points at the simulator's port. It has three decimal places,
                    // and its Mandant 1 matches the settings set below.
                    var cmd = new SqlCommand("INSERT INTO abaWaage (WaageId, Mandant, Waage, IPAdresse, Port, Decimalstellen, Masseneinheit, MaxGewicht) VALUES (1, 1, 'Wareneingang', '127.0.0.1', @port, 3, 'kg', 150)", con);
                    cmd.Parameters.AddWithValue("@port", waage.Port);
                    cmd.ExecuteNonQuery();
                }
                waage.Gewicht = 4.321m;

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                // The Mandant picks the scale row, and the Erfasser is what the log stores as
                // Benutzer.
                konfigurator.Settings.Mandant = "1";
                konfigurator.Settings.Erfasser = "Lager1";
                DBManager db = new DBManager(konfigurator);

                // 8006, scale 001, function 001 (weigh), control 000 (no tara, no memo), log slot 000000001
                WaageManager manager = new WaageManager(db, null);
                // The arguments are the scale code, the machine id, the document id, a number and
                // the memo. The answer is the simulator's weight as text, and the log slot gives
                // ProtokolId 1.
                Assert.Equal("4.321", manager.SendCommand("8006001001000000000001", "MDE01", 261215021836619, 2, "K500 Kaffee lose"));
                Assert.Equal(1, manager.ProtokolId);
                // This code is two digits shorter than the 22-digit one above, and it yields an
                // empty answer.
                Assert.Equal(string.Empty, manager.SendCommand("80060010010000000000", "MDE01", 261215021836619, 2, ""));

                using (var con = new SqlConnection(server.ConnectionString("MDE")))
                {
                    con.Open();
                    // Expects exactly one log row for MDE01 in slot 1, holding the document id,
                    // memo, user and net weight from the call above.
                    using (SqlDataReader r = new SqlCommand("SELECT MdeBelID, Memo, Benutzer, Nettogewicht FROM abaWaageProtokoll WHERE MachineId = 'MDE01' AND Speicherplatz = 1", con).ExecuteReader())
                    {
                        Assert.True(r.Read());
                        Assert.Equal(261215021836619L, Convert.ToInt64(r["MdeBelID"]));
                        Assert.Equal("K500 Kaffee lose", (string)r["Memo"]);
                        Assert.Equal("Lager1", (string)r["Benutzer"]);
                        Assert.Equal(4.321m, Convert.ToDecimal(r["Nettogewicht"]));
                        Assert.False(r.Read());
                    }
                }
                SqlConnection.ClearAllPools();
            }
        }

        /// <summary>A position of article K500 in a goods-receipt (WG) document, as the form gets it.</summary>
        static BelegPosition ArticlePosition(DBManager db, Mandant mandant)
        {
            // GetUninitializedObject skips the constructors. Only the members set here (the
            // document type's Kennzeichen and its private _eigenschaften, plus an empty position
            // list) hold values, and all other fields stay at their defaults.
            Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
            beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
            beleg.Belegart.Kennzeichen = "WG";
            typeof(Belegart).GetField("_eigenschaften", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(beleg.Belegart, new Eigenschaften(db, 1));
            beleg.BelPosList = new List<BelegPosition>();
            BelegPosition position = new BelegPosition(beleg, db, mandant, new Tools(db, 1));
            position.Artikelnummer = "K500";
            position.Typ = Enumerations.PositionTyp.Artikel;
            return position;
        }

        /// <summary>
        /// Invokes a private handler with the form as sender; the handler must take (object,
        /// EventArgs-compatible) parameters.
        /// </summary>
        static void Handler(Form form, string name, EventArgs e)
        {
            form.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { form, e });
        }
    }
}
