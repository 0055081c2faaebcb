/*
 * Reads and inserts batch rows of KHKChargen with Dapper, including user-defined fields. Get finds
 * one batch by company, article, variant and batch code. Insert writes one row per item: its fixed
 * columns plus each user field as an extra column.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using belnetor.Shared.Data;
using Dapper;

namespace belnetor.RENROZO.Chargen
{
    public static class ChargeData
    {
        /// <summary>
        /// The batch; null when there is none.
        /// </summary>
        public static ChargeItem Get(IDbConnection conn, short manId, string artikel, int auspraegungId, string charge, IDbTransaction trans)
        {
            // FirstOrDefault returns the first matching row, or null when none matches.
            return DapperIntegration.QueryWithUserFields<ChargeItem>(conn, "select * from KHKChargen where Mandant = @manId and Artikel = @artikel and AuspraegungID = @auspraegungId and Charge = @charge",
                new { manId, artikel, auspraegungId, charge }, trans, true).FirstOrDefault();
        }

        public static void Insert(IDbConnection conn, IDbTransaction trans, List<ChargeItem> chargen)
        {
            // Each item is a separate insert in the given transaction; an empty list writes
            // nothing.
            foreach (var c in chargen)
            {
                // The property names of this anonymous object serve as both column and parameter
                // names.
                var values = new { c.Mandant, c.Artikel, AuspraegungID = c.AuspraegungId, c.Charge, c.Langtext, c.Verfallsdatum, c.MaschinenNr, c.FaBelId, c.SchichtID, c.FreigabeStatus };
                var p = new DynamicParameters();
                var names = values.GetType().GetProperties().Select(pi => pi.Name).ToList();
                foreach (var pi in values.GetType().GetProperties()) p.Add(pi.Name, pi.GetValue(values));
                // A null field list is treated as empty, so only the fixed columns are written.
                foreach (var f in c.UserDefinedFields ?? new UserDefinedFields())
                {
                    names.Add(f.Name);
                    p.Add(f.Name, f.Value);
                }
                // For example, with one user field USER_X the statement lists [Mandant] …
                // [FreigabeStatus], [USER_X] and values @Mandant … @FreigabeStatus, @USER_X.
                conn.Execute("insert into KHKChargen (" + string.Join(", ", names.Select(n => "[" + n + "]")) + ") values (" + string.Join(", ", names.Select(n => "@" + n)) + ")", p, trans);
            }
        }
    }
}
