/*
 * Reads one load carrier of a company from abaLadungstraeger, either by its code (Kennzeichen) or
 * by its id, and renames the columns to the item's properties.
 */
using System.Data;
using Dapper;

namespace belnetor.RENROZO.Paletten
{
    public static class LadungstraegerData
    {
        public static LadungstraegerItem Get(IDbConnection conn, IDbTransaction trans, short manId, string kennung)
        {
            // Gewicht is read as Tara. A missing row gives null.
            return conn.QueryFirstOrDefault<LadungstraegerItem>("select LadungstraegerID, Kennzeichen as Kennung, Bezeichnung, Gewicht as Tara from abaLadungstraeger where Mandant = @manId and Kennzeichen = @kennung", new { manId, kennung }, trans);
        }

        public static LadungstraegerItem Get(IDbConnection conn, IDbTransaction trans, short manId, int id)
        {
            return conn.QueryFirstOrDefault<LadungstraegerItem>("select LadungstraegerID, Kennzeichen as Kennung, Bezeichnung, Gewicht as Tara from abaLadungstraeger where Mandant = @manId and LadungstraegerID = @id", new { manId, id }, trans);
        }
    }
}
