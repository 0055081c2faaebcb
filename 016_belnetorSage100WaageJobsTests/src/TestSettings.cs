using System;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace belnetor.Sage100 {
  /// <summary>
  /// Where the Sage 100 MSTest projects (016, 017, 019) run: the SQL Server (appSetting SqlServer;
  /// unset, the SQL Server stand-in is started in this process with the databases of the appSetting
  /// StandInDatabases, each made from the output's Sql scripts, then its TestData scripts) and the
  /// scale's folders (appSettings ImportFolder/UploadFolder, else below the temp folder).
  /// </summary>
  public static class TestSettings {
    static readonly Lazy<string> sqlServer = new Lazy<string>(StartSqlServer);

    public static string SqlServer => ConfigurationManager.AppSettings["SqlServer"] ?? sqlServer.Value;
    public static string ImportFolder => ConfigurationManager.AppSettings["ImportFolder"] ?? Path.Combine(Path.GetTempPath(), "Waage");
    public static string UploadFolder => ConfigurationManager.AppSettings["UploadFolder"] ?? Path.Combine(Path.GetTempPath(), "Waage", "WaageUpload");

    static string StartSqlServer() {
      var server = SqlServerStandIn.Server.Start(0, Path.Combine(Path.GetTempPath(), "sage100-mstest-" + Guid.NewGuid().ToString("N")));
      var address = "127.0.0.1," + server.Port;
      Environment.SetEnvironmentVariable("SAGEDE_SQLSERVER", address);
      var bin = Path.GetDirectoryName(typeof(TestSettings).Assembly.Location);
      var scripts = Directory.GetFiles(Path.Combine(bin, "Sql"), "*.sql", SearchOption.AllDirectories).OrderBy(f => f).ToList();
      if (Directory.Exists(Path.Combine(bin, "TestData")))
        scripts.AddRange(Directory.GetFiles(Path.Combine(bin, "TestData"), "*.sql").OrderBy(f => f));
      foreach (var db in (ConfigurationManager.AppSettings["StandInDatabases"] ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) {
        Run(server.ConnectionString("master"), "CREATE DATABASE " + db.Trim());
        foreach (var file in scripts)
          Run(server.ConnectionString(db.Trim()), File.ReadAllText(file));
      }
      return address;
    }

    static void Run(string connectionString, string sql) {
      using (var c = new SqlConnection(connectionString)) {
        c.Open();
        foreach (var batch in Regex.Split(sql, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(b => b.Trim() != ""))
          using (var cmd = new SqlCommand(batch, c))
            cmd.ExecuteNonQuery();
      }
    }
  }
}
