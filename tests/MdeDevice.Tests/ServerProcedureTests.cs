/*
 * Holds helpers the other test classes use to build a server database from script files, plus two
 * tests of server procedures the device relies on. RunScript splits a script at lines holding only
 * go and runs each non-empty batch on one connection. Database creates MDE through master, runs
 * the given scripts in order from the test output folder and returns MDE's connection string. The
 * first test checks how ValidateTan and a cleanup procedure treat counters and scans after a
 * rebuild. The second replays a batch insert twice.
 */
using System;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.IO;
using System.Text.RegularExpressions;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>The device against the MDE database in the SQL Server stand-in, made from 053's SqlFiles.</summary>
    [Collection("device folder")]
    public class ServerProcedureTests
    {
        internal static void RunScript(string connectionString, string file)
        {
            using (var con = new SqlConnection(connectionString))
            {
                con.Open();
                // With Multiline, the pattern matches a line holding only go in any letter case,
                // with white space around it, since go separates batches and is not sent itself.
                // Blank pieces, such as the one after a trailing go, are skipped.
                foreach (string batch in Regex.Split(File.ReadAllText(file), @"^\s*go\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                    if (batch.Trim().Length > 0)
                        using (var cmd = new SqlCommand(batch, con)) cmd.ExecuteNonQuery();
            }
        }

        /// <summary>Database MDE on the server, made from scripts of the test output.</summary>
        internal static string Database(Server server, params string[] scripts)
        {
            string bin = Path.GetDirectoryName(typeof(ServerProcedureTests).Assembly.Location);
            // Runs on master because MDE does not exist yet, so one server can get this database
            // only once.
            using (var con = new SqlConnection(server.ConnectionString("master"))) { con.Open(); new SqlCommand("CREATE DATABASE MDE", con).ExecuteNonQuery(); }
            foreach (string script in scripts)
                RunScript(server.ConnectionString("MDE"), Path.Combine(bin, script));
            return server.ConnectionString("MDE");
        }

        /// <summary>
        /// Opens a new connection for every statement; it is also used for statements that return
        /// nothing.
        /// </summary>
        static object Scalar(string connectionString, string sql)
        {
            using (var con = new SqlConnection(connectionString))
            using (var cmd = new SqlCommand(sql, con))
            {
                con.Open();
                return cmd.ExecuteScalar();
            }
        }

        [Fact]
        public void AfterARebuildTheDeviceCountersGoOnAboveTheServers_AndUnsavedScansAreDropped()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string bin = Path.GetDirectoryName(typeof(ServerProcedureTests).Assembly.Location);
                Scalar(server.ConnectionString("master"), "CREATE DATABASE MDE");
                string cs = server.ConnectionString("MDE");
                foreach (string script in new[] { "abaSync_abaMdeBelegerfassungCE35.sql", "abaMdeBelege.sql", "abaMdeGeraetDaten.sql", "abaMDEsp_Geraet.sql" })
                    RunScript(cs, Path.Combine(bin, "SqlFiles", script));

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                string machine = konfigurator.MachineID;
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                db.ExecuteNonQueryCE("CREATE TABLE abaMdeTan (Tabelle NVARCHAR(128) NOT NULL, MachineID NVARCHAR(50) NOT NULL, Tan INT NOT NULL, RowGuid NVARCHAR(40))", false);
                // The device counter for abaMdeSessions is 2, while the server's for the same
                // machine is 7.
                db.ExecuteNonQueryCE("INSERT INTO abaMdeTan (Tabelle, MachineID, Tan) VALUES ('abaMdeSessions', '" + machine + "', 2)", false);
                Scalar(cs, "INSERT INTO abaMdeTan (Tabelle, MachineID, Tan) VALUES ('abaMdeSessions', '" + machine + "', 7)");
                Scalar(cs, "INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID) VALUES (1, '" + machine + "', 1, 10)");
                // Document 10 is saved on the server. Scans exist for 10 and for 11, which has no
                // saved document.
                Scalar(cs, "INSERT INTO abaTmpMDEGescanntePositionen (Mandant, MachineID, MdeBelID, MdeBelPosID, MengeBasis) VALUES (1, '" + machine + "', 10, 1, 5), (1, '" + machine + "', 11, 1, 3)");

                // The test expects the device counter to become 8, one above the server's 7, not
                // the device's own 2.
                db.ValidateTan();
                db.ExecuteNonQueryPublisher("exec abaMDEsp_entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege 1, " + Tools.Str2Sql(machine) + ";");

                using (SqlCeDataReader r = db.ExecuteReader("SELECT Tan FROM abaMdeTan WHERE Tabelle = 'abaMdeSessions'"))
                {
                    Assert.True(r.Read());
                    Assert.Equal(8, Convert.ToInt32(r[0]));
                }
                // STRING_AGG over the remaining rows gives "10", so only the scan of unsaved
                // document 11 was removed.
                Assert.Equal("10", Convert.ToString(Scalar(cs, "SELECT STRING_AGG(CONVERT(nvarchar(10), MdeBelID), ',') FROM abaTmpMDEGescanntePositionen")));
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }

        [Fact]
        public void ANewBatchFromTheDeviceReachesTheArticlesBatchesOnce()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string bin = Path.GetDirectoryName(typeof(ServerProcedureTests).Assembly.Location);
                Scalar(server.ConnectionString("master"), "CREATE DATABASE MDE");
                string cs = server.ConnectionString("MDE");
                // A KHKChargen table with only the columns abaMDEsp_InsertCharge is tested on.
                Scalar(cs, "CREATE TABLE KHKChargen (Mandant smallint NOT NULL, Artikel varchar(20) NOT NULL, AuspraegungID int NOT NULL, Charge varchar(30) NOT NULL, Verfallsdatum datetime NULL)");
                RunScript(cs, Path.Combine(bin, "SqlFiles", "abaMDEsp_Geraet.sql"));
                // the statement as KHKCharge.Save writes it into the DML file, replayed twice
                string replay = "execute('DECLARE @mhd as datetime; SET @mhd = CONVERT(DATETIME, ''06/30/2027 12:00:00 AM'',101); EXEC [abaMDEsp_InsertCharge] 1,''B200'',0,''CH-02'','''',@mhd;')";
                Scalar(cs, replay);
                Scalar(cs, replay);

                // Two replays leave one row, so the procedure adds a batch only once.
                Assert.Equal(1, Convert.ToInt32(Scalar(cs, "SELECT COUNT(*) FROM KHKChargen WHERE Artikel = 'B200' AND Charge = 'CH-02'")));
                Assert.Equal(new DateTime(2027, 6, 30), Convert.ToDateTime(Scalar(cs, "SELECT Verfallsdatum FROM KHKChargen WHERE Charge = 'CH-02'")));
                SqlConnection.ClearAllPools();
            }
        }
    }
}
