/*
 * Checks where the sign-in data, the app texts and the settings are read from. Client lists, user
 * lists and client properties come from the device database made from Local.sql. Texts and
 * messages come from a resource database made from the shipped scripts, and settings come from the
 * config file in the working folder. Each test runs in its own DeviceFolder, so the current
 * directory and the databases in it belong to that test.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Linq;
using belnetor.MDE.Interface;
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

                // Expected values are the rows seeded by Local.sql: clients 1 and 2 and users
                // Lager1 and Lager2, in that order.
                Assert.Equal(new List<short> { 1, 2 }, engine.GetMandantenList());
                Assert.Equal(new List<string> { "Lager1", "Lager2" }, engine.GetBenutzersList());
                // the signed-in client's properties come from the same table; one it lacks does not exist
                Assert.Equal("Zweiter Mandant", new Mandant(2, 0, db).MandantEigenschaft(1, 0).Wert);
                // A property the client lacks still yields an object, whose Exist is false.
                Assert.False(new Mandant(2, 0, db).MandantEigenschaft(2, 0).Exist);
                db.CloseConnection();
            }
        }

        /// <summary>
        /// The app's own texts and messages ship in 053's script: the resource database made from it gives the
        /// capture form's field names, the not-found message that takes the search areas, the fallback for an
        /// unknown message with its number, and Yes/No buttons for the questions whose answers are read.
        /// </summary>
        [Fact]
        public void TextsAndMessagesComeFromTheShippedScript()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                // The resource database is built from Resources35.sql first and then from the text
                // script in the SqlFiles folder beside Data.
                string file = folder.CreateDatabase("Resources35.sdf", "Resources35.sql", "../SqlFiles/abaSync_Texte.sql");
                // Strings and Messages keep static state, so both are reset and set to the default
                // language before any lookup.
                Strings.SetSysStrings(null);
                Messages.SetSysMessages(null);
                Strings.SetLanguage(Constanten.DefaultSprache);
                Messages.SetLanguage(Constanten.DefaultSprache);

                // IDs 193, 194 and 196 under the '*' key must give the capture form's three field
                // names in that order.
                Assert.Equal(new[] { "Lagerplatz", "Artikel", "Menge" }, new[] { 193, 194, 196 }.Select(id => Strings.String("*", id).String));
                Assert.Equal("Datenbank", Strings.String("*", StringCodes.DATENBANK).String);
                // Message 5141 formats as its argument followed by ' nicht vorhanden.', so the
                // search areas and the searched value come first.
                Assert.Equal("EAN-Nummer, Artikel\n'X' nicht vorhanden.", string.Format(Messages.MeldungString(5141), "EAN-Nummer, Artikel\n'X'"));
                // 4711 has no message, so the lookup returns the fallback text with the number
                // filled in.
                Assert.Equal("Meldung Nr. 4711 ist nicht vorhanden.", Messages.MeldungString(4711));
                using (SqlCeConnection con = new SqlCeConnection("Data Source=" + file))
                using (SqlCeCommand cmd = new SqlCeCommand("SELECT COUNT(*) FROM abaSysMessages WHERE ID IN (5039, 5144, 5601) AND Type = 4", con))
                {
                    con.Open();
                    // All three question messages must be stored with Type 4.
                    Assert.Equal(3, Convert.ToInt32(cmd.ExecuteScalar()));
                }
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
                // Save writes the settings to the config file in the current directory, which
                // DeviceFolder has set to this test's folder.
                konfigurator.Save();

                // A fresh Konfigurator reads them back without being given a path, so loading also
                // goes by the current directory.
                Konfigurator next = new Konfigurator();
                Assert.Equal(folder.Path + "/mde.sdf", next.DataBasePath);
                Assert.Equal("2", next.Settings.Mandant);
                Assert.Equal("Lager2", next.Settings.Erfasser);
            }
        }
    }
}
