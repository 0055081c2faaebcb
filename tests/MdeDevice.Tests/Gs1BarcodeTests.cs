/*
 * Builds a GS1 application identifier schema in the device database and checks that the barcode
 * parser splits one GS1-128 string into its fields. Four identifiers are defined: 01 and 15 with
 * fixed data lengths of 14 and 6, 10 flagged variable (-1) with length 20, and 310, which the
 * sample does not use.
 */
using System.Text;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>GS1-128 in the article field: the AI schema of the device database splits the code into GTIN, best-before date and batch.</summary>
    [Collection("device folder")]
    public class Gs1BarcodeTests
    {
        [Fact]
        public void AGs1CodeGivesTheGtinTheArticleIsSearchedByWithBatchAndBestBeforeDate()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                db.ExecuteNonQueryCE("CREATE TABLE abaAiSchemaDetails (AiSchemaID int NOT NULL, AI nvarchar(10) NOT NULL, Bezeichnung nvarchar(80), Kurzbezeichnung nvarchar(30), BezeichnerLaenge int NOT NULL, PlatzhalterLaenge int NOT NULL,"
                    + " AnbruchLaenge int NOT NULL, Datenlaenge int NOT NULL, Typ int NOT NULL, VariableDatenlaenge smallint NOT NULL, HerkunftID int, Pflichtfeld smallint NOT NULL, Aenderbar smallint NOT NULL, Cache smallint NOT NULL, Format nvarchar(30))", false);
                db.ExecuteNonQueryCE("CREATE TABLE abaAiSchemaDetailsHerkunft (HerkunftID int NOT NULL, Typ int, Wert nvarchar(255))", false);
                // Each row supplies AI, short name, identifier length, data length and the
                // variable flag; the remaining six columns are set to zero.
                foreach (string row in new[] { "'01', 'GTIN', 2, 14, 0", "'10', 'CHARGE', 2, 20, -1", "'15', 'MHD', 2, 6, 0", "'310', 'NETTO', 3, 6, 0" })
                    db.ExecuteNonQueryCE("INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge, PlatzhalterLaenge, AnbruchLaenge, Typ, Pflichtfeld, Aenderbar, Cache)"
                        + " VALUES (1, " + row + ", 0, 0, 0, 0, 0, 0)", false);

                // BarCode is used through static calls: Init loads the schema from this database
                // before Parse, and GetEan reads the parsed fields by AI afterwards.
                BarCode.Init(db);
                // Traced: 01 takes the next 14 characters 04000000000002, 15 takes 6 characters
                // 270630, and 10, placed last, takes the remainder CH-01 up to the end of the
                // string.
                BarCode.Parse(new StringBuilder("01040000000000021527063010CH-01"));

                Assert.Equal("04000000000002", BarCode.GetEan("01").Inhalt);
                Assert.Equal("270630", BarCode.GetEan("15").Inhalt);
                Assert.Equal("CH-01", BarCode.GetEan("10").Inhalt);
                db.CloseConnection();
            }
        }
    }
}
