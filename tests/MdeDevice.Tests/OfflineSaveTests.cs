/*
 * Checks the offline statement queue: with no connection opened, ExecuteNonQuery appends each
 * statement to DML/<server database>/<machine id>.dat in the working folder, as one Base64 line of
 * UTF-8 text per statement in call order.
 */
using System;
using System.IO;
using System.Text;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    [Collection("device folder")]
    public class OfflineSaveTests
    {
        [Fact]
        public void OfflineStatementsAreQueuedAsBase64LinesPerDevice()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);

                db.ExecuteNonQuery("DELETE FROM abaMdeBelege WHERE MdeBelID = 1");
                db.ExecuteNonQuery("UPDATE abaMdeTan SET Tan = 2");

                string file = Path.Combine(folder.Path, "DML", konfigurator.ServerDatabase, konfigurator.MachineID + ".dat");
                string[] lines = File.ReadAllLines(file);
                Assert.Equal(2, lines.Length);
                // The decoded text ends with a space after the statement, so the expected strings
                // include it.
                Assert.Equal("DELETE FROM abaMdeBelege WHERE MdeBelID = 1 ", Encoding.UTF8.GetString(Convert.FromBase64String(lines[0])));
                Assert.Equal("UPDATE abaMdeTan SET Tan = 2 ", Encoding.UTF8.GetString(Convert.FromBase64String(lines[1])));
            }
        }
    }
}
