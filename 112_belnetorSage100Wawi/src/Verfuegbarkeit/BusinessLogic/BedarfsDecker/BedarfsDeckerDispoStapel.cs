/*
 * Writes and reads lines of the purchase MRP batch. Create takes the next number from the
 * company's counter for this table, inserts the line with the supplier found for the article
 * variant, and returns that number. GetDispoStapelPosition reads a line back by company and that
 * number.
 */
using System;
using belnetor.Sage100.Integration.Data;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Entities;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker
{
    /// <summary>
    /// Lines of the purchase MRP batch (KHKDispoStapel).
    /// </summary>
    public static class BedarfsDeckerDispoStapel
    {
        public static int Create(Mandant man, string artikelnummer, int auspraegungId, decimal mengeBasis, DateTime bedarfstermin)
        {
            var id = man.GetTan("KHKDispoStapel");
            // The supplier is looked up while the parameters are built, so a variant without a
            // supplier throws before the insert runs.
            man.MainDevice.Execute("insert into KHKDispoStapel (Mandant, DispoStapelPosId, Artikelnummer, AuspraegungID, MengeBasis, Bedarfstermin, Lieferant) values (@Mandant, @id, @artikelnummer, @auspraegungId, @mengeBasis, @bedarfstermin, @lieferant)",
                new { Mandant = man.Id, id, artikelnummer, auspraegungId, mengeBasis, bedarfstermin, lieferant = Lieferanten.Get(man, artikelnummer, auspraegungId) });
            return id;
        }

        /// <summary>The batch line; null when there is none.</summary>
        public static DispoStapelPosition GetDispoStapelPosition(Mandant man, int dispoStapelPosId)
        {
            return man.MainDevice.QueryFirstOrDefault<DispoStapelPosition>("select * from KHKDispoStapel where Mandant = @Mandant and DispoStapelPosId = @dispoStapelPosId", new { Mandant = man.Id, dispoStapelPosId });
        }
    }
}
