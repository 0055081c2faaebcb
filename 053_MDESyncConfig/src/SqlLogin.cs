/*
 * Holds one SQL Server login and builds connection strings from it, tests a connection, and finds
 * server names in the local registry and through a network broadcast to the SQL Server Browser.
 * getConnectionStringForDatabase starts from getConnectionStringWithoutDatabase and adds the
 * catalog. validateSqlDBConnection picks one of the two depending on DatabaseName. GetSqlServers
 * merges registry names with broadcast answers, skipping case-insensitive duplicates. Both sources
 * format names through InstanceDisplayName.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;

namespace MDESyncConfig
{
    /// <summary>
    /// One SQL Server login (server, database, authentication, user, password) and the
    /// connection strings and checks built from it.
    /// </summary>
    public class SqlLogin
    {
        /// <summary>
        /// UDP port on which the SQL Server Browser answers instance queries.
        /// </summary>
        private const int SQL_BROWSER_PORT = 1434;

        public string SqlServerName { get; set; } = string.Empty;
        public string DatabaseName { get; set; } = string.Empty;
        public string SqlUser { get; set; } = string.Empty;
        public string SqlPwd { get; set; } = string.Empty;
        /// <summary>
        /// Defaults to SQL Server authentication, so user and password are used unless Windows
        /// authentication is chosen.
        /// </summary>
        public MdeSyncConst.ServerAuthentifizierungsModi SqlAuthModus { get; set; } = MdeSyncConst.ServerAuthentifizierungsModi.SqlServerAuthentifizierung;

        /// <summary>
        /// Server and credentials, no database; ends with ';' so callers can append options.
        /// </summary>
        public string getConnectionStringWithoutDatabase()
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            builder.DataSource = this.SqlServerName ?? string.Empty;
            // Windows authentication sets integrated security and leaves user and password out of
            // the string entirely.
            if (this.SqlAuthModus == MdeSyncConst.ServerAuthentifizierungsModi.WindowsAuthentifizierung)
            {
                builder.IntegratedSecurity = true;
            }
            else
            {
                builder.UserID = this.SqlUser ?? string.Empty;
                builder.Password = this.SqlPwd ?? string.Empty;
            }
            return builder.ConnectionString + ";";
        }

        public string getConnectionStringForDatabase(string databaseName)
        {
            // Parsing the full string again keeps the server and credentials and only adds or
            // replaces the catalog.
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(this.getConnectionStringWithoutDatabase());
            builder.InitialCatalog = databaseName ?? string.Empty;
            return builder.ConnectionString + ";";
        }

        /// <summary>
        /// Opens a connection to the login's database (or the server's default database when none
        /// is set). A failure is shown unless silent.
        /// </summary>
        public bool validateSqlDBConnection(bool silent)
        {
            string connectionString = string.IsNullOrEmpty(this.DatabaseName) ? this.getConnectionStringWithoutDatabase() : this.getConnectionStringForDatabase(this.DatabaseName);
            try
            {
                // The appended option depends on the trailing ';'. The 3-second timeout keeps an
                // unreachable server from blocking the UI for long.
                using (SqlConnection cnn = new SqlConnection(connectionString + "Connect Timeout=3;"))
                {
                    cnn.Open();
                }
                return true;
            }
            catch (Exception ex)
            {
                // Any exception counts as failure, including one raised for an invalid connection
                // string.
                if (!silent)
                {
                    MessageBox.Show(string.Format("Keine Verbindung zu SQL-Server '{0}', Datenbank '{1}':{2}{3}", this.SqlServerName, this.DatabaseName, Environment.NewLine, ex.Message), MDESyncConfig.Properties.Resources.AppName);
                }
                return false;
            }
        }

        /// <summary>
        /// The first SQL Server instance installed on this computer ("HOST" for the default
        /// instance, "HOST\INSTANCE" else), or an empty string when none is registered.
        /// </summary>
        public string getSqlServerNameInstalled()
        {
            List<string> servers = GetInstalledSqlServers();
            // Only the first registry entry is returned, in the order the registry lists them.
            return servers.Count > 0 ? servers[0] : string.Empty;
        }

        /// <summary>
        /// Fills the combo box with the SQL Servers of this computer and, unless onlyLocal, those
        /// answering the SQL Server Browser broadcast on the network. The typed text is kept.
        /// </summary>
        public void GetSqlServers(ref ComboBox cbo, bool onlyLocal, bool silent)
        {
            // The typed text is saved because clearing and refilling the items can change what the
            // box shows.
            string text = cbo.Text;
            List<string> servers = GetInstalledSqlServers();
            if (!onlyLocal)
            {
                foreach (string server in BrowseSqlServers())
                {
                    // Broadcast names already found locally are skipped, compared
                    // case-insensitively.
                    if (!servers.Exists(s => string.Equals(s, server, StringComparison.OrdinalIgnoreCase)))
                    {
                        servers.Add(server);
                    }
                }
            }
            servers.Sort(StringComparer.OrdinalIgnoreCase);
            cbo.Items.Clear();
            cbo.Items.AddRange(servers.ToArray());
            cbo.Text = text;
            // The message appears only when no server name was found at all.
            if (servers.Count == 0 && !silent)
            {
                MessageBox.Show(MDESyncConfig.Properties.Resources.sqlServerNotAvailable, MDESyncConfig.Properties.Resources.AppName);
            }
        }

        private static string InstanceDisplayName(string server, string instance)
        {
            // The default instance is addressed by host name alone. For example, (PC1,
            // MSSQLSERVER) gives PC1 and (PC1, SQLEXPRESS) gives PC1\SQLEXPRESS.
            if (string.IsNullOrEmpty(instance) || instance.Equals("MSSQLSERVER", StringComparison.OrdinalIgnoreCase))
            {
                return server;
            }
            return server + "\\" + instance;
        }

        private static List<string> GetInstalledSqlServers()
        {
            List<string> result = new List<string>();
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server"))
            {
                // A missing key, or a value that is not a string array, yields an empty list.
                string[] instances = key == null ? null : key.GetValue("InstalledInstances") as string[];
                if (instances != null)
                {
                    foreach (string instance in instances)
                    {
                        result.Add(InstanceDisplayName(Environment.MachineName, instance));
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// SQL Server Resolution Protocol: one CLNT_BCAST_EX request to UDP 1434, answers of the
        /// form "ServerName;A;InstanceName;B;IsClustered;No;Version;..;tcp;1433;;" for 2 seconds.
        /// </summary>
        private static List<string> BrowseSqlServers()
        {
            List<string> result = new List<string>();
            using (UdpClient udp = new UdpClient())
            {
                udp.EnableBroadcast = true;
                // Each receive waits at most 500 ms so the loop can recheck the 2-second deadline.
                // A timeout raises SocketException, which is skipped.
                udp.Client.ReceiveTimeout = 500;
                udp.Send(new byte[] { 0x02 }, 1, new IPEndPoint(IPAddress.Broadcast, SQL_BROWSER_PORT));
                DateTime end = DateTime.Now.AddSeconds(2);
                while (DateTime.Now < end)
                {
                    byte[] answer;
                    try
                    {
                        IPEndPoint from = null;
                        answer = udp.Receive(ref from);
                    }
                    catch (SocketException)
                    {
                        continue;
                    }
                    // Only answers starting with 0x05 and at least three bytes long are kept.
                    // Their text is read from the fourth byte on.
                    if (answer.Length < 3 || answer[0] != 0x05)
                    {
                        continue;
                    }
                    string text = Encoding.ASCII.GetString(answer, 3, answer.Length - 3);
                    // Records are split on ";;", then into alternating key;value pairs. For
                    // example, "ServerName;PC1;InstanceName;SQLEXPRESS;IsClustered;No" gives
                    // PC1\SQLEXPRESS.
                    foreach (string record in text.Split(new[] { ";;" }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        string[] parts = record.Split(';');
                        Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        // A trailing element without a value is ignored.
                        for (int i = 0; i + 1 < parts.Length; i += 2)
                        {
                            values[parts[i]] = parts[i + 1];
                        }
                        string server, instance;
                        if (values.TryGetValue("ServerName", out server))
                        {
                            // A record without InstanceName leaves instance null, which is treated
                            // as the default instance.
                            values.TryGetValue("InstanceName", out instance);
                            result.Add(InstanceDisplayName(server, instance));
                        }
                    }
                }
            }
            return result;
        }
    }
}
