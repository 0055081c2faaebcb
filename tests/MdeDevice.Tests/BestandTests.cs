/*
 * Runs the device's stock, bin, shelf life, reservation and unit conversion code against a
 * database server started in the test folder, built from table and procedure scripts and filled
 * with the Rows inserts. Run points a Konfigurator at that server, online, and at a local database
 * file, opens the local connection, hands DBManager and Tools to the test body, then closes the
 * connection and clears the SqlClient pools before the server is disposed. Several tests create
 * documents, document types and sessions with GetUninitializedObject and set private fields by
 * reflection, so only what they set is initialised; frmMain methods are called through
 * SollbelegTests helpers.
 */
using System;
using System.Collections.Generic;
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
    /// <summary>While scanning positions: the stock lookup from the server's procedures, the bin flags the bin checks refuse on,
    /// and a quantity in sales units turned into base units (the device reads the server's tables online).</summary>
    [Collection("device folder")]
    public class BestandTests
    {
        /// <summary>
        /// C300 has 500, 300 and 0 on bins 1 to 3, sold in packs of 100 pieces; B200 is
        /// batch-managed on bin 1 with CH-01 (10) and CH-02 (4); bin 3 is flagged blocked and bin 4
        /// blocked for stocktaking, both stored as -1.
        /// </summary>
        const string Rows = "INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, UmrechnungsfaktorVK) VALUES (1, 'C300', 'Kabelbinder', 'Stk', 'Stk', 'Pak', 100)"
            + " INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Chargenpflicht, PlatzID) VALUES (1, 'B200', 'Farbe weiss', 1, 1)"
            + " INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Verfallsdatum, FreigabeStatus, Bestand) VALUES (1, 'B200', 0, 'CH-02', '2027-09-30', 1, 4), (1, 'B200', 0, 'CH-01', '2027-06-30', 1, 10)"
            + " INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID) VALUES (1, 'C300', 0)"
            + " INSERT INTO KHKArtikelLieferant (Mandant, Artikelnummer, AuspraegungID, Lieferant, Bestellnummer) VALUES (1, 'C300', 0, 'K100', 'KB-4711')"
            + " INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'C300', 0, 1, 500), (1, 'C300', 0, 2, 300), (1, 'C300', 0, 3, 0)"
            // serial numbers SN-1 and SN-2 received on bin 2 by document 1 (WE), SN-1 taken out again by document 2 (EN)
            + " INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Bestandswirkung) VALUES ('WE', 'Wareneingang', 1), ('EN', 'Entnahme', -1)"
            + " INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen) VALUES (1, 'vm', 1, 1, 'WE'), (1, 'vm', 1, 2, 'EN')"
            + " INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, Artikelnummer, AuspraegungID, LagerplatzID) VALUES (1, 'vm', 1, 1, 1, 'S300', 0, 2), (1, 'vm', 1, 2, 1, 'S300', 0, 2)"
            + " INSERT INTO abaMdeBelegePositionenReferenzSN (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosSnID, Seriennummer) VALUES (1, 'vm', 1, 1, 1, 1, 'SN-1'), (1, 'vm', 1, 1, 1, 2, 'SN-2'), (1, 'vm', 1, 2, 1, 1, 'SN-1')"
            + " INSERT INTO KHKLagerorte (Mandant, Lagerkennung, Bezeichnung) VALUES (1, 'L01', 'Hauptlager')"
            + " INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung, IstGesperrt, IstGesperrtInventur) VALUES (1, 1, 'L01', 'Regal 1', 0, 0), (1, 2, 'L01', 'Regal 2', 0, 0), (1, 3, 'L01', 'Regal 3', -1, 0), (1, 4, 'L01', 'Regal 4', 0, -1)";

        /// <summary>
        /// rows defaults to Rows; tests append further statements to it.
        /// </summary>
        static void Run(DeviceFolder folder, Action<DBManager, Tools> job, string rows = Rows)
        {
            // The server's port is not fixed; it is read back from server.Port for the connection
            // below.
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                // Database creates the MDE database from the listed scripts and returns its
                // connection string.
                string cs = ServerProcedureTests.Database(server, "Tables/KHKArtikel.sql", "Tables/KHKArtikelLieferant.sql", "Tables/KHKArtikelVarianten.sql", "Tables/KHKVariantenAuspraegungen.sql",
                    "Tables/KHKLagerplatzbestaende.sql", "Tables/KHKLagerorte.sql", "Tables/KHKLagerplaetze.sql", "Tables/KHKChargen.sql", "SqlFiles/abaMDEsp_getArtikelBestand.sql", "SqlFiles/abaMDEsp_getArtikelLagerBestand.sql",
                    "SqlFiles/abaMDEsp_getChargenBestand.sql", "SqlFiles/abaMDEsp_getChargenLagerBestand.sql", "SqlFiles/abaSync_abaMdeBelegerfassungCE35.sql", "SqlFiles/abaMdeBelege.sql", "SqlFiles/abaMdeGeraetDaten.sql",
                    "SqlFiles/abaMDEsp_getSeriennummernBestand.sql", "SqlFiles/abaMDEsp_getSeriennummernLagerBestand.sql");
                // All inserts run as one batch on their own connection, closed before the device
                // code starts.
                using (var con = new SqlConnection(cs)) { con.Open(); new SqlCommand(rows, con).ExecuteNonQuery(); }
                Konfigurator konfigurator = new Konfigurator();
                // The device's local database file is created in the test folder from Local.sql.
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                // SqlClient takes the port after a comma behind the host.
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                konfigurator.Settings.Online = true;
                DBManager db = new DBManager(konfigurator);
                // Only the local connection is opened here; online reads go to the server
                // configured above.
                db.OpenConnectionCE();
                job(db, new Tools(db, 1));
                db.CloseConnection();
                // Pooled connections would otherwise stay open to the server while it is disposed.
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void TheStockLookupListsTheBinsWithStockAndTheOrderNumber_OrOneBin_AndTheBatchesAndSerialNumbers()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    Artikel artikel = new Artikel(db, tools, 1, false);
                    // 0 as the first argument asks for all bins; bin 3 is missing from the result
                    // because its stock is 0.
                    DataSet all = artikel.GetLagerBestand(0, 1, "C300", 0);
                    DataTable bins = all.Tables["KHKLagerplatzbestaende"];
                    // G0 turns a decimal such as 500.0000 into "500".
                    Assert.Equal(new[] { "Regal 1:500", "Regal 2:300" }, Array.ConvertAll(bins.Select(), r => r["Kurzbezeichnung"] + ":" + ((decimal)r["Bestand"]).ToString("G0")));
                    Assert.Equal("KB-4711", all.Tables["KHKArtikelLieferant"].Rows[0]["Bestellnummer"]);
                    // C300 has no rows in the variants table, so that table comes back empty.
                    Assert.Equal(0, all.Tables["KHKVariantenAuspraegungen"].Rows.Count);

                    // Bin 2 as the first argument narrows the result to that single bin.
                    DataTable one = artikel.GetLagerBestand(2, 1, "C300", 0).Tables["KHKLagerplatzbestaende"];
                    Assert.Equal(2, (int)one.Rows[0]["PlatzID"]);
                    Assert.Equal(1, one.Rows.Count);

                    DataTable batches = artikel.GetLagerBestandChargen(1, 1, "B200", 0).Tables["KHKLagerplatzbestaende"];
                    // CH-01 is listed before CH-02 although CH-02 was inserted first.
                    Assert.Equal(new[] { "Regal 1:CH-01:10", "Regal 1:CH-02:4" }, Array.ConvertAll(batches.Select(), r => r["Kurzbezeichnung"] + ":" + r["Charge"] + ":" + ((decimal)r["Menge"]).ToString("G0")));
                    // B200 has no batch stock on bin 2.
                    Assert.Equal(0, artikel.GetLagerBestandChargen(2, 1, "B200", 0).Tables[0].Rows.Count);

                    artikel.Artikelnummer = "S300";
                    // SN-1 was received and taken out again on bin 2, so only SN-2 counts as stock
                    // there.
                    DataTable serials = artikel.GetLagerBestandSeriennummer(2).Tables[0];
                    Assert.Equal("SN-2", serials.Rows[0]["Seriennummer"]);
                    Assert.Equal(1, serials.Rows.Count);
                });
        }

        [Fact]
        public void ABinKnowsWhetherItIsBlockedOrBlockedForStocktaking_AndListsTheArticlesStockedThere()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    // A fresh Lager per bin, so no flag is left over from the previous read.
                    foreach (int platz in new[] { 1, 3, 4 })
                    {
                        Lager lager = new Lager(db, tools, 1, string.Empty);
                        lager.ReadLagerPlatzID(platz.ToString());
                        Assert.True(lager.IsInitialize);
                        // The -1 in the bin table reads as true.
                        Assert.Equal(platz == 3, lager.IstGesperrt);
                        Assert.Equal(platz == 4, lager.IstGesperrtInventur);
                    }
                    // bin information and article-to-bin mode read the bin's articles with their stock (GetLagerBestand's query; the method itself sets the cursor)
                    string query = (string)typeof(ArtikelZuLagerplatz).GetMethod("getQuery2LagerBestand", BindingFlags.NonPublic | BindingFlags.Instance)
                        .Invoke(new ArtikelZuLagerplatz(1, null, db, tools, 2), new object[] { (short)1, 2 });
                    // The query selects bin 2's articles; run through the publisher connection it
                    // yields C300 with 300.
                    DataRow row = db.GetDataSetFromPublisher(query, "KHKLagerplatzbestaende").Tables[0].Rows[0];
                    Assert.Equal("C300", row["Artikelnummer"]);
                    Assert.Equal(300m, (decimal)row["Bestand"]);
                });
        }

        [Fact]
        public void TheGlobalShelfLifeRuleChecksTheBatchesOfTheArticleAskedFor()
        {
            // only the rule for every article, customer group and customer: 30 days left before the expiry date
            string rows = Rows + " CREATE TABLE abaArtikelKundenRestlaufzeiten (Mandant smallint, Artikelnummer varchar(20), Kundengruppe varchar(20), Kundennummer varchar(20), MinRestlaufzeit int, RestlaufzeitModus smallint)"
                + " INSERT INTO abaArtikelKundenRestlaufzeiten (Mandant, Artikelnummer, Kundengruppe, Kundennummer, MinRestlaufzeit, RestlaufzeitModus) VALUES (1, '*', '*', '*', 30, 3)"
                + " INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Verfallsdatum, FreigabeStatus, Bestand) VALUES (1, 'B200', 0, 'CH-10', '" + DateTime.Today.AddDays(10).ToString("yyyy-MM-dd") + "', 1, 5),"
                + " (1, 'B200', 0, 'CH-60', '" + DateTime.Today.AddDays(60).ToString("yyyy-MM-dd") + "', 1, 5)";
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    // The article, customer group and customer read below match no specific rule,
                    // so only the '*' rule with 30 days applies.
                    ArtikelRestlaufzeit restlaufzeit = new ArtikelRestlaufzeit(db, 1, -1);
                    restlaufzeit.Read("B200", "G1", "K100");
                    Assert.True(restlaufzeit.IsInitialize);
                    // The batch expiring in 10 days has fewer than 30 days left and fails; the one
                    // with 60 days passes. Both dates are built from today, so the result does not
                    // depend on when the test runs.
                    Assert.False(restlaufzeit.CheckChargeRestlaufzeit("CH-10"));
                    Assert.True(restlaufzeit.CheckChargeRestlaufzeit("CH-60"));
                }, rows);
        }

        /// <summary>Batch CH-01 (stock 10) is reserved 8 by an order, CH-02 (stock 4) 2 by another; each reservation leaves room for 1 more.</summary>
        const string Reservierungen = " CREATE TABLE abaReservierungen (Mandant smallint, Artikelnummer varchar(20), AuspraegungID int, Charge varchar(50), BelID int, VorPosID int, MengeBasis decimal(18, 4), MengeLager decimal(18, 4), ReservierungWirkung smallint, IstGeloescht smallint, [Type] int)"
            + " INSERT INTO abaReservierungen (Mandant, Artikelnummer, AuspraegungID, Charge, BelID, VorPosID, MengeBasis, MengeLager, ReservierungWirkung, IstGeloescht, [Type]) VALUES (1, 'B200', 0, 'CH-01', 501, 901, 8, 8, 1, 0, 0), (1, 'B200', 0, 'CH-02', 502, 902, 2, 2, 1, 0, 0)";

        /// <summary>A position of B200 taking 1 of CH-01 and 1 of CH-02, in a sales document or another one, checked against the reservations of its batches.</summary>
        static List<string> FlaggedBatches(DBManager db, Tools tools, bool vkBeleg)
        {
            // The document, document type and session below are built without their constructors,
            // so every field the reservation check uses is set by hand.
            Mandant mandant = new Mandant(1, 2026, db);
            Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
            beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
            beleg.Belegart.Kennzeichen = "LI";
            beleg.Belegart.IstVKBeleg = vkBeleg;
            // Without a constructor the private property stores stay null; they are filled by
            // reflection.
            typeof(Belegart).GetField("_eigenschaften", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(beleg.Belegart, new Eigenschaften(db, 1));
            typeof(Belegart).GetField("_htEigenschaften", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(beleg.Belegart, new System.Collections.Hashtable());
            beleg.BelPosList = new List<BelegPosition>();
            belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, null, tools);
            session.aktuellerBeleg = beleg;
            BelegPosition pos = new BelegPosition(beleg, db, mandant, tools);
            pos.Artikelnummer = "B200";
            pos.Artikel = new Artikel(db, tools, 1, false);
            pos.SaveZulassig = true;
            BelegPositionReferenz referenz = new BelegPositionReferenz(db, pos, mandant);
            referenz.InitBelegPosition(new Structurs.BelegPositionRefStructur());
            // One unit of CH-01 and one of CH-02 on the same position, each to be checked against
            // its own batch's reservation.
            referenz.NewBelPosRefCh(0, 0, "CH-01", 1, default(DateTime), Enumerations.FreigabeStatus.Freigegeben, 0, true);
            referenz.NewBelPosRefCh(0, 0, "CH-02", 1, default(DateTime), Enumerations.FreigabeStatus.Freigegeben, 0, true);
            pos.BelPosReferenzListe.Add(referenz);
            beleg.BelPosList.Add(pos);

            // InitBestand loads the stock and reservations before the quantity check.
            Reservierung reservierung = new Reservierung(session, pos, true);
            reservierung.InitBestand();
            Assert.True(reservierung.IsInitialize);
            bool reservierteMenge, gesamteReservierteMenge;
            List<string> chargen;
            // chargen receives the batches the check flags; both tests expect none.
            reservierung.CheckReservierungenMengeChargen(out reservierteMenge, out gesamteReservierteMenge, out chargen);
            return chargen;
        }

        [Fact]
        public void EachBatchOfASalesPositionIsCheckedAgainstItsOwnReservations()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) => Assert.Empty(FlaggedBatches(db, tools, true)), Rows + Reservierungen);
        }

        [Fact]
        public void EachBatchOfAPositionOfAnotherDocumentIsCheckedAgainstItsOwnReservations()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) => Assert.Empty(FlaggedBatches(db, tools, false)), Rows + Reservierungen);
        }

        [Fact]
        public void TheOldestExpiryCheckAlsoUsesBatchStockAlreadyLoadedForTheArticle()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    Mandant mandant = new Mandant(1, 2026, db);
                    Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                    beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                    beleg.Belegart.Kennzeichen = "EN";
                    typeof(Belegart).GetField("_eigenschaften", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(beleg.Belegart, new Eigenschaften(db, 1));
                    // older batch: ask, the answer Yes keeps the position
                    beleg.Belegart.MitPruefungAeltestesVerfallsdatum = (short)Enumerations.PruefungMitAeltestesVerfallsdatum.UnterBestandAusChargenBestandJaAusPalettenBestandNein;
                    BelegPosition pos = new BelegPosition(beleg, db, mandant, tools);
                    // IsInitialize is private and set directly, since the position is not read
                    // from the database.
                    typeof(BelegPosition).GetField("IsInitialize", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(pos, true);
                    pos.Typ = Enumerations.PositionTyp.Artikel;
                    pos.Artikelnummer = "B200";
                    pos.Artikel = new Artikel(db, tools, 1, false);
                    // Reads B200 so the position has a batch-managed article whose batch stock can
                    // be loaded.
                    pos.Artikel.ReadArtikelKHKByArtikelNummer("B200");
                    BelegPositionReferenz referenz = new BelegPositionReferenz(db, pos, mandant);
                    referenz.BelPosReferenzChListe = new System.Collections.Generic.List<BelegPositionReferenzCh>();
                    BelegPositionReferenzCh ch = new BelegPositionReferenzCh(db);
                    ch.Charge = "CH-02";
                    ch.Verfallsdatum = new DateTime(2027, 9, 30);
                    referenz.BelPosReferenzChListe.Add(ch);
                    pos.BelPosReferenzListe.Add(referenz);
                    // the batch stock was loaded before, e.g. by the first scan of the article
                    pos.Artikel.GetLagerBestandChargen(0);
                    belnetor.MDE.Device.App.Session session = (belnetor.MDE.Device.App.Session)FormatterServices.GetUninitializedObject(typeof(belnetor.MDE.Device.App.Session));
                    session.aktuellerBeleg = beleg;
                    // Form creates frmMain and sets each named private field to the value after
                    // it.
                    frmMain form = SollbelegTests.Form("_session", session, "_dbManager", db, "_tools", tools, "_mandant", mandant, "_autoSync", true, "_aktuelleBelegPosition", pos);

                    // CH-01 expires before CH-02
                    Assert.False((bool)SollbelegTests.Call(form, "checkAltersteVerfalsdatum", new object[] { pos }, 5262, 2));
                    // The position is still set on the form after the check.
                    Assert.NotNull(typeof(frmMain).GetField("_aktuelleBelegPosition", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
                });
        }

        [Fact]
        public void ResolvingATargetPositionWhoseArticleIsNotFoundLeavesPalletModeOn()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    Mandant mandant = new Mandant(1, 2026, db);
                    Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                    beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                    beleg.Belegart.IstSollBeleg = true;
                    beleg.Belegart.OnlineProduktionModus = (short)Enumerations.OnlineModus.ArbeitsauftragsPositionAufloesen;
                    belnetor.MDE.Device.App.Session session = (belnetor.MDE.Device.App.Session)FormatterServices.GetUninitializedObject(typeof(belnetor.MDE.Device.App.Session));
                    session.aktuellerBeleg = beleg;
                    BelegPosition soll = new BelegPosition(beleg, db, mandant, tools);
                    // X999 is not among the inserted articles.
                    soll.Artikelnummer = "X999";
                    soll.BelPosSubPosListe.Add(new BelegPosition(beleg, db, mandant, tools));
                    // Pallet mode is switched on beforehand; it must still be on after the article
                    // is not found.
                    db.Konfiguration.Settings.PalettenMode = true;
                    // The button and label are set on the form alongside the session, database and
                    // client fields.
                    frmMain form = SollbelegTests.Form("_session", session, "_dbManager", db, "_tools", tools, "_mandant", mandant, "_mandantId", (short)1, "_konfigurator", db.Konfiguration,
                        "_aktuelleBelegPositionSoll", soll, "btnPosAufloesenOnlineProduktion", new System.Windows.Forms.Button(), "lblPosStatustext", new System.Windows.Forms.Label());

                    SollbelegTests.Call(form, "positionAufloesenSollBeleg", null, 5276, 3, 5139, 1, 5066, 1);
                    // The article lookup for X999 finds nothing, so the target position's article
                    // stays uninitialised.
                    Assert.False(soll.Artikel.IsInitialize);
                    Assert.True(db.Konfiguration.Settings.PalettenMode);
                });
        }

        [Fact]
        public void ABinReadAgainThroughTheSameObjectStaysThatBin()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    // Emptying the cache makes the first read go to the database and the second
                    // find the cached bin.
                    Cash.Clear();
                    // the second read finds the bin in the cache, where the first read put this very object
                    Lager lager = new Lager(db, tools, 1, string.Empty);
                    lager.ReadLagerPlatzID("2");
                    lager.ReadLagerPlatzID("2");
                    Assert.True(lager.IsInitialize);
                    // After reading through the cache, the object still holds bin 2's id and short
                    // name.
                    Assert.Equal(2, lager.PlatzID);
                    Assert.Equal("Regal 2", lager.Kurzbezeichnung);
                });
        }

        [Fact]
        public void AQuantityInSalesUnitsCountsTheirBaseUnits()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                    beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                    BelegPosition pos = new BelegPosition(beleg, db, new Mandant(1, 2026, db), tools);
                    pos.Artikel = new Artikel(db, tools, 1, false);
                    pos.Artikel.ReadArtikelKHKByArtikelNummer("C300");
                    // Quantities on this position are in sales units, here packs of C300.
                    pos.MengeArt = (short)Enumerations.MDEMengeArten.MDEMengeArtVK;

                    // C300's factor is 100: 2 packs are 200 pieces.
                    Assert.Equal(200m, pos.GetBasisMenge(2m));
                    // Back the other way, 200 base units are 2 sales units.
                    Assert.Equal(2m, pos.GetMenge(200m, Enumerations.MDEMengeArten.MDEMengeArtVK));
                    // Asked for base units, 200 stays 200.
                    Assert.Equal(200m, pos.GetMenge(200m, Enumerations.MDEMengeArten.MDEMengeArtBasis));
                });
        }
    }
}
