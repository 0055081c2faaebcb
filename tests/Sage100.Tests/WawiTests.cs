/*
 * Covers BelegCreator, the availability managers and the purchase coverer, each against a new
 * database opened as Mandant 1. Each test inserts its own source rows, runs the component, and
 * checks the tables it writes with aggregate queries over a plain connection.
 */
using System.Data.SqlClient;
using belnetor.Sage100.Wawi.Belegsteuerung;
using belnetor.Sage100.Wawi.Verfuegbarkeit;
using belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Dapper;
using Sagede.OfficeLine.Wawi.Tools;
using Xunit;

namespace Sage100.Tests
{
    /// <summary>
    /// 017's document control and 019's availability managers.
    /// </summary>
    [Collection("SQL Server stand-in")]
    public class WawiTests
    {
        readonly SqlServerFixture fx;

        public WawiTests(SqlServerFixture fx)
        {
            this.fx = fx;
        }

        [Fact]
        public void BelegCreatorMakesOneOrderPerAccountFromTheViewAndNeverTwiceFromARow()
        {
            var db = fx.CreateDatabase();
            // Mandant 1 has D1 with 3 + 4 = 7 and D2 with 5. The Mandant 2 row for D3 lies outside
            // the session and must be ignored.
            fx.Run(db, @"INSERT INTO abaBelegSteuerungLeistungen (Mandant, Konto, Artikelnummer, Menge) VALUES (1, 'D1', 'S1', 3), (1, 'D1', 'S2', 4), (1, 'D2', 'S1', 5), (2, 'D3', 'S1', 6);");
            using (var man = fx.OpenMandant(db))
            {
                // Two full runs: the first makes one order per account, and the second finds no
                // row left to use.
                for (int i = 0; i < 2; i++)
                {
                    var creator = new BelegCreator(man, "abavwBelegSteuerungCreate_Leis_SammelAuftrag", Erfassungsart.AuftragEingang, null);
                    creator.Prepare();
                    creator.Execute();
                    Assert.Equal(i == 0 ? 2 : 0, creator.Belege.Count);
                }
                using (var c = new SqlConnection(fx.Server.ConnectionString(db)))
                {
                    // Sums MengeBasis per recipient over VVA documents and joins the results in
                    // name order, so "D1:7;D2:5;" proves both the grouping and the totals.
                    Assert.Equal("D1:7;D2:5;", c.ExecuteScalar<string>("select STRING_AGG(A0Empfaenger + ':' + CONVERT(varchar(10), CONVERT(int, m)), ';') WITHIN GROUP (ORDER BY A0Empfaenger) + ';' from (select b.A0Empfaenger, sum(p.MengeBasis) m from KHKVKBelege b inner join KHKVKBelegePositionen p on p.Mandant = b.Mandant and p.BelID = b.BelID where b.Mandant = 1 and b.Belegkennzeichen = 'VVA' group by b.A0Empfaenger) x"));
                }
            }
        }

        [Fact]
        public void StockCoversTheEarlierLineFirstAndOnlyAnUncoveredLineMovesToItsLaterCoverer()
        {
            var db = fx.CreateDatabase();
            fx.Run(db, @"INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'H100', 0, 1, 10), (1, 'H100', 0, 2, 5);
INSERT INTO KHKVKBelege (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (1, 1, 2026, 'VVA', 1, '2026-12-01', 'D1'), (1, 2, 2026, 'VVA', 2, '2026-12-02', 'D1'), (1, 3, 2026, 'VVR', 3, '2026-11-01', 'D1');
INSERT INTO KHKVKBelegePositionen (Mandant, BelPosID, BelID, Position, Artikelnummer, AuspraegungID, Menge, MengeBasis) VALUES (1, 11, 1, 1, 'H100', 0, 10, 10), (1, 21, 2, 1, 'H100', 0, 10, 10), (1, 31, 3, 1, 'H100', 0, 10, 10);
INSERT INTO abaBedarfsDeckerRef (Mandant, Uuid, BelPosID, Liefertermin, ModeName, MengeBasis, BelPosIdEinkauf, DeckerTermin) VALUES (1, 'a', 21, '2026-12-02', 'Bestellung', 10, 5, '2026-12-20'), (1, 'b', 11, '2026-12-01', 'Bestellung', 10, 6, '2026-12-24');");
            using (var man = fx.OpenMandant(db))
            {
                new VerfuegbarkeitMengeHeuteManager(man).Execute();
                new VerfuegbarkeitLieferterminVerschiebungManager(man).Execute();
            }
            using (var c = new SqlConnection(fx.Server.ConnectionString(db)))
            {
                Assert.Equal(10m, c.ExecuteScalar<decimal>("select MengeHeute from abaVerfuegbarkeit where BelPosID = 11 and LieferterminNeu is null"));
                Assert.Equal(5m, c.ExecuteScalar<decimal>("select MengeHeute from abaVerfuegbarkeit where BelPosID = 21 and LieferterminNeu = '2026-12-20'"));
                Assert.Equal(2, c.ExecuteScalar<int>("select count(*) from abaVerfuegbarkeit"));
            }
        }
    
        [Fact]
        public void PurchaseCovererNeedsASupplierAndWritesNothingWithoutOne()
        {
            var db = fx.CreateDatabase();
            // H100 has neither supplier set; H200 has only LetzterLieferant K2.
            fx.Run(db, "INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, Hauptlieferant, LetzterLieferant) VALUES (1, 'H100', 0, '', NULL), (1, 'H200', 0, '', 'K2')");
            using (var man = fx.OpenMandant(db))
            {
                var beleg = new Beleg(man, Erfassungsart.Verkauf);
                beleg.Initialize("VVA", System.DateTime.Today, 2026);
                var ohne = new BelegPosition(beleg) { MengeBasis = 3 };
                ohne.SetArtikel("H100", 0);
                // Without a supplier, CreateBedarfsdecker throws and no coverer is attached to the
                // line.
                Assert.Throws<OfficeLineException>(() => BedarfsdeckerManager.CreateBedarfsdecker(man, ohne, Enums.BedarfsdeckerModus.DispoStapelEinkauf, true));
                Assert.Null(BedarfsdeckerManager.GetBedarfsDecker(ohne));

                var letzter = new BelegPosition(beleg) { MengeBasis = 3 };
                letzter.SetArtikel("H200", 0);
                // With Hauptlieferant empty, K2 from LetzterLieferant is used, and a dispo stack
                // position for 3 is created.
                BedarfsdeckerManager.CreateBedarfsdecker(man, letzter, Enums.BedarfsdeckerModus.DispoStapelEinkauf, true);
                Assert.Equal(3m, BedarfsDeckerDispoStapel.GetDispoStapelPosition(man, BedarfsdeckerManager.GetBedarfsDecker(letzter).DispoStapelPosId).MengeBasis);
            }
            using (var c = new SqlConnection(fx.Server.ConnectionString(db)))
            {
                Assert.Equal("K2", c.ExecuteScalar<string>("select Lieferant from KHKDispoStapel"));
                // Only the H200 line left a reference row.
                Assert.Equal(1, c.ExecuteScalar<int>("select count(*) from abaBedarfsDeckerRef"));
            }
        }
    }
}
