/*
 * Converts a quantity position into a stock-engine position on its bin, adding its batch when it
 * has one.
 */
using belnetor.RENROZO.Paletten;
using Sagede.OfficeLine.Wawi.LagerEngine;

namespace belnetor.Sage100.Integration.Lager
{
    public static class MengePositionExtensions
    {
        public static LagerPosition ToLagerPosition(this MengePosition pos)
        {
            // The bin ID fills both PlatzHandle and PlatzId.
            var ret = new LagerPosition { PlatzHandle = pos.PlatzID, PlatzId = pos.PlatzID, Menge = pos.Menge, MengeBasis = pos.MengeBasis };
            // The batch entry gets the base quantity, not Menge.
            if (!string.IsNullOrEmpty(pos.Charge)) ret.Chargen.Add(new ChargenEintrag { Charge = pos.Charge, Menge = pos.MengeBasis });
            return ret;
        }
    }
}
