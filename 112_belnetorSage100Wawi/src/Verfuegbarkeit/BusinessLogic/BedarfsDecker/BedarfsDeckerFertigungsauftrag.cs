/*
 * Creates and saves a production order through the ERP's order object for an article variant and
 * quantity; no delivery date is passed.
 */
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.Fertigungsauftrag;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.BusinessLogic.BedarfsDecker
{
    public static class BedarfsDeckerFertigungsauftrag
    {
        /// <summary>
        /// A production order for the quantity; returns its document handle.
        /// </summary>
        public static int Create(Mandant man, string artikelnummer, int auspraegungId, decimal mengeBasis)
        {
            // The base quantity goes into Menge as it stands, with no unit conversion.
            var fa = new Fertigungsauftrag(man) { Artikelnummer = artikelnummer, AuspraegungID = auspraegungId, Menge = mengeBasis };
            fa.Save();
            return fa.BelegHandle;
        }
    }
}
