using Sagede.OfficeLine.Engine;

namespace belnetor.RENROZO.Paletten
{
    public static class BehaviorConfigData
    {
        /// <summary>
        /// How pallets are booked when production feedback of the kind (e.g. "FM") is made for them:
        /// they go into stock.
        /// </summary>
        public static BehaviorConfig GetPpsRm(Mandant man, string vorgang)
        {
            return new BehaviorConfig { Vorgang = vorgang, InBestandBuchen = true };
        }
    }
}
