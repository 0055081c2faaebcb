/*
 * Checks that serial numbers captured in frmBelPosSeriennr end up once each in the position's
 * reference, also after the form is opened again. A position of S300 with quantity 2 and one empty
 * BelegPositionReferenz is built on a Beleg created without its constructor. A first form adds two
 * numbers, rejects an empty one and takes them over; a second form on the same position takes them
 * over again.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Serial-number duty: the numbers captured in the serial-number form become the serial-number references the position saves.</summary>
    [Collection("device folder")]
    public class SerialNumberTests
    {
        [Fact]
        public void CapturedSerialNumbersBecomeThePositionsReferencesOnceEach()
        {
            using (DeviceFolder folder = new DeviceFolder())
            {
                Konfigurator konfigurator = new Konfigurator();
                konfigurator.DataBasePath = folder.CreateDatabase("mde.sdf", "Local.sql");
                DBManager db = new DBManager(konfigurator);
                db.OpenConnectionCE();
                Mandant mandant = new Mandant(1, 2026, db);
                Beleg beleg = (Beleg)FormatterServices.GetUninitializedObject(typeof(Beleg));
                beleg.Belegart = (Belegart)FormatterServices.GetUninitializedObject(typeof(Belegart));
                beleg.BelPosList = new List<BelegPosition>();
                BelegPosition position = new BelegPosition(beleg, db, mandant, new Tools(db, 1));
                position.Artikelnummer = "S300";
                // Quantity 2 is what the two numbers fill; the reopened form shows it as "2 / 2".
                position.Menge = 2;
                BelegPositionReferenz bpr = new BelegPositionReferenz(db, position, mandant);
                bpr.InitBelegPosition(new Structurs.BelegPositionRefStructur());
                // The reference is kept in bpr and added to the position, so the saved numbers can
                // be read straight from bpr.
                position.BelPosReferenzListe.Add(bpr);
                beleg.BelPosList.Add(position);

                using (frmBelPosSeriennr form = new frmBelPosSeriennr(beleg, position, db))
                {
                    Assert.True(form.AddSeriennummer("SN-1"));
                    Assert.True(form.AddSeriennummer("SN-2"));
                    // An empty number is refused and not counted.
                    Assert.False(form.AddSeriennummer(""));
                    form.Uebernehmen();
                    Assert.Equal(DialogResult.OK, form.DialogResult);
                }
                Assert.Equal(new[] { "SN-1", "SN-2" }, bpr.BelPosReferenzSnListe.ConvertAll(s => s.Seriennummer).ToArray());

                // reopened, the form starts from the position's numbers and takes them over unchanged
                using (frmBelPosSeriennr form = new frmBelPosSeriennr(beleg, position, db))
                {
                    Assert.Equal("S300  2 / 2", form.lblInfo.Text);
                    form.Uebernehmen();
                }
                // Still two after the second takeover, so taking over the existing numbers again
                // adds no duplicates.
                Assert.Equal(2, bpr.BelPosReferenzSnListe.Count);
                db.CloseConnection();
            }
        }
    }
}
