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
            Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", "127.0.0.1," + _server.Port);
            Execute("master", "CREATE DATABASE WiederBelege");
            string folder = Path.GetDirectoryName(typeof(MacroDatabase).Assembly.Location);
            foreach (string script in Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(new[] { "abaVkBelegeDatum", "abaEkBelegeDatum", "abaTmpBelegeFehler" }.Select(t => Path.Combine(folder, "Sql", t + ".sql"))))
                Execute("WiederBelege", File.ReadAllText(script));
            _session = ApplicationEngine.CreateSession("WiederBelege", ApplicationToken.Abf, null, new NamePasswordCredential("Sage", ""), SessionBehavior.None);
            Mandant = _session.CreateMandant(1);
        }

        public void Execute(string database, string sql)
        {
            using (var c = new SqlConnection(_server.ConnectionString(database)))
            {
                c.Open();
                using (var cmd = new SqlCommand(sql, c))
                    cmd.ExecuteNonQuery();
            }
        }

        public object[] Row(string sql)
        {
            using (var c = new SqlConnection(_server.ConnectionString("WiederBelege")))
            {
                c.Open();
                using (var cmd = new SqlCommand(sql, c))
                using (var r = cmd.ExecuteReader())
                {
                    r.Read();
                    var values = new object[r.FieldCount];
                    r.GetValues(values);
                    return values;
                }
            }
        }

        public void Dispose()
        {
            Mandant.Dispose();
            _session.Dispose();
            SqlConnection.ClearAllPools();
            _server.Dispose();
        }
    }
}
