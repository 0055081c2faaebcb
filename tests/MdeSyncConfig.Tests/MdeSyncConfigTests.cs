/*
 * Drives the MDESyncConfig tool's config class and main form against temporary installs made by
 * SyncConfigInstall, while DialogWatcher records message boxes. The tests read the service config,
 * change and save it, and read it again; run the database scripts on the alias databases; and
 * start and stop the service through a folder named by SERVICECONTROL_DIR. Each test opens its own
 * install in a using block.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using System.Windows.Forms;
using MDESyncConfig;
using Xunit;

namespace MdeSyncConfig.Tests
{
    /// <summary>Runs under an X display (xvfb-run): the tool's jobs show message boxes and forms.</summary>
    public class MdeSyncConfigTests
    {
        [Fact]
        public void Config_of_the_service_is_read_and_saved_with_encrypted_password_and_new_base_addresses()
        {
            using (SyncConfigInstall install = new SyncConfigInstall())
            {
                // The zentraleservice line is captured before saving so the test can later show
                // that saving leaves it unchanged.
                string zentrale = File.ReadAllLines(install.ConfigFile).Single(l => l.Contains("zentraleservice"));
                MDESyncConfig.MdeSyncConfig syncConfig = new MDESyncConfig.MdeSyncConfig();
                // Each read and save gets a freshly opened config from the file.
                syncConfig.ReadConfig(install.OpenConfig());
                Assert.Equal(install.SqlServerName, syncConfig.ServiceSqlLogin.SqlServerName);
                Assert.Equal("MDEGlobal", syncConfig.ServiceSqlLogin.DatabaseName);
                Assert.Equal("sa", syncConfig.ServiceSqlLogin.SqlUser);
                Assert.Equal(install.ServicePort, syncConfig.Port);
                Assert.Equal(MdeSyncConst.ServiceIPAdressModi.UseIPAddress, syncConfig.ServiceIPAdressModus);
                Assert.Equal("127.0.0.1", syncConfig.IPAddress.ToString());

                syncConfig.Port = install.ServicePort + 1;
                syncConfig.ServiceSqlLogin.SqlPwd = "Geheim-42";
                syncConfig.ServiceIPAdressModus = MdeSyncConst.ServiceIPAdressModi.UseLocalHost;
                // Saving in localhost mode rewrites the belegservice and filetransferservice
                // addresses with localhost and the new port, and writes the password only in
                // encrypted form.
                Assert.True(syncConfig.SaveConfig(install.OpenConfig()));

                string text = File.ReadAllText(install.ConfigFile);
                Assert.Contains("http://localhost:" + (install.ServicePort + 1) + "/mde/belegservice", text);
                Assert.Contains("http://localhost:" + (install.ServicePort + 1) + "/mde/filetransferservice", text);
                Assert.Contains(zentrale.Trim(), text);
                Assert.DoesNotContain("Geheim-42", text);

                // A new instance shows that port, mode and the decrypted password come back from
                // the file itself.
                MDESyncConfig.MdeSyncConfig reread = new MDESyncConfig.MdeSyncConfig();
                reread.ReadConfig(install.OpenConfig());
                Assert.Equal(install.ServicePort + 1, reread.Port);
                Assert.Equal("Geheim-42", reread.ServiceSqlLogin.SqlPwd);
                Assert.Equal(MdeSyncConst.ServiceIPAdressModi.UseLocalHost, reread.ServiceIPAdressModus);
            }
        }

        [Fact]
        public void Config_without_the_service_addresses_is_refused()
        {
            using (SyncConfigInstall install = new SyncConfigInstall())
            {
                // Changing just the filetransferservice path is enough for ReadConfig to refuse
                // the file; the reason is carried on InnerException.
                File.WriteAllText(install.ConfigFile, File.ReadAllText(install.ConfigFile).Replace("/mde/filetransferservice", "/mde/other"));
                MDESyncConfig.MdeSyncConfig syncConfig = new MDESyncConfig.MdeSyncConfig();
                ApplicationException ex = Assert.Throws<ApplicationException>(() => syncConfig.ReadConfig(install.OpenConfig()));
                Assert.Equal(MDESyncConfig.Properties.Resources.configError_Invalid_ServiceSection, ex.InnerException.Message);
            }
        }

        [Fact]
        public void Scripts_run_on_every_alias_database_and_again_on_prepared_ones()
        {
            using (SyncConfigInstall install = new SyncConfigInstall("MDE1", "MDE2"))
            using (DialogWatcher dialogs = new DialogWatcher())
            {
                MDESyncConfig.MdeSyncConfig syncConfig = new MDESyncConfig.MdeSyncConfig();
                syncConfig.ReadConfig(install.OpenConfig());
                // The scripts run under the admin login, which is set after ReadConfig.
                syncConfig.AdminSqlLogin = install.AdminLogin();

                Assert.True(syncConfig.UpdateSyncDatabases());
                // The second run checks that the scripts can be repeated on databases already
                // prepared.
                Assert.True(syncConfig.UpdateSyncDatabases());

                Assert.Empty(dialogs.Messages);
                foreach (string db in new[] { "MDE1", "MDE2" })
                {
                    var tables = install.Names(db, "SELECT name FROM sys.tables");
                    // Assert.Subset takes the superset first, so all listed tables must exist, and
                    // others may too.
                    Assert.Subset(tables.ToHashSet(), new[] { "abaSysSyncTables", "abaMdeBrowser", "abaMdeBrowserFields", "abaSysMessages", "abaSysStrings", "abaEigenschaften" }.ToHashSet());
                    Assert.Contains("abaGetInsertsSQLite", install.Names(db, "SELECT name FROM sys.objects"));
                    Assert.Equal(new[] { "abaEigenschaften", "abaSysMessages", "abaSysStrings" }, install.Names(db, "SELECT article FROM abaSysSyncTables WHERE app = 'mde' ORDER BY article"));
                    // the app's German texts and messages, replaced on the second run
                    Assert.Equal(new[] { "Anmelden" }, install.Names(db, "SELECT String FROM abaSysStrings WHERE ID = 604 AND Language = 'Deutsch'"));
                }
                // The scripts go only to the alias databases and never to MDEGlobal.
                Assert.DoesNotContain("abaSysMessages", install.Names("MDEGlobal", "SELECT name FROM sys.tables"));
            }
        }

        [Fact]
        public void A_missing_alias_database_is_reported_and_the_others_are_still_prepared()
        {
            using (SyncConfigInstall install = new SyncConfigInstall("MissingDb", "MDE2"))
            using (DialogWatcher dialogs = new DialogWatcher())
            {
                MDESyncConfig.MdeSyncConfig syncConfig = new MDESyncConfig.MdeSyncConfig();
                syncConfig.ReadConfig(install.OpenConfig());
                syncConfig.AdminSqlLogin = install.AdminLogin();

                // The overall result is false, yet MDE2 is still prepared, and exactly one message
                // names the missing database.
                Assert.False(syncConfig.UpdateSyncDatabases());

                string message = Assert.Single(dialogs.Messages);
                Assert.Contains("'MissingDb'", message);
                Assert.Contains("abaEigenschaften", install.Names("MDE2", "SELECT name FROM sys.tables"));
            }
        }

        [Fact]
        public void Main_form_shows_the_config_after_login_and_refuses_to_save_an_empty_server_name()
        {
            using (SyncConfigInstall install = new SyncConfigInstall("MDE1", "MDE2"))
            using (DialogWatcher dialogs = new DialogWatcher { Login = install.AdminLogin() })
            using (frmMain form = new frmMain())
            {
                form.Show();
                // DoEvents handles pending messages so the form has loaded its data before its
                // controls are read.
                Application.DoEvents();
                Assert.Equal(install.ServicePort.ToString(), form.Controls.Find("txtPort", true)[0].Text);
                Assert.Equal("MDEGlobal", form.Controls.Find("cboDatenbank", true)[0].Text);
                DataTable grid = (DataTable)((DataGridView)form.Controls.Find("dataGridViewSyncDatabases", true)[0]).DataSource;
                Assert.Equal(new[] { "MDE1", "MDE2" }, grid.Rows.Cast<DataRow>().Select(r => (string)r["Datenbank"]).ToArray());

                // The private _syncConfig field is reached by reflection so the server name can be
                // blanked without going through the form.
                object syncConfig = typeof(frmMain).GetField("_syncConfig", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                ((MDESyncConfig.MdeSyncConfig)syncConfig).ServiceSqlLogin.SqlServerName = "";
                string before = File.ReadAllText(install.ConfigFile);
                ((Button)form.Controls.Find("btnSpeichern", true)[0]).PerformClick();

                // The save is refused with one message, the config file is left unchanged, and
                // MDE1 gets no tables, so the scripts did not run either.
                Assert.Equal(new[] { MDESyncConfig.Properties.Resources.konfigInvalid + ": SQL-Servername ungültig" }, dialogs.Messages);
                Assert.Equal(before, File.ReadAllText(install.ConfigFile));
                Assert.Empty(install.Names("MDE1", "SELECT name FROM sys.tables"));
            }
        }

        [Fact]
        public void Service_is_started_answers_on_its_urls_and_is_stopped()
        {
            using (SyncConfigInstall install = new SyncConfigInstall())
            using (DialogWatcher dialogs = new DialogWatcher())
            {
                string services = Path.Combine(install.Dir, "services");
                Directory.CreateDirectory(services);
                // The .service file, named after the service, holds the console host's path;
                // SERVICECONTROL_DIR below makes the service calls use this folder.
                File.WriteAllText(Path.Combine(services, MDESyncConfig.Properties.Resources.ServiceName + ".service"), Path.Combine(install.Dir, "belnetor.MDE.ConsoleHost.exe"));
                Environment.SetEnvironmentVariable("SERVICECONTROL_DIR", services);
                try
                {
                    MDESyncConfig.MdeSyncConfig syncConfig = new MDESyncConfig.MdeSyncConfig();
                    syncConfig.ReadConfig(install.OpenConfig());
                    Assert.Equal(ServiceControllerStatus.Stopped, syncConfig.GetDiensStatus());
                    // Before the start, no service URL answers.
                    Assert.False(syncConfig.ValidateServiceUrl(true));

                    syncConfig.DienstStart();
                    Assert.Equal(ServiceControllerStatus.Running, syncConfig.GetDiensStatus());
                    bool answered = false;
                    // Polls up to 60 times at 500 ms, about 30 seconds in all, because the Running
                    // status comes before the host has opened its URLs.
                    for (int i = 0; i < 60 && !answered; i++)
                    {
                        answered = syncConfig.ValidateServiceUrl(true);
                        if (!answered) Thread.Sleep(500);
                    }
                    Assert.True(answered);

                    syncConfig.DienstStop();
                    Assert.Equal(ServiceControllerStatus.Stopped, syncConfig.GetDiensStatus());
                    // Start and stop each show one message, prefixed with the app name.
                    Assert.Equal(new[] { MDESyncConfig.Properties.Resources.AppName + ": " + MDESyncConfig.Properties.Resources.serviceStarted,
                        MDESyncConfig.Properties.Resources.AppName + ": " + MDESyncConfig.Properties.Resources.serviceStopped }, dialogs.Messages);
                }
                finally
                {
                    // Cleared in finally so a failing test does not leave the variable set for
                    // later ones.
                    Environment.SetEnvironmentVariable("SERVICECONTROL_DIR", null);
                }
            }
        }
    }
}
