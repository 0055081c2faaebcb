using System;
using System.Data.SqlServerCe;
using System.IO;
using System.Text.RegularExpressions;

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

        /// <summary>Creates a local database file from scripts of Data/ (statements end with ';' at the end of a line).</summary>
        public string CreateDatabase(string fileName, params string[] scripts)
        {
            string file = System.IO.Path.Combine(Path, fileName);
            string connection = "Data Source=" + file;
            using (SqlCeEngine engine = new SqlCeEngine(connection)) engine.CreateDatabase();
            using (SqlCeConnection con = new SqlCeConnection(connection))
            {
                con.Open();
                foreach (string script in scripts)
                foreach (string statement in Regex.Split(File.ReadAllText(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(DeviceFolder).Assembly.Location), "Data", script)), @";\s*$", RegexOptions.Multiline))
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
