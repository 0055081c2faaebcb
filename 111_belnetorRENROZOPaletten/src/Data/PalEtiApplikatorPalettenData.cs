/*
 * Reads the applicator pallet records still to be imported, with their batches, and writes back an
 * import's flags and messages.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using belnetor.Shared.Data;
using Dapper;

namespace belnetor.RENROZO.Paletten.Data
{
    public static class PalEtiApplikatorPalettenData
    {
        /// <summary>
        /// Records not imported yet and changed records whose change is not imported, without
        /// failed ones, with their batches.
        /// </summary>
        public static List<PalEtiApplikatorPalettenItem> GetUnprocessed(IDbConnection conn, IDbTransaction trans)
        {
            // Failed records are left out even when they are not yet imported; rows come in
            // ascending ID order.
            const string sql = "select * from abaPalEtiApplikatorPaletten where IstFehler = 0 and (IstImportiert = 0 or (IstGeaendert <> 0 and IstAenderungImportiert = 0)) order by ID";
            var ret = DapperIntegration.QueryWithUserFields<PalEtiApplikatorPalettenItem>(conn, sql, null, trans, true).ToList();
            // One batch query runs per record, using the record's company and its ID as
            // ApplikatorID; a record without batches gets an empty list.
            foreach (var item in ret)
                item.Chargen = DapperIntegration.QueryWithUserFields<PalEtiApplikatorChargeItem>(conn, "select * from abaPalEtiApplikatorPalettenChargen where Mandant = @Mandant and ApplikatorID = @ID",
                    new { item.Mandant, item.ID }, trans, true).ToList();
            return ret;
        }

        public static void UpdateImport(IDbConnection conn, IDbTransaction trans, PalEtiApplikatorPalettenItem item)
        {
            // Only Belegjahr, the three flags and Meldungen are written, and the row is located by
            // Mandant and ID.
            conn.Execute("update abaPalEtiApplikatorPaletten set Belegjahr = @Belegjahr, IstImportiert = @IstImportiert, IstAenderungImportiert = @IstAenderungImportiert, IstFehler = @IstFehler, Meldungen = @Meldungen where Mandant = @Mandant and ID = @ID",
                new
                {
                    item.Belegjahr, IstImportiert = Flag(item.IstImportiert), IstAenderungImportiert = Flag(item.IstAenderungImportiert), IstFehler = Flag(item.IstFehler),
                    item.Meldungen, item.Mandant, item.ID
                }, trans);
        }

        /// <summary>
        /// Stores true as -1 and false as 0; for example, IstFehler true is written as -1, which
        /// GetUnprocessed's "&lt;&gt; 0" test treats as set.
        /// </summary>
        static short Flag(bool value)
        {
            return (short)(value ? -1 : 0);
        }
    }
}
