/*
 * Runs the three scale jobs in order against one database and one temp folder. UploadVerpackVJob
 * writes each order as an XML file, ImportVerpackVJob reads the statistics XML files and archives
 * them, and PrintWiegescheinJob prints the slips. Every job runs twice, to show that the second
 * run finds nothing left to do.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Xml.Linq;
using belnetor.Sage100.Waage.Jobs;
using Dapper;
using Xunit;

namespace Sage100.Tests
{
    /// <summary>
    /// 016's jobs: orders go to the scale once, its statistics come back, each gets one slip.
    /// </summary>
    [Collection("SQL Server stand-in")]
    public class WaageJobTests
    {
        readonly SqlServerFixture fx;

        public WaageJobTests(SqlServerFixture fx)
        {
            this.fx = fx;
        }

        [Fact]
        public void OrdersGoToTheScaleOnceAndItsStatisticsComeBackAndArePrintedOnce()
        {
            var db = fx.CreateDatabase();
            fx.Run(db, "INSERT INTO abaVerpackVAuftraege (Mandant, Artikelnummer, Charge, Nennfuellmenge, Tara) VALUES (1, 'A100', 'CH1', 500, 12)");
            var dir = Path.Combine(Path.GetTempPath(), "waage-" + Guid.NewGuid().ToString("N"));
            using (var man = fx.OpenMandant(db))
            {
                // The file is named after the order's ID, giving Auftrag_1.xml.
                new UploadVerpackVJob(man, Path.Combine(dir, "upload"), ".xml").Execute();
                // The second upload targets another folder; if that folder is empty or missing,
                // order 1 was flagged as sent by the first run.
                new UploadVerpackVJob(man, Path.Combine(dir, "upload2"), ".xml").Execute();
                var order = XElement.Load(Path.Combine(dir, "upload", "Auftrag_1.xml"));
                Assert.Equal("CH1", (string)order.Attribute("Charge"));
                Assert.False(Directory.Exists(Path.Combine(dir, "upload2")) && Directory.GetFiles(Path.Combine(dir, "upload2")).Length > 0);

                Directory.CreateDirectory(Path.Combine(dir, "import"));
                // One statistic for AuftragID 1, with a decimal point in Mittelwert.
                File.WriteAllText(Path.Combine(dir, "import", "s1.xml"), "<Statistiken><VerpackVStatistik AuftragID=\"1\" Anzahl=\"120\" Mittelwert=\"503.5\" AnzahlTU1=\"2\" /></Statistiken>");
                new ImportVerpackVJob(man, Path.Combine(dir, "import"), ".xml").Execute();
                // The second import has nothing to read, because the first one moved s1.xml into
                // the Archiv subfolder.
                new ImportVerpackVJob(man, Path.Combine(dir, "import"), ".xml").Execute();
                Assert.True(File.Exists(Path.Combine(dir, "import", "Archiv", "s1.xml")));

                new PrintWiegescheinJob(man).Execute();
                new PrintWiegescheinJob(man).Execute();
                using (var c = new SqlConnection(fx.Server.ConnectionString(db)))
                {
                    // The statistic keeps the source file name in Datei and is flagged IstGedruckt
                    // after printing.
                    Assert.Equal(503.5m, c.ExecuteScalar<decimal>("select Mittelwert from abaVerpackVStatistik where AuftragID = 1 and IstGedruckt <> 0 and Datei = 's1.xml'"));
                    // Two imports and two print runs still leave exactly one row.
                    Assert.Equal(1, c.ExecuteScalar<int>("select count(*) from abaVerpackVStatistik"));
                }
            }
        }
    }
}
