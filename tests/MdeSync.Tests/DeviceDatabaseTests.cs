/*
 * Checks the device databases that the zentrale service writes as zip files and serves through the
 * file transfer URL, and the belegservice's list of open headers, all against the shared MdeSync
 * host and its seeded MDEMuster rows. Each create call must return the zip name. Read then
 * downloads that zip, unzips it and queries the single SQLite database inside.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml.Linq;
using Ionic.Zip;
using Xunit;

namespace MdeSync.Tests
{
    /// <summary>Device databases built by ZentraleService, fetched from FileTransferService; and BelegService.</summary>
    [Collection("MdeSync")]
    public class DeviceDatabaseTests
    {
        /// <summary>
        /// xUnit injects the shared collection fixture into each instance of this class.
        /// </summary>
        readonly MdeSyncHost _host;

        public DeviceDatabaseTests(MdeSyncHost host)
        {
            _host = host;
        }

        /// <summary>Downloads OUT\&lt;zip&gt; as 051 does, unzips it and reads one query's first column.</summary>
        List<string> Read(string zipName, string query)
        {
            // Each call uses a fresh folder, so repeated reads of the same zip do not collide.
            string folder = Path.Combine(_host.Folder, "device-" + Guid.NewGuid().ToString("N"));
            using (var web = new WebClient())
            using (var zip = ZipFile.Read(new MemoryStream(web.DownloadData(_host.FileUrl + "/database=" + zipName))))
                zip.ExtractAll(folder);
            // Single throws unless the zip held exactly one file.
            string file = Directory.GetFiles(folder).Single();
            var values = new List<string>();
            // FailIfMissing makes a wrong path fail on open instead of creating an empty database.
            using (var con = new SQLiteConnection("Data Source=" + file + ";FailIfMissing=True"))
            using (var cmd = new SQLiteCommand(query, con))
            {
                con.Open();
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                        values.Add(reader.GetValue(0).ToString());
            }
            return values;
        }

        [Fact]
        public void CreateSQLiteDB_CopiesTheSyncTablesWithTheOnlineOrOfflineFilter()
        {
            var zentrale = _host.Zentrale();

            // true and false choose the online and the offline filter: L1 gets the Mandant 1 rows
            // and L2 only the Mandant 2 row Fremd.
            Assert.Equal("L1.zip", zentrale.CreateSQLiteDB("L1", "MDEMuster", true));
            Assert.Equal("L2.zip", zentrale.CreateSQLiteDB("L2", "MDEMuster", false));

            Assert.Equal(new[] { "Schraube", "Mutter 'M8'", "Scheibe" }, Read("L1.zip", "SELECT Name FROM Artikel ORDER BY ID"));
            Assert.Equal(new[] { "1.5" }, Read("L1.zip", "SELECT Preis FROM Artikel WHERE ID = 1"));
            // Only the 'mde' entries of abaSysSyncTables are copied; the optional Fehlt table,
            // which does not exist, is passed over, and the 'pc' table Buchung is left out.
            Assert.Equal(new[] { "Artikel", "abaMdeBrowserFields", "Lager" }, Read("L1.zip", "SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY rowid"));
            // 65 rows whose Nr sum is 65·66/2 = 2145, which proves that the rows beyond the first
            // copy batch arrived.
            Assert.Equal(new[] { "65", "2145" }, Read("L1.zip", "SELECT COUNT(*) FROM Lager UNION ALL SELECT SUM(Nr) FROM Lager"));
            // sql IS NOT NULL drops SQLite's automatic indexes, so only the copied named index is
            // counted.
            Assert.Equal(new[] { "IX_Artikel_Name" }, Read("L1.zip", "SELECT name FROM sqlite_master WHERE type = 'index' AND sql IS NOT NULL"));
            Assert.Equal(new[] { "3" }, Read("L1.zip", "SELECT COUNT(*) FROM abaMdeBrowserFields"));
            Assert.Equal(new[] { "Fremd" }, Read("L2.zip", "SELECT Name FROM Artikel"));
        }

        [Fact]
        public void CreateSqlCeDBAndGenerateSqlCeDB_BuildTheCompactDatabase()
        {
            var zentrale = _host.Zentrale();

            Assert.Equal("C1.zip", zentrale.CreateSqlCeDB("C1", "MDEMuster", false));
            Assert.Equal("C2.zip", zentrale.GenerateSqlCeDB("C2", "MDEMuster"));

            Assert.Equal(new[] { "Fremd" }, Read("C1.zip", "SELECT Name FROM Artikel"));
            Assert.Equal(new[] { "Schraube", "Mutter 'M8'", "Scheibe" }, Read("C2.zip", "SELECT Name FROM Artikel ORDER BY ID"));
            Assert.Equal(new[] { "65" }, Read("C2.zip", "SELECT COUNT(*) FROM Lager"));
            // Unlike L1, the C2 database also carries PK_Artikel as a named index.
            Assert.Equal(new[] { "IX_Artikel_Name", "PK_Artikel" }, Read("C2.zip", "SELECT name FROM sqlite_master WHERE type = 'index' AND tbl_name = 'Artikel' ORDER BY name"));
        }

        [Fact]
        public void OpenSollBelegkoepfe_ListsTheMandantsFreeOrOwnHeaders_AndFailsForAnUnknownBrowser()
        {
            // The DataContract XML namespace of the service's response types.
            XNamespace ns = "http://schemas.datacontract.org/2004/07/belnetor.MDE.BelegeServices";
            string xml;
            using (var web = new WebClient())
                xml = web.DownloadString(_host.BelegUrl + "/opensollbelegkoepfe?mandant=1&machine=M1&browserId=7");
            var koepfe = XDocument.Parse(xml).Root.Elements(ns + "SollBelegkopf")
                .Select(k => k.Element(ns + "MdeBelID").Value + ":" + string.Join("|", k.Element(ns + "Data").Elements().Select(d => d.Value)));

            // Of the four Artikel rows, row 3 is held by M3 and row 4 belongs to Mandant 2, so for
            // M1 only the free header 101 and header 102, whose list includes M1, remain.
            Assert.Equal(new[] { "101:Schraube", "102:Mutter 'M8'" }, koepfe.OrderBy(k => k));
            using (var web = new WebClient())
                Assert.Throws<WebException>(() => web.DownloadString(_host.BelegUrl + "/opensollbelegkoepfe?mandant=1&machine=M1&browserId=99"));
        }
    }
}
