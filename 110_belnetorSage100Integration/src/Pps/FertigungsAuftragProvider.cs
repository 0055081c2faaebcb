/*
 * Loads production orders and looks up their article and variant on the company's main connection
 * and transaction.
 */
using belnetor.Shared.Data;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.Fertigungsauftrag;
using Sagede.OfficeLine.Shared;
using belnetor.Sage100.Integration.Data;

namespace belnetor.Sage100.Integration.Pps
{
    public static class FertigungsAuftragProvider
    {
        /// <summary>
        /// The production order; throws when there is none.
        /// </summary>
        public static Fertigungsauftrag Get(Mandant man, int faBelId)
        {
            var fa = new Fertigungsauftrag(man);
            // A false result from Load becomes an exception, so callers never receive an unloaded
            // order.
            if (!fa.Load(faBelId)) throw new OfficeLineException("Fertigungsauftrag " + faBelId + " nicht vorhanden");
            return fa;
        }

        public static ArtikelItem ArtikelItem(this Fertigungsauftrag fa, Mandant man)
        {
            return ArtikelData.Get(man.MainDevice.RealConnection(), man.MainDevice.RealTransaction(), man.Id, fa.Artikelnummer, true);
        }

        /// <summary>
        /// This calls ArtikelItem, so the article is read once more on each call.
        /// </summary>
        public static ArtikelVariantItem ArtikelVariant(this Fertigungsauftrag fa, Mandant man)
        {
            // Null when the article is not found; otherwise the result is the variant whose
            // AuspraegungID matches the order's.
            return fa.ArtikelItem(man)?.Varianten.Find(v => v.AuspraegungID == fa.AuspraegungID);
        }
    }
}
