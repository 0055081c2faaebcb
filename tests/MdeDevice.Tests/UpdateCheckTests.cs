/*
 * Builds an MDE database on a SqlServerStandIn server from shipped scripts, points a Konfigurator
 * at it and asks one UpdateMDE object its non-public version questions by reflection, both before
 * and after a setup row and a device row are added. The same object is asked both times, so the
 * test relies on each answer reflecting the rows present when the question is asked.
 */
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>
    /// The self-update check reads abaMDEGeraete and abaMdeGeraeteSetup on the server. Its Init runs
    /// it only on Windows CE, so the test asks its version questions directly.
    /// </summary>
    [Collection("device folder")]
    public class UpdateCheckTests
    {
        /// <summary>
        /// Calls a parameterless non-public instance method by name and casts its result to bool;
        /// if the method is renamed, GetMethod returns null and the call throws
        /// NullReferenceException.
        /// </summary>
        static bool Ask(object update, string question)
        {
            return (bool)update.GetType().GetMethod(question, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(update, null);
        }

        [Fact]
        public void TheCheckFindsTheVersionSetUpForTheDeviceOrANewerOneOnTheServer()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                // The SQL scripts are copied next to the test assembly, under SqlFiles.
                string bin = Path.GetDirectoryName(typeof(UpdateCheckTests).Assembly.Location);
                // The MDE database is created through master first, because the scripts below run
                // inside it.
                using (var con = new SqlConnection(server.ConnectionString("master")))
                using (var cmd = new SqlCommand("CREATE DATABASE MDE", con)) { con.Open(); cmd.ExecuteNonQuery(); }
                string cs = server.ConnectionString("MDE");
                foreach (string script in new[] { "abaSync_abaMdeBelegerfassungCE35.sql", "abaMdeBelege.sql", "abaMdeGeraetDaten.sql" })
                    ServerProcedureTests.RunScript(cs, Path.Combine(bin, "SqlFiles", script));

                Konfigurator konfigurator = new Konfigurator();
                // Uses the "host,port" address form of a SQL Server connection string.
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                object update = new UpdateMDE(new DBManager(konfigurator));
                // With the tables empty, no other version is found.
                Assert.False(Ask(update, "istAndereVersionExist"));

                File.WriteAllText(Path.Combine(folder.Path, "setup.sql"),
                    "INSERT INTO abaMdeGeraeteSetup (ID, CabMajor, CabMinor, CabBuild, CabRevision, GueltigVon) VALUES (1, 1, 2, 3, 4, '2020-01-01')\nGO\n" +
                    "INSERT INTO abaMDEGeraete (MachineID, AppName, CabMajor, CabMinor, CabBuild, CabRevision) VALUES ('" + konfigurator.MachineID + "', 'MDE Belege', 1, 2, 3, '4')");
                ServerProcedureTests.RunScript(cs, Path.Combine(folder.Path, "setup.sql"));

                // Once the rows exist, a version is found and MDE is defined for this device, but
                // the defined version is not judged correct.
                Assert.True(Ask(update, "istAndereVersionExist"));
                Assert.True(Ask(update, "istMdeFuerDieserGeraeteDefeniert"));
                Assert.False(Ask(update, "istDiefenierteVersionRichtig"));
                Assert.True(Ask(update, "istVersionExist"));
                // Closes pooled connections to the server before the using block disposes it.
                SqlConnection.ClearAllPools();
            }
        }
    }
}
