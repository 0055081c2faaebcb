/*
 * Reads articles and their variants from the ERP tables with Dapper, always filtered by Mandant.
 * Each query uses the caller's connection and transaction.
 */
using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class ArtikelData
    {
        /// <summary>
        /// The article, with its variants when asked; null when there is none.
        /// </summary>
        public static ArtikelItem Get(IDbConnection conn, IDbTransaction trans, short manId, string artikelnummer, bool mitVarianten)
        {
            var artikel = conn.QueryFirstOrDefault<ArtikelItem>("select Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit from KHKArtikel where Mandant = @manId and Artikelnummer = @artikelnummer",
                new { manId, artikelnummer }, trans);
            // Variants are loaded only for an article that exists and only when asked for;
            // otherwise Varianten stays the empty list from ArtikelItem. They are ordered by
            // AuspraegungID, so variant 0 comes first.
            if (artikel != null && mitVarianten)
                artikel.Varianten = conn.Query<ArtikelVariantItem>("select Mandant, Artikelnummer, AuspraegungID, EANNummer from KHKArtikelVarianten where Mandant = @manId and Artikelnummer = @artikelnummer order by AuspraegungID",
                    new { manId, artikelnummer }, trans).ToList();
            return artikel;
        }

        /// <summary>
        /// The variant with the EAN; null when there is none.
        /// </summary>
        public static ArtikelVariantItem GetVarianteByEAN(IDbConnection conn, IDbTransaction trans, short manId, string ean)
        {
            // If several variants share the EAN, the first row the server returns is used, since
            // no order is given.
            return conn.QueryFirstOrDefault<ArtikelVariantItem>("select Mandant, Artikelnummer, AuspraegungID, EANNummer from KHKArtikelVarianten where Mandant = @manId and EANNummer = @ean",
                new { manId, ean }, trans);
        }
    }
}
