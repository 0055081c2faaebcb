using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.Fertigungsauftrag;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.DataAccess
{
    public static class PpsData
    {
        /// <summary>
        /// The production order; null when there is none.
        /// </summary>
        public static Fertigungsauftrag GetFabeleg(Mandant man, int faBelId)
        {
            var fa = new Fertigungsauftrag(man);
            return fa.Load(faBelId) ? fa : null;
        }
    }
}
