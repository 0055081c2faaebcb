using System;
using System.Data.SqlServerCe;
using System.IO;

namespace MdeDevice.Tests
{
    /// <summary>
    /// A working folder for one test: the app reads and writes its settings, DML and log files in
    /// the current directory, so each test runs in its own folder (tests run one after another).
    /// </summary>
    public sealed class DeviceFolder : IDisposable
    {
        private readonly string _previous = Directory.GetCurrentDirectory();

        public DeviceFolder()
        {
            Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "mde-test-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path);
            Directory.SetCurrentDirectory(Path);
        }

        public string Path { get; private set; }

        /// <summary>Creates a local database file from a script of Data/ (statements end with ';').</summary>
        public string CreateDatabase(string fileName, string script)
        {
            string file = System.IO.Path.Combine(Path, fileName);
            string connection = "Data Source=" + file;
            using (SqlCeEngine engine = new SqlCeEngine(connection)) engine.CreateDatabase();
            string sql = File.ReadAllText(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(DeviceFolder).Assembly.Location), "Data", script));
            using (SqlCeConnection con = new SqlCeConnection(connection))
            {
                con.Open();
                foreach (string statement in sql.Split(';'))
                {
                    string text = string.Join("\n", Array.FindAll(statement.Split('\n'), l => !l.TrimStart().StartsWith("--"))).Trim();
                    if (text.Length == 0) continue;
                    using (SqlCeCommand cmd = new SqlCeCommand(text, con)) cmd.ExecuteNonQuery();
                }
            }
            return file;
        }

        public void Dispose()
        {
            Directory.SetCurrentDirectory(_previous);
            try { Directory.Delete(Path, true); } catch (IOException) { }
        }
    }
}
