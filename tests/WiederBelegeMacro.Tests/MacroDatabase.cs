/*
 * Provides one SQL server and company database per test class. The constructor starts the server,
 * creates database WiederBelege, runs every script in Sql/Tables and then three named table
 * scripts, and signs in a session with company 1 that tests pass to the macro code. Execute and
 * Row open a new connection per call and bind their values as @p0, @p1 and so on through Command.
 * Dispose releases the company, the session and pooled connections before stopping the server.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Sagede.OfficeLine.Engine;
using Sagede.Shared.Tools;

namespace WiederBelegeMacro.Tests
{
    /// <summary>
    /// The SQL Server stand-in in this process with one company database holding the host's tables
    /// and the recurring documents' tables; a signed-in company of it.
    /// </summary>
    public sealed class MacroDatabase : IDisposable
    {
        private readonly SqlServerStandIn.Server _server;
        private readonly Session _session;
        public readonly Mandant Mandant;

        public MacroDatabase()
        {
            _server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "wiederbelege-macro-" + Guid.NewGuid().ToString("N")));
            // Puts this server's address into the process environment before the session below is
            // created.
            Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," + _server.Port);
            Execute("master", "CREATE DATABASE WiederBelege");
            string folder = Path.GetDirectoryName(typeof(MacroDatabase).Assembly.Location);
            foreach (string script in Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(new[] { "abaVkBelegeDatum", "abaEkBelegeDatum", "abaTmpBelegeFehler" }.Select(t => Path.Combine(folder, "Sql", t + ".sql"))))
                Execute("WiederBelege", File.ReadAllText(script));
            _session = ApplicationEngine.CreateSession("WiederBelege", ApplicationToken.Abf, null, new NamePasswordCredential("Sage", ""), SessionBehavior.None);
            Mandant = _session.CreateMandant(1);
        }

        /// <summary>Runs the SQL; values go as parameters @p0, @p1, ...</summary>
        public void Execute(string database, string sql, params object[] values)
        {
            using (var c = new SqlConnection(_server.ConnectionString(database)))
            {
                c.Open();
                using (var cmd = Command(sql, c, values))
                    cmd.ExecuteNonQuery();
            }
        }

        public object[] Row(string sql, params object[] values)
        {
            using (var c = new SqlConnection(_server.ConnectionString("WiederBelege")))
            {
                c.Open();
                using (var cmd = Command(sql, c, values))
                using (var r = cmd.ExecuteReader())
                {
                    // Only the first row is returned, as an array of its column values in query
                    // order; SQL nulls come back as DBNull.
                    r.Read();
                    var row = new object[r.FieldCount];
                    r.GetValues(row);
                    return row;
                }
            }
        }

        private static SqlCommand Command(string sql, SqlConnection c, object[] values)
        {
            var cmd = new SqlCommand(sql, c);
            for (int i = 0; i < values.Length; i++)
                cmd.Parameters.AddWithValue("@p" + i, values[i]);
            return cmd;
        }

        public void Dispose()
        {
            Mandant.Dispose();
            _session.Dispose();
            // Closes pooled connections to the server before it is disposed.
            SqlConnection.ClearAllPools();
            _server.Dispose();
        }
    }
}
