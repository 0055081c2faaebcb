/*
 * Stores and looks up the rows of abaBedarfsDeckerRef that tie a sales line to its demand coverer.
 * Insert writes one row per coverer made. GetBedarfsDeckerRefItem reads back a row for a line,
 * delivery date and demand cause.
 */
using System;
using System.Linq;
using belnetor.Sage100.Integration.Data;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Entities;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.DataAccess
{
    public static class BedarfsDeckerRefData
    {
        public static void Insert(Mandant man, BedarfsDeckerRefItem item)
        {
            // The cause is written as a short, matching the cast in the lookup. Coverer ids that
            // the item's mode does not set stay 0 in the item and are stored as 0.
            man.MainDevice.Execute("insert into abaBedarfsDeckerRef (Mandant, Uuid, BelPosID, Liefertermin, Bedarfsverursacher, ModeName, MengeBasis, DispoStapelPosId, FaBelId, BelPosIdEinkauf, DeckerTermin) " +
                                   "values (@Mandant, @Uuid, @BelPosID, @Liefertermin, @Bedarfsverursacher, @ModeName, @MengeBasis, @DispoStapelPosId, @FaBelId, @BelPosIdEinkauf, @DeckerTermin)",
                new
                {
                    Mandant = man.Id, item.Uuid, item.BelPosID, item.Liefertermin, Bedarfsverursacher = (short)item.Bedarfsverursacher, item.ModeName, item.MengeBasis,
                    item.DispoStapelPosId, item.FaBelId, item.BelPosIdEinkauf, item.DeckerTermin
                });
        }

        /// <summary>
        /// The coverer of the sales line for the delivery date and demand cause; null when there is none.
        /// </summary>
        public static BedarfsDeckerRefItem GetBedarfsDeckerRefItem(Mandant man, int belPosId, DateTime liefertermin, DispositionBedarfsverursacher verursacher)
        {
            // The argument is cut to its day, so a time part in it does not block a match. With
            // several matching rows, the first one returned is taken; the query sets no order.
            return man.MainDevice.Query<BedarfsDeckerRefItem>("select * from abaBedarfsDeckerRef where Mandant = @Mandant and BelPosID = @belPosId and Liefertermin = @liefertermin and Bedarfsverursacher = @verursacher",
                new { Mandant = man.Id, belPosId, liefertermin = liefertermin.Date, verursacher = (short)verursacher }).FirstOrDefault();
        }
    }
}
