/*
 * Builds the environment for the MdeSync tests. It starts a SQL server with the MDEGlobal,
 * MDEMuster and MDEZweit databases, seeds them from the SqlFiles scripts and fixed rows, and
 * launches the console host under mono from a copied folder with a rewritten config. The
 * constructor blocks until the host prints its zentraleservice address, so tests can call the URLs
 * at once. Execute and Scalar give tests parameterized SQL access and Zentrale opens a SOAP
 * channel. Dispose stops the host through its standard input before disposing the server and
 * deleting the folder.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Text.RegularExpressions;
using System.Threading;
using belnetor.MDE.BelegeServices;
using SqlServerStandIn;
using Xunit;

namespace MdeSync.Tests
{
    /// <summary>
    /// The SQL Server stand-in with the service database (MDEGlobal) and one MDE database (MDEMuster) made
    /// from the SqlFiles scripts plus the tests' rows, and the 008 console host started with mono on a copy
    /// of its folder whose config points at them.
    /// </summary>
    public sealed class MdeSyncHost : IDisposable
    {
        /// <summary>
        /// A per-instance temp folder that holds the server data and the host copy; Dispose deletes
        /// it.
        /// </summary>
        public readonly string Folder;
        public readonly string ZentraleUrl, FileUrl, BelegUrl;
        readonly Server _server;
        readonly Process _host;

        public MdeSyncHost()
        {
            string bin = Path.GetDirectoryName(typeof(MdeSyncHost).Assembly.Location);
            Folder = Path.Combine(Path.GetTempPath(), "mdesync-" + Guid.NewGuid().ToString("N"));
            // The config rewrite below reads the port from _server.Port, not from this argument.
            _server = Server.Start(0, Path.Combine(Folder, "data"));
            foreach (string database in new[] { "MDEGlobal", "MDEMuster", "MDEZweit" })
                Execute("master", "CREATE DATABASE " + database);

            // The scripts run first because the inserts below fill tables they create, such as
            // abaMdeSyncConfig, abaSysSyncTables and the browser tables.
            RunScript("MDEGlobal", Path.Combine(bin, "SqlFiles", "abaMdeSyncConfig.sql"));
            RunScript("MDEMuster", Path.Combine(bin, "SqlFiles", "abaSync_abaMdeBelegerfassungCE35.sql"));
            // MDEZweit is listed as an alias but gets no tables.
            Execute("MDEGlobal", "INSERT INTO abaMdeSyncConfig (Alias, ServerName, DatenbankName) VALUES ('Muster', '127.0.0.1', 'MDEMuster'), ('Zweit', '127.0.0.1', 'MDEZweit')");
            Execute("MDEMuster", @"CREATE TABLE Artikel (ID int NOT NULL, Name nvarchar(50) NULL, Preis numeric(18,2) NULL, Geaendert datetime NULL,
                Mandant smallint NOT NULL, InBearbeitung nvarchar(50) NULL, MachineId nvarchar(20) NOT NULL, MdeBelId int NOT NULL, CONSTRAINT PK_Artikel PRIMARY KEY (ID))");
            Execute("MDEMuster", "CREATE INDEX IX_Artikel_Name ON Artikel (Name)");
            // The doubled quote stores the name Mutter 'M8', which checks that quoting survives
            // the copies.
            Execute("MDEMuster", @"INSERT INTO Artikel (ID, Name, Preis, Geaendert, Mandant, InBearbeitung, MachineId, MdeBelId) VALUES
                (1, 'Schraube', 1.50, '2026-12-01 10:00:00', 1, '', 'M1', 101), (2, 'Mutter ''M8''', 0.25, NULL, 1, 'M1,M2', 'M1', 102),
                (3, 'Scheibe', NULL, NULL, 1, 'M3', 'M3', 103), (4, 'Fremd', 9.99, NULL, 2, '', 'M1', 104)");
            Execute("MDEMuster", "CREATE TABLE Buchung (ID int NOT NULL, Text nvarchar(50) NULL)");
            // More rows than one batch of the SQLite copy (6 rows per INSERT, 10 INSERTs per round).
            Execute("MDEMuster", "CREATE TABLE Lager (Nr int NOT NULL, Name nvarchar(20) NULL)");
            // 65 rows is one full round of 60 (10 INSERTs of 6 rows) plus a second round with 5
            // rows in one short INSERT.
            foreach (int i in Enumerable.Range(1, 65)) Execute("MDEMuster", "INSERT INTO Lager (Nr, Name) VALUES (@p0, @p1)", i, "L" + i);
            // The entries cover a table with online and offline filters, unfiltered tables, an
            // optional table Fehlt that is never created, and a table for another app.
            Execute("MDEMuster", @"INSERT INTO abaSysSyncTables (app, article, join_filterclause, filterclause, filterclauseOffline, is_optional_article) VALUES
                ('mde', 'Artikel', NULL, 'WHERE Artikel.Mandant = 1', 'WHERE Artikel.Mandant = 2', 0),
                ('mde', 'abaMdeBrowserFields', NULL, NULL, NULL, 0), ('mde', 'Lager', NULL, NULL, NULL, 0), ('mde', 'Fehlt', NULL, NULL, NULL, 1), ('pc', 'Buchung', NULL, NULL, NULL, 0)");
            Execute("MDEMuster", "INSERT INTO abaMdeBrowser (ID, [Table]) VALUES (7, 'Artikel')");
            // Browser 7 reads Artikel and shows three of its columns.
            Execute("MDEMuster", @"INSERT INTO abaMdeBrowserFields (ID, [INDEX], FieldName, Caption, Datatype, ColumnWidth, Alignment) VALUES
                (7, 1, 'MachineId', 'Gerät', 8, 40, 0), (7, 2, 'MdeBelId', 'Beleg', 3, 40, 1), (7, 3, 'Name', 'Artikel', 8, 100, 0)");

            // 008's folder with its config pointed at the stand-in and at free ports.
            CopyFolder(Path.Combine(bin, "host"), Folder);
            // FreePort releases each port before returning, and the host binds it later.
            string zentralePort = FreePort(), webPort = FreePort();
            string configFile = Path.Combine(Folder, "belnetor.MDE.ConsoleHost.exe.config");
            // Each Replace must match the copied config's text exactly; a pattern that is not
            // found leaves the old address in place.
            string config = File.ReadAllText(configFile).Replace("127.0.0.1,14330", "127.0.0.1," + _server.Port)
                .Replace("127.0.0.1:8002", "127.0.0.1:" + zentralePort).Replace("127.0.0.1:8001", "127.0.0.1:" + webPort);
            File.WriteAllText(configFile, config);
            ZentraleUrl = "http://127.0.0.1:" + zentralePort + "/belnetor/mde/zentraleservice";
            FileUrl = "http://127.0.0.1:" + webPort + "/mde/filetransferservice";
            BelegUrl = "http://127.0.0.1:" + webPort + "/mde/belegservice";

            var start = new ProcessStartInfo("mono", "belnetor.MDE.ConsoleHost.exe")
            {
                WorkingDirectory = Folder, UseShellExecute = false,
                // The host runs until a line arrives on its input.
                RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true,
            };
            // MONO_IOMAP=all makes mono map path case and backslashes, so Windows-style paths used
            // by the host resolve.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            _host = Process.Start(start);
            // The empty handler drains stderr asynchronously, so a full pipe cannot stall the
            // host.
            _host.ErrorDataReceived += (s, e) => { };
            _host.BeginErrorReadLine();
            string line;
            // Reads stdout until the zentraleservice line appears; null means the host closed its
            // output first.
            while ((line = _host.StandardOutput.ReadLine()) != null && !line.Contains("/belnetor/mde/zentraleservice"))
            {
            }
            Assert.True(line != null, "the console host ended before opening its services");
        }

        public IZentraleService Zentrale()
        {
            // 1 << 26 is a 64 MiB limit, and with maximal reader quotas large gzipped results can
            // be received.
            var binding = new BasicHttpBinding { MaxReceivedMessageSize = 1 << 26, ReaderQuotas = System.Xml.XmlDictionaryReaderQuotas.Max };
            // Each call creates a new factory and channel.
            return new ChannelFactory<IZentraleService>(binding, new EndpointAddress(ZentraleUrl)).CreateChannel();
        }

        public string ConnectionString(string database) => _server.ConnectionString(database);

        public int Execute(string database, string sql, params object[] values)
        {
            using (var con = new SqlConnection(_server.ConnectionString(database)))
            using (var cmd = new SqlCommand(sql, con))
            {
                // Values bind by position as @p0, @p1 and so on, matching the names used in the
                // SQL text.
                cmd.Parameters.AddRange(values.Select((v, i) => new SqlParameter("@p" + i, v)).ToArray());
                con.Open();
                return cmd.ExecuteNonQuery();
            }
        }

        public object Scalar(string database, string sql, params object[] values)
        {
            using (var con = new SqlConnection(_server.ConnectionString(database)))
            using (var cmd = new SqlCommand(sql, con))
            {
                cmd.Parameters.AddRange(values.Select((v, i) => new SqlParameter("@p" + i, v)).ToArray());
                con.Open();
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>Runs a script in batches split at GO lines, as 053 does.</summary>
        void RunScript(string database, string file)
        {
            // Multiline mode lets ^ and $ match a line holding only GO, in any case and with
            // surrounding whitespace; empty batches are skipped.
            foreach (string batch in Regex.Split(File.ReadAllText(file), @"^\s*go\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                if (batch.Trim().Length > 0)
                    Execute(database, batch);
        }

        static string FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            // The port is read while the listener is still bound.
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port.ToString();
        }

        static void CopyFolder(string from, string to)
        {
            // Directories are created first so every file copy has its target folder; Replace
            // turns the source prefix into the target path.
            foreach (string dir in Directory.GetDirectories(from, "*", SearchOption.AllDirectories))
                Directory.CreateDirectory(dir.Replace(from, to));
            foreach (string file in Directory.GetFiles(from, "*", SearchOption.AllDirectories))
                File.Copy(file, file.Replace(from, to), true);
        }

        public void Dispose()
        {
            // An empty line on stdin ends the host; if it has not exited after 10 seconds, it is
            // killed.
            if (!_host.HasExited)
            {
                _host.StandardInput.WriteLine();
                if (!_host.WaitForExit(10000))
                    _host.Kill();
            }
            // Pooled connections are closed before the server they point at is disposed.
            SqlConnection.ClearAllPools();
            _server.Dispose();
            // An IOException while deleting the folder is ignored.
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// Binds the name "MdeSync" to one MdeSyncHost that xUnit creates once for all classes in that
    /// collection and disposes after them.
    /// </summary>
    [CollectionDefinition("MdeSync")]
    public class MdeSyncCollection : ICollectionFixture<MdeSyncHost>
    {
    }
}
