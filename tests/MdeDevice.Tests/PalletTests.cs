/*
 * Tests pallet handling against a server database and a local device database, both created in a
 * temporary device folder. The first test seeds an article, a pallet and its position on the
 * server. It copies their table definitions and rows into the device database through
 * abaMDEsp_getScriptCreateTables and abaGetInserts, reads the pallet offline, moves it on the
 * server, reads it online, then reads a batch live. The second test merges pallet references
 * without any server. The third calls frmMain's private AutoSwitchMode by reflection on an object
 * created without its constructor.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Pallets: a scanned NVE is found offline in the device database the server builds (pallet tables synced from 082's definitions), online on the server; with pallets batches are traced.</summary>
    [Collection("device folder")]
    public class PalletTests
    {
        [Fact]
        public void AScannedNveLoadsThePalletWithItsArticleFromTheDeviceDatabase()
        {
            // The server keeps its data in the folder's data subdirectory and is started on port
            // 0; the online part later reads the real port back from server.Port.
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                // The scripts run in the order given inside one new MDE database, so a later
                // script can use tables an earlier one created.
                string cs = ServerProcedureTests.Database(server, "SqlFiles/abaSync_abaMdeBelegerfassungCE35.sql", "SqlFiles/abaMdeGeraetDaten.sql", "SqlFiles/abaSync_Paletten.sql", "Tables/KHKArtikel.sql", "Tables/KHKChargen.sql", "SqlFiles/Paletten.sql", "SqlFiles/abaMDEsp_getPalette.sql");

                using (var con = new SqlConnection(cs))
                {
                    con.Open();
                    new SqlCommand("INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit) VALUES (1, 'A100', 'Schraube M8', 'Stk', 'Stk', 'Stk', 'Stk')", con).ExecuteNonQuery();
                    // LagerplatzID 1 is the bin the offline read must report before the server row
                    // is moved to 2. FreigabeStatus 1 is expected back as
                    // FreigabeStatus.Freigegeben.
                    new SqlCommand("INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, LagerplatzID, IstInBestand, FreigabeStatus) VALUES (1, 340012340000000015, 2026, 1, 1, -1, 1)", con).ExecuteNonQuery();
                    // One position of 20 units of A100 with every conversion factor 1; the
                    // assertions expect its article as the pallet's MasterPosition.
                    new SqlCommand("INSERT INTO abaPalettenPos (Mandant, Versandeinheit, Belegjahr, StID, Artikelnummer, Menge, MengeBasis, MengeBasisNKS, MengeVKNKS, MengeEKNKS, MengeLagerNKS, MengeVPNKS, MengeVKUmrechnung, MengeEKUmrechnung, MengeVPUmrechnung, MengeLagerUmrechnung, MengeHandelseinheiten, MengeHandelseinheitUmrechnung, MengeartHandelseinheit, ReferenzBelPosStID, ReferenzStID, StuecklistenTyp, StuecklistenAndruck)"
                        + " VALUES (1, 340012340000000015, 2026, 1, 'A100', 20, 20, 0, 0, 0, 0, 0, 1, 1, 1, 1, 20, 1, 0, 0, 0, 0, 0)", con).ExecuteNonQuery();
                }

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                // With Online false, the first read must be answered from the device database; the
                // server connection settings stay unset until the online part.
                konfigurator.Settings.Online = false;
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                using (var con = new SqlConnection(cs))
                using (var cmd = new SqlCommand("EXEC abaMDEsp_getScriptCreateTables", con))
                {
                    con.Open();
                    // Only the CREATE TABLE statements for the pallet tables, KHKArtikel and
                    // KHKChargen are replayed. The prefix "[abaPaletten" has no closing bracket,
                    // so it matches both abaPaletten and abaPalettenPos.
                    using (SqlDataReader r = cmd.ExecuteReader())
                        while (r.Read())
                            if (Convert.ToString(r[0]).StartsWith("CREATE TABLE [abaPaletten") || Convert.ToString(r[0]).StartsWith("CREATE TABLE [KHKArtikel]") || Convert.ToString(r[0]).StartsWith("CREATE TABLE [KHKChargen]"))
                                db.ExecuteNonQueryCE(Convert.ToString(r[0]), false);
                    // the rows as the device database's rebuild copies them
                    foreach (string table in new[] { "KHKArtikel", "abaPaletten", "abaPalettenPos" })
                        using (var inserts = new SqlCommand("EXEC abaGetInserts @tableName, ''", con))
                        {
                            // Each row the procedure returns is run unchanged as a statement on
                            // the device database. The tables go article first, then pallet head,
                            // then its positions.
                            inserts.Parameters.AddWithValue("@tableName", table);
                            using (SqlDataReader r = inserts.ExecuteReader())
                                while (r.Read())
                                    db.ExecuteNonQueryCE(Convert.ToString(r[0]), false);
                        }
                }

                // Mandant 1 and year 2026 match the Mandant and Belegjahr of the seeded rows.
                Mandant mandant = new Mandant(1, 2026, db);
                Palette palette = new Palette(mandant, db, new Tools(db, 1), new belnetor.MDE.Device.App.Session(db, mandant, null, null));
                // The scan carries two digits more than the stored key; the read finds the row
                // only if sNVE parses to 340012340000000015.
                palette.ReadPaletteFromDB2(long.Parse(new NVEParser("00340012340000000015").sNVE), 0);

                Assert.True(palette.IsInitialize);
                Assert.Equal(Enumerations.FreigabeStatus.Freigegeben, palette.FreigabeStatus);
                Assert.Equal("A100", palette.MasterPosition.Artikel.Artikelnummer);
                Assert.Equal(1, palette.LagerPlatzID);

                // online the pallet is read live from the server (moved to bin 2 there after the device database was built)
                using (var con = new SqlConnection(cs)) { con.Open(); new SqlCommand("UPDATE abaPaletten SET LagerplatzID = 2", con).ExecuteNonQuery(); }
                // A fresh Palette is read with Online on and the server configured. The device
                // copy still holds bin 1, so LagerplatzID 2 shows the row came from the server.
                konfigurator.Settings.Online = true;
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                palette = new Palette(mandant, db, new Tools(db, 1), new belnetor.MDE.Device.App.Session(db, mandant, null, null));
                palette.ReadPaletteFromDB2(340012340000000015, 0);
                Assert.True(palette.IsInitialize);
                Assert.Equal(2, palette.LagerPlatzID);
                Assert.Equal("A100", palette.MasterPosition.Artikel.Artikelnummer);

                // with pallets the device traces batches: a batch is read live with the host's traceability fields
                using (var con = new SqlConnection(cs)) { con.Open(); new SqlCommand("INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, USER_FaBelID, abaFreigabeStatus) VALUES (1, 'A100', 0, 'CH-01', 5001, 1)", con).ExecuteNonQuery(); }
                // The batch row exists only on the server, so USER_FaBelID 5001 can only come from
                // a live read, with Online still on.
                KHKCharge charge = new KHKCharge(db, mandant);
                charge.ReadChargeFromDB("A100", 0, "CH-01");
                Assert.True(charge.IsInitialize);
                Assert.Equal(5001, charge.USER_FaBelID);
                db.CloseConnection();
                // Releases pooled server connections before the using block disposes the server.
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void AQuantityAddedToTheSamePalletOfAReferencedPositionRaisesThatPallet()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Mandant mandant = new Mandant(1, 2026, db);
                // Beleg and Belegart are created without their constructors, so only the fields
                // set here have values; BelPosList gets an empty list.
                Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                beleg.BelPosList = new List<BelegPosition>();
                BelegPosition position = new BelegPosition(beleg, db, mandant, new Tools(db, 1));
                BelegPositionReferenz referenz = new BelegPositionReferenz(db, position, mandant);
                // the position refers to position 7 of the target document
                referenz.InitBelegPosition(new Structurs.BelegPositionRefStructur { ReferenzBelPosID = 7 });

                // 2 cartons of 12 on stage 1 of the pallet, whose stage 3 is referenced, then 2 cartons more
                referenz.AddPaletteRefPos(0, 340012340000000015, 1, 3, 2, 24, 0, true);
                // The same NVE, stage 1 and referenced stage 3 are added a second time. The test
                // expects them merged into one entry: Menge 2 + 2 = 4 and MengeBasis 24 + 24 = 48.
                BelegPositionReferenzPal pal = referenz.AddPaletteRefPos(0, 340012340000000015, 1, 3, 2, 24, 0, true);

                Assert.Single(referenz.BelPosReferenzPalettenList);
                Assert.Equal(4, pal.Menge);
                Assert.Equal(48, pal.MengeBasis);
                Assert.Equal(3, pal.ReferenzStID);
                db.CloseConnection();
            }
        }

        [Fact]
        public void AnAllDigitScanTooLongForAPalletIdLeavesThePalletModeOff()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.Settings.Online = true;
                konfigurator.PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche = true;
                // No window is built. The configuration with online mode and user-defined pallet
                // search, plus a database manager on it, go into private fields by reflection.
                frmMain form = (frmMain)FormatterServices.GetUninitializedObject(typeof(frmMain));
                typeof(frmMain).GetField("_konfigurator", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, konfigurator);
                typeof(frmMain).GetField("_dbManager", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, new DBManager(konfigurator));

                // a GS1 code (01 GTIN, 17 best-before date) is all digits but too long for a pallet id
                typeof(frmMain).GetMethod("AutoSwitchMode", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { "0104012345678901172612" });

                // The 22-digit scan must not switch pallet mode on.
                Assert.False(konfigurator.Settings.PalettenMode);
            }
        }
    }
}
