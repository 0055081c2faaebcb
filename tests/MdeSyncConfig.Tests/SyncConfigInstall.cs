/*
 * Builds a private copy of the tool's output folder in the temp directory for each test and starts
 * a SqlServerStandIn.Server whose data lives under that copy. It then rewrites the copied
 * console-host config so its SQL address and two HTTP ports point at that server and at free local
 * ports. The constructor creates MDEGlobal, runs the abaMdeSyncConfig script and inserts one alias
 * row per requested database; Execute and Names give tests direct SQL access afterwards.
 * DialogWatcher runs beside it on a WinForms timer, filling the SQL login dialog once and
 * recording and closing message boxes. Dispose must run to restore the working directory, dispose
 * the server and delete the folder.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;
using MDESyncConfig;

namespace MdeSyncConfig.Tests
{
    /// <summary>
    /// The tool's folder as installed beside the service (a copy of the test output with SqlFiles,
    /// Bat and 008's config pointed at free ports), made the current directory, plus the SQL Server
    /// stand-in holding MDEGlobal (abaMdeSyncConfig with the aliases) and the alias databases.
    /// </summary>
    sealed class SyncConfigInstall : IDisposable
    {
        /// <summary>
        /// A new GUID per instance keeps installs from sharing a folder; Dispose deletes it
        /// recursively.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "mdesyncconfig-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Replaces the :8001/ address in the copied config, so the tool's service endpoint is read
        /// from there with this port.
        /// </summary>
        public readonly int ServicePort = FreePort();
        public SqlServerStandIn.Server Sql;
        /// <summary>
        /// Captured before the constructor changes directory, so Dispose can restore it.
        /// </summary>
        private readonly string _oldDir = Directory.GetCurrentDirectory();

        public SyncConfigInstall(params string[] aliasDatabases)
        {
            // Only the top-level files and the SqlFiles and Bat subfolders are copied; other
            // subfolders of the test output are not.
            string output = Path.GetDirectoryName(typeof(SyncConfigInstall).Assembly.Location);
            Directory.CreateDirectory(Dir);
            foreach (string file in Directory.GetFiles(output))
                File.Copy(file, Path.Combine(Dir, Path.GetFileName(file)));
            foreach (string sub in new[] { "SqlFiles", "Bat" })
            {
                Directory.CreateDirectory(Path.Combine(Dir, sub));
                foreach (string file in Directory.GetFiles(Path.Combine(output, sub)))
                    File.Copy(file, Path.Combine(Dir, sub, Path.GetFileName(file)));
            }
            // Sql.Port is read only after Start returns, by the config rewrite below and by
            // SqlServerName.
            Sql = SqlServerStandIn.Server.Start(0, Path.Combine(Dir, "sqldata"));
            // Plain text replacement: each pattern must appear literally in the copied config,
            // otherwise that setting keeps its shipped value. The :8002/ address gets a free port
            // that no field keeps.
            File.WriteAllText(ConfigFile, File.ReadAllText(ConfigFile)
                .Replace("127.0.0.1,14330", "127.0.0.1," + Sql.Port)
                .Replace(":8001/", ":" + ServicePort + "/")
                .Replace(":8002/", ":" + FreePort() + "/"));
            // MDEGlobal must exist before the script runs in it; GO is removed because a single
            // SqlCommand cannot run client batch separators.
            Execute("master", "CREATE DATABASE MDEGlobal");
            Execute("MDEGlobal", File.ReadAllText(Path.Combine(Dir, "SqlFiles", "abaMdeSyncConfig.sql")).Replace("GO", ""));
            // Alias names follow the index: databases {"A", "MissingB"} become rows Lager0 → A and
            // Lager1 → MissingB, both on this server.
            for (int i = 0; i < aliasDatabases.Length; i++)
            {
                // A name starting with Missing still gets an alias row but no database, so the
                // alias points at a database that does not exist.
                if (!aliasDatabases[i].StartsWith("Missing"))
                    Execute("master", "CREATE DATABASE " + aliasDatabases[i]);
                Execute("MDEGlobal", "INSERT INTO abaMdeSyncConfig (Alias, ServerName, DatenbankName) VALUES (@a, @s, @d)",
                    new SqlParameter("@a", "Lager" + i), new SqlParameter("@s", SqlServerName), new SqlParameter("@d", aliasDatabases[i]));
            }
            // Last step: from here on, relative paths resolve inside Dir until Dispose restores
            // _oldDir.
            Directory.SetCurrentDirectory(Dir);
        }

        public string SqlServerName { get { return "127.0.0.1," + Sql.Port; } }
        public string ConfigFile { get { return Path.Combine(Dir, "belnetor.MDE.ConsoleHost.exe.config"); } }

        public Configuration OpenConfig()
        {
            // Opens the copied config file by path rather than the test process's own config.
            return ConfigurationManager.OpenMappedExeConfiguration(new ExeConfigurationFileMap { ExeConfigFilename = ConfigFile }, ConfigurationUserLevel.None);
        }

        public SqlLogin AdminLogin()
        {
            // Credentials for the server, meant to be assigned to DialogWatcher.Login so the login
            // dialog gets filled with them.
            return new SqlLogin { SqlServerName = SqlServerName, SqlUser = "sa", SqlPwd = "admin" };
        }

        public void Execute(string database, string sql, params SqlParameter[] parameters)
        {
            // One connection per call, opened and disposed inside it; the parameters are added
            // before opening.
            using (SqlConnection cnn = new SqlConnection(Sql.ConnectionString(database)))
            using (SqlCommand cmd = new SqlCommand(sql, cnn))
            {
                cmd.Parameters.AddRange(parameters);
                cnn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns column 0 of every row in reader order; GetString throws on a NULL or non-string
        /// first column.
        /// </summary>
        public List<string> Names(string database, string sql)
        {
            List<string> names = new List<string>();
            using (SqlConnection cnn = new SqlConnection(Sql.ConnectionString(database)))
            using (SqlCommand cmd = new SqlCommand(sql, cnn))
            {
                cnn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                    while (reader.Read())
                        names.Add(reader.GetString(0));
            }
            return names;
        }

        private static int FreePort()
        {
            // Binding port 0 makes the OS pick a free loopback port, which is read and then
            // released again.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>
        /// Order matters: the folder is left before it is deleted, pooled connections are cleared
        /// so none stays open to the disposed server, and an IOException from the delete is
        /// swallowed so cleanup does not fail the test.
        /// </summary>
        public void Dispose()
        {
            Directory.SetCurrentDirectory(_oldDir);
            SqlConnection.ClearAllPools();
            Sql.Dispose();
            try { Directory.Delete(Dir, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// Answers the dialogs the tool shows on this thread, as a user would: logs in to the admin
    /// dialog once and records each message box ("caption: text") before closing it.
    /// </summary>
    sealed class DialogWatcher : IDisposable
    {
        /// <summary>
        /// Each entry is "caption: text" of one message box, in the order the timer saw them.
        /// </summary>
        public readonly List<string> Messages = new List<string>();
        public SqlLogin Login;
        /// <summary>
        /// The result given to every message box; set it before the dialog appears.
        /// </summary>
        public DialogResult Answer = DialogResult.OK;
        /// <summary>
        /// A WinForms timer ticks on the thread that created it and only while that thread pumps
        /// messages, so dialogs shown modally there are answered from their own message loop.
        /// </summary>
        private readonly Timer _timer = new Timer { Interval = 100 };
        /// <summary>
        /// Set on the first login attempt, so a login dialog shown again is cancelled instead of
        /// filled again.
        /// </summary>
        private bool _loggedIn;

        public DialogWatcher()
        {
            _timer.Tick += (s, e) => Answer_Dialogs();
            _timer.Start();
        }

        private void Answer_Dialogs()
        {
            // ToList takes a snapshot, because setting DialogResult closes forms and would change
            // OpenForms during the loop.
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList())
            {
                if (form is frmSqlServerAnmeldung)
                {
                    // With no Login assigned, or after one attempt, the login dialog is cancelled.
                    if (_loggedIn || Login == null)
                    {
                        form.DialogResult = DialogResult.Cancel;
                        continue;
                    }
                    _loggedIn = true;
                    // Controls are looked up by name in the whole control tree; a missing name
                    // throws on the [0] index.
                    form.Controls.Find("cboSqlServerName", true)[0].Text = Login.SqlServerName;
                    form.Controls.Find("txtUser", true)[0].Text = Login.SqlUser;
                    form.Controls.Find("txtPW", true)[0].Text = Login.SqlPwd;
                    ((Button)form.Controls.Find("btnAnmelden", true)[0]).PerformClick();
                }
                else if (form.GetType().FullName == "System.Windows.Forms.MessageBox+MessageBoxForm")
                {
                    // The message text is read from the non-public msgbox_text field of the
                    // message box form by reflection.
                    string text = (string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                    Messages.Add(form.Text + ": " + text);
                    form.DialogResult = Answer;
                }
            }
        }

        public void Dispose()
        {
            // Stops further ticks, so dialogs still open afterwards are not answered.
            _timer.Dispose();
        }
    }
}
