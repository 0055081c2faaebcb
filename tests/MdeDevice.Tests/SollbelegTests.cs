/*
 * Tests starting a goods-receipt document from a target document offline and online, choosing a
 * recipient, and a pallet check in batch material consumption. ServerDatabase seeds the server,
 * and Device builds the device database from it and opens it offline. NewSollBeleg puts a Mandant,
 * Tools, Belegarten and a Session for type WES together into a SollBeleg. Form and Call run a
 * private frmMain method on an object without a window. Answers stores message replies before the
 * call so no box waits for input, and Call clears them in its finally block even when the method
 * throws.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Starting a document with a target document (offline from the rebuilt device database, live on the server) and a recipient.</summary>
    [Collection("device folder")]
    public class SollbelegTests
    {
        /// <summary>
        /// Each call opens and closes its own connection.
        /// </summary>
        internal static void Exec(string cs, string sql)
        {
            using (var con = new SqlConnection(cs))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        internal static object Scalar(string cs, string sql)
        {
            using (var con = new SqlConnection(cs))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }

        /// <summary>The MDE database from 053's scripts with a goods receipt type against target documents, two target documents, an own document and a supplier.</summary>
        internal static string ServerDatabase(Server server)
        {
            string cs = ServerProcedureTests.Database(server, "SqlFiles/abaSync_abaMdeBelegerfassungCE35.sql", "SqlFiles/abaMdeBelege.sql", "SqlFiles/abaMdeGeraetDaten.sql",
                "SqlFiles/abaEigenschaften.sql", "SqlFiles/abaSync_Sollbelege.sql", "SqlFiles/abaMDEsp_GetSollBeleg.sql", "SqlFiles/abaMDEsp_entschperrenSollBelege.sql",
                "Tables/USysClassFields.sql", "Tables/KHKKontokorrent.sql", "Tables/KHKAdressen.sql");
            // Supplier 70001 is an account of type K, and it is not locked.
            Exec(cs, "INSERT INTO KHKKontokorrent (Mandant, Kto, KtoArt, Matchcode, IstGesperrt) VALUES (1, '70001', 'K', 'Farbwerk Nord', 0)");
            // The document type WES is a target-document type, IstSollBeleg -1.
            Exec(cs, "INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ScanModus, SollbelegSperrModus)"
                + " VALUES ('WES', 'Wareneingang Soll', -1, 1, 3, 1, 0, -1, -1, 1, -1, 0, 99, 100000, 3, 1)");
            // Two target documents from ERP (IstSollBeleg -1) and one own document 7 from DEV (0);
            // the offline test expects only the two target documents on the device.
            Exec(cs, "INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Empfaenger, Referenznummer, ReferenzBelID, IstSollBeleg) VALUES (1, 'ERP', 1, 9001, 'WES', '70001', 'BE-9001', 501, -1), (1, 'ERP', 1, 9002, 'WES', '70001', 'BE-9002', 502, -1), (1, 'DEV', 1, 7, 'WES', '70001', 'LS-1', 0, 0)");
            // Document 9001 has two positions, A100 at 5 Stk priced 0.5 and B200 at 3 Eimer.
            // Document 7 has a single position.
            Exec(cs, "INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, Einzelpreis)"
                + " VALUES (1, 'ERP', 1, 9001, 1, 0, 'A100', 0, 5, 5, 'Stk', 1, 0.5), (1, 'ERP', 1, 9001, 2, 1, 'B200', 0, 3, 3, 'Eimer', 1, 12), (1, 'DEV', 1, 7, 1, 0, 'A100', 0, 1, 1, 'Stk', 1, 0.5)");
            return cs;
        }

        /// <summary>The device database as the sync service builds it, and the device on it offline (operator Lager1).</summary>
        internal static DBManager Device(DeviceFolder folder, Server server, string cs)
        {
            // The device database is named after the machine id DEV passed here, which is why
            // DataBasePath points at DEV.sdf.
            new belnetor.MDE.SqlCeTools.DbManager().GenerateSqlCeDB(folder.Path, "DEV", cs, false);
            folder.CreateDatabase("Resources35.sdf", "Resources35.sql", "../SqlFiles/abaSync_Texte.sql");
            Konfigurator konfigurator = new Konfigurator();
            konfigurator.DataBasePath = Path.Combine(folder.Path, "DEV.sdf");
            konfigurator.Server = "127.0.0.1," + server.Port;
            konfigurator.ServerDatabase = "MDE";
            konfigurator.ServerLogin = "sa";
            // Lager1 is the operator whose name the live lock records.
            konfigurator.Settings.Erfasser = "Lager1";
            konfigurator.Settings.Online = false;
            DBManager db = new DBManager(konfigurator);
            db.OpenConnectionCE();
            return db;
        }

        /// <summary>Gives messages their stored answers (id, then 1 OK, 2 Yes, 3 No) so no box opens; without ids the texts are read again.</summary>
        internal static void Answers(params int[] idAnswer)
        {
            DataTable texts = null, answers = null;
            // Ids and answers come in pairs, since the loop reads idAnswer[i + 1]. Each id gets an
            // empty text in the default language and an answer for every document type ("*").
            if (idAnswer.Length > 0)
            {
                texts = new DataTable("abaSysMessages");
                texts.Columns.Add("ID", typeof(int));
                texts.Columns.Add("Language");
                texts.Columns.Add("Message");
                answers = new DataTable("abaMdeBelegartenMessages");
                answers.Columns.Add("ID", typeof(int));
                answers.Columns.Add("Property", typeof(int));
                answers.Columns.Add("Belegkennzeichen");
                for (int i = 0; i < idAnswer.Length; i += 2)
                {
                    texts.Rows.Add(idAnswer[i], Constanten.DefaultSprache, "");
                    answers.Rows.Add(idAnswer[i], idAnswer[i + 1], "*");
                }
            }
            // Without arguments both tables stay null and are still passed on.
            Messages.SetSysMessages(texts);
            Messages.SetBelegartenMessages(answers);
        }

        /// <summary>A main form without its window, holding the given fields (name, value, name, value, …).</summary>
        internal static frmMain Form(params object[] fields)
        {
            // Fields come in name/value pairs. A wrong name makes GetField return null, and
            // SetValue then throws.
            frmMain form = (frmMain)FormatterServices.GetUninitializedObject(typeof(frmMain));
            for (int i = 0; i < fields.Length; i += 2)
                typeof(frmMain).GetField((string)fields[i], BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, fields[i + 1]);
            return form;
        }

        /// <summary>Calls a private method of the form while messages take the given answers (see <see cref="Answers"/>).</summary>
        internal static object Call(frmMain form, string method, object[] args, params int[] answers)
        {
            Answers(answers);
            try
            {
                // Invoke wraps an exception thrown by the method in TargetInvocationException.
                return typeof(frmMain).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, args);
            }
            finally
            {
                Answers();
            }
        }

        internal static SollBeleg NewSollBeleg(DBManager db)
        {
            Mandant mandant = new Mandant(1, 2026, db);
            // The operator is copied from the configuration on each call, so changing
            // Settings.Erfasser before the next call gives the new SollBeleg another operator.
            mandant.Erfasser = db.Konfiguration.Settings.Erfasser;
            Tools tools = new Tools(db, 1);
            Belegarten belegarten = new Belegarten(db, tools, 1);
            belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, belegarten, tools);
            session.InitSession(0, belegarten.GetBelegart("WES"), "Lager1", db.Konfiguration.MachineID);
            // The current document is created without its constructor; it only needs the session's
            // WES document type.
            session.aktuellerBeleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
            session.aktuellerBeleg.Belegart = session.Belegart;
            return new SollBeleg(session, db, mandant, belegarten, null);
        }

        [Fact]
        public void OfflineTheTargetDocumentIsReadFromTheRebuiltDeviceDatabaseWithItsTargetQuantities()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                DBManager db = Device(folder, server, ServerDatabase(server));
                SollBeleg soll = NewSollBeleg(db);

                Assert.True(soll.ReadBeleg("ERP", 1, 9001));
                Assert.Equal("BE-9001", soll.Referenznummer);
                Assert.Equal(2, soll.dtBelegePositionen.Rows.Count);
                // For position 1 (A100, Stk, factor 1, price 0.5) the target quantity 5 seeded on
                // the server comes back from the device database.
                Assert.Equal(5m, soll.GetMenge2Artikel(1, "A100", 0, 0, "Stk", 1, 0, 0.5m, 0));
                // only target documents reach the device
                Assert.Equal(2, db.GetDataTable("SELECT MdeBelID FROM abaMdeBelege", "abaMdeBelege").Rows.Count);
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void AfterAnUnknownDocumentNumberTheSameObjectStillReadsATargetDocument()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                DBManager db = Device(folder, server, ServerDatabase(server));
                SollBeleg soll = NewSollBeleg(db);

                // Number 9999 does not exist, so the read fails. The same object must then still
                // read 9001 with its two positions.
                Assert.False(soll.ReadBeleg("ERP", 1, 9999));
                Assert.True(soll.ReadBeleg("ERP", 1, 9001));
                Assert.Equal(2, soll.dtBelegePositionen.Rows.Count);
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void LiveTheChosenTargetDocumentIsLockedForTheOperatorUntilHisListOpensAgain()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = ServerDatabase(server);
                DBManager db = Device(folder, server, cs);
                db.Konfiguration.Settings.Online = true;

                // Lager1's read reports SperrStatus 0 to him, while the server row is marked
                // locked (1) with Lager1 in InBearbeitung.
                DataSet first = NewSollBeleg(db).GetSollbeleg("ERP", 1, 9002);
                Assert.Equal((short)0, first.Tables[0].Rows[0]["SperrStatus"]);
                Assert.Equal("BE-9002", first.Tables["abaMdeBelege"].Rows[0]["Referenznummer"]);
                Assert.Equal("Lager1", Scalar(cs, "SELECT InBearbeitung FROM abaMdeBelege WHERE MdeBelID = 9002 AND SperrStatus = 1"));

                // another operator gets the lock state the device refuses
                db.Konfiguration.Settings.Erfasser = "Lager2";
                // Under Lager2 the same document comes back with SperrStatus 1.
                Assert.Equal((short)1, NewSollBeleg(db).GetSollbeleg("ERP", 1, 9002).Tables[0].Rows[0]["SperrStatus"]);

                // the statement the target-document list sends when it opens frees the operator's documents
                db.ExecuteNonQueryPublisher("exec abaMDEsp_entschperrenSollBelege" + Tools.Str2Sql("Lager1") + ";");
                // After the statement the document is unlocked on the server again.
                Assert.Equal(0, Convert.ToInt32(Scalar(cs, "SELECT SperrStatus FROM abaMdeBelege WHERE MdeBelID = 9002")));
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void InPalletModeTheRecipientCarriesTheIlnOfItsAddress()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = ServerDatabase(server);
                // Account 70001 is linked to address 12, which carries the ILN the recipient must
                // report.
                Exec(cs, "UPDATE KHKKontokorrent SET Adresse = 12 WHERE Kto = '70001'");
                Exec(cs, "INSERT INTO KHKAdressen (Mandant, Adresse, Matchcode, USER_ILN) VALUES (1, 12, 'Farbwerk Nord', '4012345000009')");
                DBManager db = Device(folder, server, cs);
                // Pallet mode is switched on for this read.
                db.Konfiguration.Settings.PalettenMode = true;
                Empfaenger empfaenger = new Empfaenger(db, 1);

                empfaenger.Read("70001");

                Assert.True(empfaenger.IsInitialize);
                Assert.Equal("4012345000009", empfaenger.EmpfaengerILN);
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void InBatchMaterialConsumptionASingleArticlePalletOfAResourceOfTheOrderIsCheckedOnTheServer()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                // The server only needs the order positions; the device database is not used in
                // this test.
                string cs = ServerProcedureTests.Database(server, "Tables/KHKPpsFaBelegePositionen.sql");
                Exec(cs, "INSERT INTO KHKPpsFaBelegePositionen (Mandant, BelID, BelPosID, RessourceTyp, RessourceNummer) VALUES (1, 5001, 1, 'AR', 'A100')");
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                konfigurator.Settings.Online = true;
                DBManager db = new DBManager(konfigurator);
                Mandant mandant = new Mandant(1, 2026, db);
                Tools tools = new Tools(db, 1);
                // Session, Beleg and ChargenWareneinsatz are created without constructors. Only
                // the batch-consumption flag and order 5001, which matches the seeded resource
                // row, are set.
                belnetor.MDE.Device.App.Session session = (belnetor.MDE.Device.App.Session)FormatterServices.GetUninitializedObject(typeof(belnetor.MDE.Device.App.Session));
                session.aktuellerBeleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                session.aktuellerBeleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                session.aktuellerBeleg.Belegart.IstChargenWareneinsatz = true;
                session.aktuellerBeleg.ChargeWareneinsatz = (ChargenWareneinsatz)FormatterServices.GetUninitializedObject(typeof(ChargenWareneinsatz));
                session.aktuellerBeleg.ChargeWareneinsatz.FABelID = 5001;
                Palette pal = new Palette(mandant, db, tools, session);
                // Marks the pallet as loaded without a database read; its single position holds
                // A100.
                typeof(Palette).GetField("_isInitialize", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(pal, true);
                PalettePos palPos = new PalettePos(db, tools, 1, 2026);
                palPos.Artikelnummer = "A100";
                pal.PalettePosList.Add(palPos);
                // _autoSync and the current position are set here, so the assertions can show
                // whether the check cleared them.
                frmMain form = Form("_session", session, "_dbManager", db, "_mandantId", (short)1, "_autoSync", true,
                    "_aktuelleBelegPosition", FormatterServices.GetUninitializedObject(typeof(BelegPosition)));

                // a failed query would ask whether to work without the server (5151: Yes)
                Call(form, "chekPaletteInPPSResourceListe", new object[] { pal }, 5276, 3, 5151, 2, 5185, 3);

                // The test expects the check to leave _autoSync on and the current position in
                // place.
                Assert.True((bool)typeof(frmMain).GetField("_autoSync", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
                Assert.NotNull(typeof(frmMain).GetField("_aktuelleBelegPosition", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void TheRecipientDialogFindsTheSupplierByMatchcodeInTheDeviceDatabase()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                DBManager db = Device(folder, server, ServerDatabase(server));
                SollBeleg soll = NewSollBeleg(db);
                using (frmEmpfaenger dialog = new frmEmpfaenger("Lieferant", soll.Sesion.Belegart, db, soll.Sesion.Mandant))
                {
                    string matchcode = "Farb", kto;
                    bool gesperrt;

                    // The prefix "Farb" finds supplier 70001. Through ref, the full matchcode
                    // replaces the typed prefix.
                    Assert.True(dialog.suchenEmpfaengerMitMatchcode(ref matchcode, 'K', 1, out kto, out gesperrt));
                    Assert.Equal("70001", kto);
                    Assert.Equal("Farbwerk Nord", matchcode);
                    // customers ('D') are not suppliers
                    matchcode = "Farb";
                    Assert.False(dialog.suchenEmpfaengerMitMatchcode(ref matchcode, 'D', 1, out kto, out gesperrt));
                }
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }
    }
}
