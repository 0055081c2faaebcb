using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Sagede.OfficeLine.Engine;
using Sagede.Shared.Tools;
using Xunit;

namespace Sage100.Tests
{
    /// <summary>
    /// The SQL Server stand-in in this process; the host stand-in is pointed at it (SAGEDE_SQLSERVER).
    /// </summary>
    public class SqlServerFixture : IDisposable
    {
        public SqlServerStandIn.Server Server { get; }

        public SqlServerFixture()
        {
            // Port 0 is passed to Start, and the port actually used is read back from Server.Port.
            Server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "sage100-tests-" + Guid.NewGuid().ToString("N")));
            // Set in the constructor, before any OpenMandant call, so that every session finds the
            // server.
            Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," + Server.Port);
        }

        /// <summary>
        /// A new database with the scripts of the output's Sql folder (host tables and own scripts).
        /// </summary>
        public string CreateDatabase()
        {
            // "T" plus 8 hex characters: a name that starts with a letter and can go into CREATE
            // DATABASE unquoted.
            var name = "T" + Guid.NewGuid().ToString("N").Substring(0, 8);
            Run("master", "CREATE DATABASE " + name);
            var dir = Path.Combine(Path.GetDirectoryName(typeof(SqlServerFixture).Assembly.Location), "Sql");
            // Scripts are sorted by full path, subfolders included, so they always run in the same
            // order.
            foreach (var file in Directory.GetFiles(dir, "*.sql", SearchOption.AllDirectories).OrderBy(f => f))
                Run(name, File.ReadAllText(file));
            return name;
        }

        public void Run(string database, string sql)
        {
            using (var c = new SqlConnection(Server.ConnectionString(database)))
            {
                c.Open();
                // GO is a client-side separator, not T-SQL, so the text is split on lines holding
                // only GO, in any case. For example, "A\nGO\nB" runs as two batches; blank pieces
                // are dropped.
                foreach (var batch in Regex.Split(sql, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(b => b.Trim() != ""))
                    using (var cmd = new SqlCommand(batch, c))
                        cmd.ExecuteNonQuery();
            }
        }

        public Mandant OpenMandant(string database, short manId = 1)
        {
            // manId defaults to 1, which matches the Mandant = 1 rows that the tests insert.
            return ApplicationEngine.CreateSession(database, ApplicationToken.Abf, null, new NamePasswordCredential("sa", "x"), SessionBehavior.None).CreateMandant(manId);
        }

        public void Dispose()
        {
            // Pools are cleared first so that no pooled connection is left pointing at the stopped
            // server.
            SqlConnection.ClearAllPools();
            Server.Dispose();
        }
    }

    /// <summary>
    /// xUnit creates one SqlServerFixture for all classes in this collection and does not run those
    /// classes in parallel.
    /// </summary>
    [CollectionDefinition("SQL Server stand-in")]
    public class SqlServerCollection : ICollectionFixture<SqlServerFixture>
    {
    }
}
