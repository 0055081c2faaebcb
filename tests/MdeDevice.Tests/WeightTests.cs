using System;
using System.Data.SqlClient;
using System.IO;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using WaageSimulator;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Weight from the scale: a scale code scanned into the quantity field reads the net weight of the scale set up for the company and logs the weighing.</summary>
    [Collection("device folder")]
    public class WeightTests
    {
        [Fact]
        public void AScaleCodeReadsTheNetWeightOfTheCompanysScale()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            using (Simulator waage = Simulator.Start(0))
            {
                string bin = Path.GetDirectoryName(typeof(WeightTests).Assembly.Location);
                string cs = server.ConnectionString("MDE");
                using (var con = new SqlConnection(server.ConnectionString("master"))) { con.Open(); new SqlCommand("CREATE DATABASE MDE", con).ExecuteNonQuery(); }
                foreach (string script in new[] { "abaWaage.sql", "abaWaageProtokoll.sql" })
                    ServerProcedureTests.RunScript(cs, Path.Combine(bin, "SqlFiles", script));
                using (var con = new SqlConnection(cs))
                {
                    con.Open();
                    new SqlCommand("INSERT INTO abaWaage (WaageId, Mandant, Waage, IPAdresse, Port) VALUES (1, 1, 'Waage 1', '127.0.0.1', " + waage.Port + ")", con).ExecuteNonQuery();
                }
                waage.Gewicht = 12.345m;

                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                konfigurator.Server = "127.0.0.1," + server.Port;
                konfigurator.ServerDatabase = "MDE";
                konfigurator.ServerLogin = "sa";
                konfigurator.Settings.Mandant = "1";
                WaageManager manager = new WaageManager(new DBManager(konfigurator), null);

                // 8006, scale 001, read weight (001), no control bits (000), log slot 000000007
                Assert.Equal("12.345", manager.SendCommand("8006001001000000000007", "M1", 4711, 1, ""));
                using (var con = new SqlConnection(cs))
                {
                    con.Open();
                    Assert.Equal(12.345m, (decimal)new SqlCommand("SELECT Nettogewicht FROM abaWaageProtokoll WHERE WaageId = 1 AND MachineId = 'M1' AND Speicherplatz = 7", con).ExecuteScalar());
                }
                SqlConnection.ClearAllPools();
            }
        }
    }
}
