using System;
using System.Data;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class ChargeData
    {
        /// <summary>
        /// The best-before date of the batch in the ERP's KHKChargen; null when the batch is unknown
        /// or has none.
        /// </summary>
        public static DateTime? GetVerfallsdatum(IDbConnection db, IDbTransaction transaction, short manId, string artikelnummer, int auspraegungId, string charge)
        {
            return db.ExecuteScalar<DateTime?>("SELECT Verfallsdatum FROM KHKChargen WHERE Mandant = @manId AND Artikel = @artikelnummer"
                + " AND AuspraegungID = @auspraegungId AND Charge = @charge", new { manId, artikelnummer, auspraegungId, charge }, transaction);
        }
    }
}
