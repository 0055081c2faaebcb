/*
 * Exports each filling order not yet transferred as a small XML file for the scale, in order-id
 * order. Each order is then flagged transferred with -1, so later runs skip it.
 */
using System.IO;
using System.Linq;
using System.Xml.Linq;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using belnetor.Sage100.Wawi.Waage.RENROZO.Helper;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Waage.Jobs
{
    /// <summary>
    /// Hands the filling orders not given to the scale yet to it: one file per order in the upload
    /// folder (Auftrag_&lt;id&gt;&lt;extension&gt;), then the order counts as transferred.
    /// </summary>
    public class UploadVerpackVJob : PrepareExecuteProcessBase
    {
        public UploadVerpackVJob(Mandant man, string folder, string extension) : base(man)
        {
            Folder = folder;
            Extension = extension;
        }

        public string Folder { get; }
        public string Extension { get; }

        public override void Prepare()
        {
        }

        public override void Execute()
        {
            // Unlike the import job, a missing folder is created here.
            Directory.CreateDirectory(Folder);
            // ToList reads all orders before the loop updates their flags.
            var orders = Mandant.MainDevice.Query<VerpackungVAuftrag>("select * from abaVerpackVAuftraege where Mandant = @Mandant and IstUebertragen = 0 order by AuftragID", new { Mandant = Mandant.Id }).ToList();
            foreach (var o in orders)
            {
                // XAttribute throws on a null value, so a null in any of these fields stops the
                // run before this order is flagged.
                new XElement("VerpackVAuftrag",
                    new XAttribute("AuftragID", o.AuftragID), new XAttribute("Artikelnummer", o.Artikelnummer), new XAttribute("AuspraegungID", o.AuspraegungID),
                    new XAttribute("Charge", o.Charge), new XAttribute("Nennfuellmenge", o.Nennfuellmenge), new XAttribute("Tara", o.Tara))
                    .Save(Path.Combine(Folder, "Auftrag_" + o.AuftragID + Extension));
                // Flagged only after the file is saved. Saving overwrites an existing file of the
                // same id.
                Mandant.MainDevice.Execute("update abaVerpackVAuftraege set IstUebertragen = -1 where Mandant = @Mandant and AuftragID = @AuftragID", new { Mandant = Mandant.Id, o.AuftragID });
            }
        }
    }
}
