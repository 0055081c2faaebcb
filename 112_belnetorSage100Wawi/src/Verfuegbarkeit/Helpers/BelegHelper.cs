/*
 * Loads the purchase order holding a purchase line in two steps: the line's document id is read
 * first, then the document is loaded through the ERP's document object.
 */
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Sagede.OfficeLine.Wawi.Tools;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Helpers
{
    public static class BelegHelper
    {
        /// <summary>
        /// The purchase order holding the line; null when there is none.
        /// </summary>
        public static Beleg GetEkBeleg(Mandant man, int belPosIdEinkauf)
        {
            var belId = man.MainDevice.QueryFirstOrDefault<int>("select BelID from KHKEKBelegePositionen where Mandant = @Mandant and BelPosID = @belPosIdEinkauf", new { Mandant = man.Id, belPosIdEinkauf });
            var beleg = new Beleg(man, Erfassungsart.Bestellung);
            // An id of 0 counts as no line and skips the load; a load that fails also gives null.
            return belId != 0 && beleg.Load(belId) ? beleg : null;
        }
    }
}
