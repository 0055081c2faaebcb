/*
 * Calls the zentrale SOAP operations through the shared host's channel and checks the results
 * against the MDEMuster rows, the host's log file and its IN folder. Rows inserted into Buchung
 * use separate ID ranges, 10–12 in one test and 20–31 in another, so the tests can share the
 * database.
 */
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using belnetor.MDE.BelegeTools;
using Xunit;

namespace MdeSync.Tests
{
    /// <summary>The SOAP operations of ZentraleService as 051 calls them, against the running 008 host.</summary>
    [Collection("MdeSync")]
    public class ZentraleServiceTests
    {
        /// <summary>
        /// xUnit injects the shared collection fixture into each instance of this class.
        /// </summary>
        readonly MdeSyncHost _host;

        public ZentraleServiceTests(MdeSyncHost host)
        {
            _host = host;
        }

        [Fact]
        public void GetServerVersion_GivesTheFourPartVersion()
        {
            Assert.Matches(@"^Version \d+\.\d+\.\d+\.\d+$", _host.Zentrale().GetServerVersion());
        }

        [Fact]
        public void GetAliasList_GivesTheDatabasesOfAbaMdeSyncConfig()
        {
            // The expected values are the database names, not the alias names.
            Assert.Equal(new[] { "MDEMuster", "MDEZweit" }, _host.Zentrale().GetAliasList().OrderBy(a => a));
        }

        [Fact]
        public void ExecuteSql_CountsRows_AndABadStatementRollsBackAndGivesMinusOne()
        {
            var zentrale = _host.Zentrale();

            // Two statements in one call report the summed row count of 2.
            Assert.Equal(2, zentrale.ExecuteSql("MDEMuster", "INSERT INTO Buchung (ID, Text) VALUES (10, 'a') INSERT INTO Buchung (ID, Text) VALUES (11, 'b')"));
            // The second statement fails, so the insert of ID 12 is rolled back and -1 is
            // returned; the count below confirms that only 10 and 11 exist.
            Assert.Equal(-1, zentrale.ExecuteSql("MDEMuster", "INSERT INTO Buchung (ID, Text) VALUES (12, 'c') UPDATE GibtEsNicht SET X = 1"));

            Assert.Equal(2, System.Convert.ToInt32(_host.Scalar("MDEMuster", "SELECT COUNT(*) FROM Buchung WHERE ID IN (10, 11, 12)")));
            // The failing statement is written to LOG/log.log in the host folder.
            Assert.Contains("UPDATE GibtEsNicht", File.ReadAllText(Path.Combine(_host.Folder, "LOG", "log.log")));
        }

        [Fact]
        public void GetDataTableAndGetDataSet_GiveTheRowsAsGzippedXml_OrNullForABadQuery()
        {
            var zentrale = _host.Zentrale();
            const string query = "SELECT ID, Name FROM Artikel WHERE Mandant = 1 ORDER BY ID";

            var table = new DataTable();
            // Results come back as gzip-compressed XML, so Compressor.Decompress runs before
            // ReadXml.
            table.ReadXml(new MemoryStream(Compressor.Decompress(zentrale.GetDataTable("MDEMuster", query, "Artikel"))));
            var set = new DataSet();
            set.ReadXml(new MemoryStream(Compressor.Decompress(zentrale.GetDataSet("MDEMuster", query, "Artikel"))));

            Assert.Equal(new[] { "Schraube", "Mutter 'M8'", "Scheibe" }, table.Rows.Cast<DataRow>().Select(r => (string)r["Name"]));
            Assert.Equal(3, set.Tables["Artikel"].Rows.Count);
            // A bad query returns null instead of raising a fault.
            Assert.Null(zentrale.GetDataTable("MDEMuster", "SELECT Nichts FROM GibtEsNicht", "x"));
        }

        [Fact]
        public void ExecuteSp_GivesTheProcedureResultAsGzippedXml()
        {
            var set = new DataSet();
            set.ReadXml(new MemoryStream(Compressor.Decompress(_host.Zentrale().ExecuteSp("MDEMuster", "abaMDEsp_getScriptCreateIndexes"))));

            // The procedure returns one CREATE INDEX statement per named index, and there is just
            // one here.
            Assert.Equal("CREATE INDEX [IX_Artikel_Name] ON [Artikel] ([Name])", (string)set.Tables[0].Rows.Cast<DataRow>().Single()["index"]);
        }

        [Fact]
        public void UploadSql_ReplaysTheDeviceFileInOneTransaction()
        {
            var zentrale = _host.Zentrale();
            // Each statement ends with CRLF, as lines in a device file do.
            byte[] good = Encoding.UTF8.GetBytes("INSERT INTO Buchung (ID, Text) VALUES (20, 'x') \r\nINSERT INTO Buchung (ID, Text) VALUES (21, 'y') \r\n");
            byte[] bad = Encoding.UTF8.GetBytes("INSERT INTO Buchung (ID, Text) VALUES (30, 'z') \r\nINSERT INTO GibtEsNicht (ID) VALUES (1) \r\n");

            // The third argument is the uncompressed length of the payload.
            Assert.Equal(2, zentrale.UploadSql("MDEMuster", "M1.sql", good.Length, Compressor.Compress(good)));
            Assert.Equal(-1, zentrale.UploadSql("MDEMuster", "M1.sql", bad.Length, Compressor.Compress(bad)));

            // IDs 20 to 31 cover both payloads, and OfType<string> drops the nulls for missing
            // IDs, so only x and y remain: ID 30 was rolled back.
            Assert.Equal("x,y", string.Join(",", Enumerable.Range(20, 12).Select(id => _host.Scalar("MDEMuster", "SELECT Text FROM Buchung WHERE ID = @p0", id)).OfType<string>()));
            // The uploaded file is not left under IN/MDEMuster afterwards.
            Assert.False(File.Exists(Path.Combine(_host.Folder, "IN", "MDEMuster", "M1.sql")));
        }
    }
}
