using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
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
        const string Rows = "INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, UmrechnungsfaktorVK) VALUES (1, 'C300', 'Kabelbinder', 'Stk', 'Stk', 'Pak', 100)"
            + " INSERT INTO KHKArtikelLieferant (Mandant, Artikelnummer, AuspraegungID, Lieferant, Bestellnummer) VALUES (1, 'C300', 0, 'K100', 'KB-4711')"
            + " INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'C300', 0, 1, 500), (1, 'C300', 0, 2, 300), (1, 'C300', 0, 3, 0)"
            + " INSERT INTO KHKLagerorte (Mandant, Lagerkennung, Bezeichnung) VALUES (1, 'L01', 'Hauptlager')"
            + " INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung, IstGesperrt, IstGesperrtInventur) VALUES (1, 1, 'L01', 'Regal 1', 0, 0), (1, 2, 'L01', 'Regal 2', 0, 0), (1, 3, 'L01', 'Regal 3', -1, 0), (1, 4, 'L01', 'Regal 4', 0, -1)";

        static void Run(DeviceFolder folder, Action<DBManager, Tools> job)
        {
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = PpsTimeCaptureTests.Database(server, "Tables/KHKArtikel.sql", "Tables/KHKArtikelLieferant.sql", "Tables/KHKArtikelVarianten.sql", "Tables/KHKVariantenAuspraegungen.sql",
                    "Tables/KHKLagerplatzbestaende.sql", "Tables/KHKLagerorte.sql", "Tables/KHKLagerplaetze.sql", "SqlFiles/abaMDEsp_getArtikelBestand.sql", "SqlFiles/abaMDEsp_getArtikelLagerBestand.sql");
                using (var con = new SqlConnection(cs)) { con.Open(); new SqlCommand(Rows, con).ExecuteNonQuery(); }
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                konfigurator.Settings.Online = true;
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                job(db, new Tools(db, 1));
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void TheStockLookupListsTheBinsWithStockAndTheOrderNumber_OrOneBin()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    Artikel artikel = new Artikel(db, tools, 1, false);
                    DataSet all = artikel.GetLagerBestand(0, 1, "C300", 0);
                    DataTable bins = all.Tables["KHKLagerplatzbestaende"];
                    Assert.Equal(new[] { "Regal 1:500", "Regal 2:300" }, Array.ConvertAll(bins.Select(), r => r["Kurzbezeichnung"] + ":" + ((decimal)r["Bestand"]).ToString("G0")));
                    Assert.Equal("KB-4711", all.Tables["KHKArtikelLieferant"].Rows[0]["Bestellnummer"]);
                    Assert.Equal(0, all.Tables["KHKVariantenAuspraegungen"].Rows.Count);

                    DataTable one = artikel.GetLagerBestand(2, 1, "C300", 0).Tables["KHKLagerplatzbestaende"];
                    Assert.Equal(2, (int)one.Rows[0]["PlatzID"]);
                    Assert.Equal(1, one.Rows.Count);
                });
        }

        [Fact]
        public void ABinKnowsWhetherItIsBlockedOrBlockedForStocktaking()
        {
            using (DeviceFolder folder = new DeviceFolder())
                Run(folder, (db, tools) =>
                {
                    foreach (int platz in new[] { 1, 3, 4 })
                    {
                        Lager lager = new Lager(db, tools, 1, string.Empty);
                        lager.ReadLagerPlatzID(platz.ToString());
                        Assert.True(lager.IsInitialize);
                        Assert.Equal(platz == 3, lager.IstGesperrt);
                        Assert.Equal(platz == 4, lager.IstGesperrtInventur);
                    }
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
                    pos.MengeArt = (short)Enumerations.MDEMengeArten.MDEMengeArtVK;

                    Assert.Equal(200m, pos.GetBasisMenge(2m));
                    Assert.Equal(2m, pos.GetMenge(200m, Enumerations.MDEMengeArten.MDEMengeArtVK));
                    Assert.Equal(200m, pos.GetMenge(200m, Enumerations.MDEMengeArten.MDEMengeArtBasis));
                });
        }
    }
}
