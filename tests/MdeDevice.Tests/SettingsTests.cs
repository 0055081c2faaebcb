using System.IO;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    [Collection("device folder")]
    public class SettingsTests
    {
        /// <summary>
        /// What the settings dialog writes (language, article-search scope, auto-replication, a
        /// server password) is saved as the menu does it, into the config file and
        /// abaMdeEinstellungen, and comes back on the next start and from the database.
        /// </summary>
        [Fact]
        public void SettingsSurviveARestartInFileAndDatabase()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                konfigurator.ProgrammSprache.Language = "English";
                konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer = true;
                konfigurator.Settings.Online = false;
                konfigurator.ServerPassword = "s3cret";
                konfigurator.Save();
                db.SaveConfigInDB();

                Assert.DoesNotContain("s3cret", File.ReadAllText(Path.Combine(folder.Path, "MDE Belege.exe.config")));
                Konfigurator next = new Konfigurator();
                Assert.Equal("English", next.ProgrammSprache.Language);
                Assert.True(next.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer);
                Assert.False(next.Settings.Online);
                Assert.Equal("s3cret", next.ServerPassword);

                next.ProgrammSprache.Language = "Deutsch";
                next.Settings.Online = true;
                new DBManager(next).LoadConfigFromDB();
                Assert.Equal("English", next.ProgrammSprache.Language);
                Assert.False(next.Settings.Online);
                db.CloseConnection();
            }
        }
    }
}
