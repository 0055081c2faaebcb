/*
 * Writes and reads lines of the production MRP batch. Create takes the next number from the
 * company's counter under this table's name, inserts the line keyed by company and number, and
 * returns the number. GetDispoStapelPosition reads a line back by the same key. Unlike the
 * purchase batch, no supplier is looked up or stored.
 */
using System;
using belnetor.Sage100.Integration.Data;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Entities;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker
{
    /// <summary>
    /// Lines of the production MRP batch (KHKPpsDispoStapel).
    /// </summary>
    public static class BedarfsDeckerFaStapel
    {
        public static int Create(Mandant man, string artikelnummer, int auspraegungId, decimal mengeBasis, DateTime bedarfstermin)
        {
            var id = man.GetTan("KHKPpsDispoStapel");
            man.MainDevice.Execute("insert into KHKPpsDispoStapel (Mandant, DispoStapelPosId, Artikelnummer, AuspraegungID, MengeBasis, Bedarfstermin) values (@Mandant, @id, @artikelnummer, @auspraegungId, @mengeBasis, @bedarfstermin)",
                new { Mandant = man.Id, id, artikelnummer, auspraegungId, mengeBasis, bedarfstermin });
            return id;
        }

        /// <summary>The batch line; null when there is none.</summary>
        public static DispoStapelPosition GetDispoStapelPosition(Mandant man, int dispoStapelPosId)
        {
            return man.MainDevice.QueryFirstOrDefault<DispoStapelPosition>("select * from KHKPpsDispoStapel where Mandant = @Mandant and DispoStapelPosId = @dispoStapelPosId", new { Mandant = man.Id, dispoStapelPosId });
        }
    }
}
