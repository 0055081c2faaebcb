/*
 * Derives a pallet's release status from the batches on its positions. Positions without a batch
 * are skipped.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using belnetor.RENROZO.Chargen;

namespace belnetor.RENROZO.Paletten
{
    public static class PaletteDataFunctions
    {
        /// <summary>
        /// The pallet is blocked when a batch on it is (the new batches or the stored ones).
        /// </summary>
        public static void InitFreigabeStatus(IDbConnection conn, IDbTransaction trans, short manId, string vorgang, PaletteItem pal, List<ChargeItem> neueChargen)
        {
            // The status starts at Frei and only rises, so the highest batch status wins and the
            // pallet stays Frei only if no batch has a higher one.
            short status = FreigabeFunctions.Frei;
            foreach (var pos in pal.Positionen.Where(p => !string.IsNullOrEmpty(p.Charge)))
            {
                // Batches made in the same run are not stored yet, so they are matched in the list
                // first by article, variant and batch. Only then is the database asked.
                var charge = neueChargen.FirstOrDefault(c => c.Artikel == pos.Artikelnummer && c.AuspraegungId == pos.AuspraegungID && c.Charge == pos.Charge)
                    ?? ChargeData.Get(conn, manId, pos.Artikelnummer, pos.AuspraegungID, pos.Charge, trans);
                // A batch found nowhere leaves the status unchanged.
                if (charge != null && charge.FreigabeStatus > status) status = charge.FreigabeStatus;
            }
            pal.FreigabeStatus = status;
        }
    }
}
