/*
 * Both loaders read through the client's main device connection and pass its current transaction,
 * so they see rows written in that transaction. Their lists go into ParameterBag under KeyOrders
 * and KeyStatistik, where ChargeMainDataContainerHelper reads them.
 */
using System.Collections.Generic;
using System.Linq;
using belnetor.Sage100.Wawi.RENROZO.Chargen;
using Dapper;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.Helper
{
    /// <summary>
    /// Loads the packaging-ordinance data of a batch into the batch's ParameterBag.
    /// </summary>
    public static class VerpackungHelper
    {
        public const string KeyOrders = "VerpackungVOrders";
        public const string KeyStatistik = "VerpackungVStatistik";

        public static void LoadVerpackungVOrders(Mandant man, ChargeMainContainer charge)
        {
            const string sql = "select * from abaVerpackVAuftraege where Mandant = @Mandant and Artikelnummer = @Artikel and AuspraegungID = @AuspraegungID and Charge = @Charge order by AuftragID";
            var con = man.MainDevice.GenericConnection;
            // Dapper binds Artikel, AuspraegungID and Charge from the batch by property name, and
            // Mandant from the client id.
            charge.ParameterBag.ObjectValues[KeyOrders] = con.Connection.Query<VerpackungVAuftrag>(sql,
                new { Mandant = man.Id, charge.Artikel, charge.AuspraegungID, charge.Charge }, con.Transaction).ToList();
        }

        /// <summary>
        /// The statistics of the batch's orders; the orders must be loaded first.
        /// </summary>
        public static void LoadVerpackungVStatistik(Mandant man, ChargeMainContainer charge)
        {
            var orders = (List<VerpackungVAuftrag>)charge.ParameterBag.ObjectValues[KeyOrders];
            const string sql = "select * from abaVerpackVStatistik where Mandant = @Mandant and AuftragID in @ids order by StatistikID";
            var con = man.MainDevice.GenericConnection;
            // Dapper expands the id list into one parameter per order, so orders 5 and 7 give in
            // (@ids1,@ids2).
            charge.ParameterBag.ObjectValues[KeyStatistik] = con.Connection.Query<VerpackungVStatistik>(sql,
                new { Mandant = man.Id, ids = orders.Select(o => o.AuftragID).ToList() }, con.Transaction).ToList();
        }
    }
}
