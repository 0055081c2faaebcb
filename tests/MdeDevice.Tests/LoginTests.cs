using System.Collections.Generic;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    [Collection("device folder")]
    public class LoginTests
    {
        [Fact]
        public void LoginListsComeFromTheLocalDatabase()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Engine engine = new Engine(db);

                Assert.Equal(new List<short> { 1, 2 }, engine.GetMandantenList());
                Assert.Equal(new List<string> { "Lager1", "Lager2" }, engine.GetBenutzersList());
                // the signed-in client's properties come from the same table; one it lacks does not exist
                Assert.Equal("Zweiter Mandant", new Mandant(2, 0, db).MandantEigenschaft(1, 0).Wert);
                Assert.False(new Mandant(2, 0, db).MandantEigenschaft(2, 0).Exist);
                db.CloseConnection();
            }
        }

        [Fact]
        public void SettingsAreKeptInTheConfigFileOfTheWorkingFolder()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.Path + "/mde.sdf";
                konfigurator.Settings.Mandant = "2";
                konfigurator.Settings.Erfasser = "Lager2";
                konfigurator.Save();

                Konfigurator next = new Konfigurator();
                Assert.Equal(folder.Path + "/mde.sdf", next.DataBasePath);
                Assert.Equal("2", next.Settings.Mandant);
                Assert.Equal("Lager2", next.Settings.Erfasser);
            }
        }
    }
}
