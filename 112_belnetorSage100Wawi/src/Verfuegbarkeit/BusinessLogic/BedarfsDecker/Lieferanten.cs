/*
 * Finds the supplier of an article variant; the purchase batch writes the result into each new
 * line.
 */
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker
{
    static class Lieferanten
    {
        /// <summary>
        /// The variant's main supplier, else its last one; throws when it has neither.
        /// </summary>
        public static string Get(Mandant man, string artikelnummer, int auspraegungId)
        {
            // NULLIF turns an empty main supplier into null, so ISNULL falls back to the last
            // supplier; e.g. Hauptlieferant '' and LetzterLieferant 'K1' gives 'K1'.
            var lieferant = man.MainDevice.QueryFirstOrDefault<string>("select ISNULL(NULLIF(Hauptlieferant, ''), LetzterLieferant) from KHKArtikelVarianten where Mandant = @Mandant and Artikelnummer = @artikelnummer and AuspraegungID = @auspraegungId",
                new { Mandant = man.Id, artikelnummer, auspraegungId });
            // Hit when no variant row matches, or when both columns are empty or null.
            if (string.IsNullOrEmpty(lieferant)) throw new OfficeLineException("Artikel " + artikelnummer + " hat keinen Lieferanten");
            return lieferant;
        }
    }
}
