/*
 * Checks the pallet jobs end to end, each test against its own new database.
 * CreatePalettenDatabase seeds one setup shared by every test: article A100 with its EAN variant,
 * production order 55, a GS1 base number, load carrier EUR weighing 25 and one HostProperties row.
 * Each test then adds applicator or pallet rows, runs ApplicatorJob or a VerarbeitenJob on a
 * Mandant from the shared fixture, and reads the results back over a separate SqlConnection. The
 * main test chains both stages: ApplicatorJob's pallets, left printed and scanned with
 * IstScanVerarbeitet = 0, are exactly what VerarbeitenJobPpsFM turns into finish reports.
 */
using System;
using System.Data.SqlClient;
using belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs;
using Dapper;
using Xunit;

namespace Sage100.Tests
{
    /// <summary>
    /// 018: applicator records become printed pallets; scanned pallets become production feedback.
    /// </summary>
    [Collection("SQL Server stand-in")]
    public class PalettenJobTests
    {
        /// <summary>
        /// Injected by xUnit through the Collection attribute, so every test class in that
        /// collection shares one server.
        /// </summary>
        readonly SqlServerFixture fx;

        public PalettenJobTests(SqlServerFixture fx)
        {
            this.fx = fx;
        }

        /// <summary>
        /// Each call creates a new database, so identity columns start at 1 again; later rows rely
        /// on that, such as ApplikatorID 1 and the queries on ID = 1 and ID = 2.
        /// </summary>
        string CreatePalettenDatabase()
        {
            var db = fx.CreateDatabase();
            fx.Run(db, @"INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit) VALUES (1, 'A100', 'Joghurt', 'Stk');
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'A100', 0, '4001234567890');
INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge) VALUES (1, 55, 'A100', 0, 100);
INSERT INTO abaProduktionKonfiguration (Mandant, VarianteProduktion, GS1Basisnummer) VALUES (1, '', '4012345');
INSERT INTO abaLadungstraeger (Mandant, Kennzeichen, Typ, Bezeichnung, Gewicht) VALUES (1, 'EUR', 0, 'Europalette', 25);
INSERT INTO HostProperties (Mandant, PropertyId, Wert) VALUES (1, 250203929, '1');");
            return db;
        }

        /// <summary>
        /// Plain connection for assertions, separate from the Mandant's session; the caller
        /// disposes it.
        /// </summary>
        SqlConnection Open(string db)
        {
            var c = new SqlConnection(fx.Server.ConnectionString(db));
            c.Open();
            return c;
        }

        [Fact]
        public void TwoApplicatorRecordsBecomePrintedPalletsWhoseScanTurnsIntoFinishReports()
        {
            var db = CreatePalettenDatabase();
            // Record 1 names the article directly, carries load carrier EUR and gets batch CH1
            // through ApplikatorID 1. Record 2 names the article only by its EAN and has no load
            // carrier. Quantities 40 + 20 = 60.
            fx.Run(db, @"INSERT INTO abaPalEtiApplikatorPaletten (Mandant, Versandeinheit, MaschinenNr, Artikelnummer, PlatzID, Herstellungsdatum, ProdAuftragNr, Ladungstraeger, Menge) VALUES (1, 0, 'M1', 'A100', 7, '2026-12-14', 55, 'EUR', 40);
INSERT INTO abaPalEtiApplikatorPalettenChargen (Mandant, ApplikatorID, Charge, Verfallsdatum) VALUES (1, 1, 'CH1', '2027-06-30');
INSERT INTO abaPalEtiApplikatorPaletten (Mandant, Versandeinheit, MaschinenNr, Artikelnummer, PlatzID, Herstellungsdatum, ProdAuftragNr, Menge) VALUES (1, 0, 'M1', '4001234567890', 7, '2026-12-14', 55, 20);");
            using (var man = fx.OpenMandant(db))
            {
                var job = new ApplicatorJob(man);
                // Prepare runs before Execute here; the other tests call Execute alone and still
                // import.
                job.Prepare();
                job.Execute();

                using (var c = Open(db))
                {
                    // Every applicator row must end up imported, and none may be flagged
                    // IstFehler.
                    Assert.Equal(0, c.ExecuteScalar<int>("select count(*) from abaPalEtiApplikatorPaletten where IstImportiert = 0 or IstFehler <> 0"));
                    // Only the EUR pallet has tara 25. Its gross weight is 25 + 0 because the
                    // seeded article has no weight column set.
                    var pal = c.QueryFirst("select * from abaPaletten where Taragewicht = 25");
                    Assert.Equal(25m + 0m, (decimal)pal.Bruttogewicht);
                    Assert.StartsWith("31", (string)pal.RFID);
                    Assert.NotNull(pal.GedrucktDatum);
                    // The import sets both GedrucktDatum and GescanntDatum, so both pallets are
                    // already waiting for scan processing.
                    Assert.Equal(2, c.ExecuteScalar<int>("select count(*) from abaPaletten where GedrucktDatum is not null and GescanntDatum is not null and IstScanVerarbeitet = 0"));
                    // 40 + 20 = 60 under A100 shows that the EAN record was resolved to its
                    // article.
                    Assert.Equal(60m, c.ExecuteScalar<decimal>("select sum(MengeBasis) from abaPalettenPos where Artikelnummer = 'A100'"));
                    // The batch is created with FaBelId 55, taken from the record's ProdAuftragNr.
                    Assert.Equal(1, c.ExecuteScalar<int>("select count(*) from KHKChargen where Artikel = 'A100' and Charge = 'CH1' and FaBelId = 55"));
                }

                new VerarbeitenJobPpsFM(man).Execute();

                using (var c = Open(db))
                {
                    // Both pallets are reported on order 55 at place 7 as type 1, for a total of
                    // 60.
                    Assert.Equal(60m, c.ExecuteScalar<decimal>("select sum(Menge) from KHKPpsRueckmeldungen where FaBelID = 55 and PlatzID = 7 and RueckmeldungTyp = 1"));
                    // One link row in abaPalettenPps Rm per pallet, each joined to an existing
                    // report.
                    Assert.Equal(2, c.ExecuteScalar<int>("select count(*) from abaPalettenPpsRm r inner join KHKPpsRueckmeldungen k on k.RueckmeldungID = r.RueckmeldungID where r.FaBelID = 55"));
                    // After processing, both pallets are flagged processed, carry no error and are
                    // counted as in stock.
                    Assert.Equal(2, c.ExecuteScalar<int>("select count(*) from abaPaletten where IstScanVerarbeitet <> 0 and IstScanVerarbeitetFehler = 0 and IstInBestand <> 0"));
                }
            }
        }

        [Fact]
        public void ApplicatorStopsAtAnUnknownArticleAndMarksTheRecordFailed()
        {
            var db = CreatePalettenDatabase();
            // The unknown article is record 1 and the valid one is record 2, so the order in which
            // the job meets them matters.
            fx.Run(db, @"INSERT INTO abaPalEtiApplikatorPaletten (Mandant, Versandeinheit, MaschinenNr, Artikelnummer, PlatzID, Menge) VALUES (1, 0, 'M1', 'UNBEKANNT', 7, 1);
INSERT INTO abaPalEtiApplikatorPaletten (Mandant, Versandeinheit, MaschinenNr, Artikelnummer, PlatzID, Menge) VALUES (1, 0, 'M1', 'A100', 7, 1);");
            using (var man = fx.OpenMandant(db))
            {
                // Execute throws at the first bad record, and its message names the article.
                var ex = Assert.ThrowsAny<Exception>(() => new ApplicatorJob(man).Execute());
                Assert.Contains("UNBEKANNT", ex.Message);
                using (var c = Open(db))
                {
                    // The same message is stored in Meldungen of record 1 together with the error
                    // flag.
                    Assert.Equal(ex.Message, c.ExecuteScalar<string>("select Meldungen from abaPalEtiApplikatorPaletten where ID = 1 and IstFehler <> 0"));
                    // Record 2 stays unimported: the job stops at the failure instead of skipping
                    // past it.
                    Assert.Equal(0, c.ExecuteScalar<int>("select count(*) from abaPalEtiApplikatorPaletten where ID = 2 and IstImportiert <> 0"));
                    Assert.Equal(0, c.ExecuteScalar<int>("select count(*) from abaPaletten"));
                }
            }
        }

        [Fact]
        public void ApplicatorFilesTheBatchOfAnEanRecordUnderItsArticle()
        {
            var db = CreatePalettenDatabase();
            // Only an EAN record exists; batch CH2 is linked to it through ApplikatorID 1.
            fx.Run(db, @"INSERT INTO abaPalEtiApplikatorPaletten (Mandant, Versandeinheit, MaschinenNr, Artikelnummer, PlatzID, Herstellungsdatum, ProdAuftragNr, Menge) VALUES (1, 0, 'M1', '4001234567890', 7, '2026-12-14', 55, 20);
INSERT INTO abaPalEtiApplikatorPalettenChargen (Mandant, ApplikatorID, Charge, Verfallsdatum) VALUES (1, 1, 'CH2', '2027-06-30');");
            using (var man = fx.OpenMandant(db))
            {
                new ApplicatorJob(man).Execute();
                using (var c = Open(db))
                {
                    // The batch is filed under article A100, variant 0, rather than under the EAN,
                    // and it is the only batch row.
                    Assert.Equal(1, c.ExecuteScalar<int>("select count(*) from KHKChargen where Artikel = 'A100' and AuspraegungID = 0 and Charge = 'CH2'"));
                    Assert.Equal(1, c.ExecuteScalar<int>("select count(*) from KHKChargen"));
                }
            }
        }

        [Fact]
        public void ScannedPalletOfAnUnknownOrderIsMarkedFailedAndNotRetried()
        {
            var db = CreatePalettenDatabase();
            // A pallet that is already printed and scanned, pointing at order 999; the seed holds
            // only order 55.
            fx.Run(db, @"INSERT INTO abaPaletten (Mandant, PalID, Versandeinheit, BelegJahr, LagerplatzID, ProdAuftragNr, GedrucktDatum, GescanntDatum) VALUES (1, 1, 100, 2026, 7, 999, '2026-12-14', '2026-12-14');
INSERT INTO abaPalettenPos (Mandant, Versandeinheit, Belegjahr, StID, PalPosID, PalID, Position, Artikelnummer, Menge, MengeBasis) VALUES (1, 100, 2026, 1, 1, 1, 1, 'A100', 5, 5);");
            using (var man = fx.OpenMandant(db))
            {
                // Running the job twice shows that the failed pallet is not picked up again: the
                // error flag stays set, IstScanVerarbeitet stays 0 and no report is written.
                new VerarbeitenJobPpsGesFm(man).Execute();
                new VerarbeitenJobPpsGesFm(man).Execute();
                using (var c = Open(db))
                {
                    Assert.Contains("999", c.ExecuteScalar<string>("select ScanVerarbeitetMeldung from abaPaletten where PalID = 1 and IstScanVerarbeitetFehler <> 0 and IstScanVerarbeitet = 0"));
                    Assert.Equal(0, c.ExecuteScalar<int>("select count(*) from KHKPpsRueckmeldungen"));
                }
            }
        }
    
        [Fact]
        public void ApplicatorImportRefusesToRunWhileAnotherImportHoldsItsSemaphore()
        {
            var db = CreatePalettenDatabase();
            fx.Run(db, "INSERT INTO abaPalEtiApplikatorPaletten (Mandant, MaschinenNr, Artikelnummer, PlatzID, Menge) VALUES (1, 'M1', 'A100', 7, 1)");
            using (var man = fx.OpenMandant(db))
            {
                // Holds the job's own semaphore name in Instant mode for the duration of the using
                // statement, so the import throws OfficeLineException instead of waiting.
                using (man.MultiUserServiceMain.AquireSemaphore(ApplicatorJob.SemaNameApplicatorImport, "", Sagede.Core.MultiUser.SemaphoreLockMode.Instant))
                    Assert.Throws<Sagede.OfficeLine.Shared.OfficeLineException>(() => new ApplicatorJob(man).Execute());
                // The refused run imported nothing.
                using (var c = Open(db))
                    Assert.Equal(0, c.ExecuteScalar<int>("select count(*) from abaPaletten"));
                // Once the semaphore is released, the same record imports, showing that the
                // refusal left it untouched.
                new ApplicatorJob(man).Execute();
                using (var c = Open(db))
                    Assert.Equal(1, c.ExecuteScalar<int>("select count(*) from abaPaletten"));
            }
        }
    }
}
