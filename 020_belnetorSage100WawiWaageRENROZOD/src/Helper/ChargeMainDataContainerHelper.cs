using System.Collections.Generic;
using belnetor.Sage100.Wawi.RENROZO.Chargen;
using belnetor.Sage100.Wawi.Waage.RENROZO.RealTimeData.DataContainers.Charge;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.Helper
{
    /// <summary>
    /// Copies a batch into its screen data container and the edited fields back.
    /// </summary>
    public static class ChargeMainDataContainerHelper
    {
        public static void FillDataContainer(Mandant man, ChargeMainDataContainer container, ChargeMainContainer charge)
        {
            container.Artikel = charge.Artikel;
            container.AuspraegungID = charge.AuspraegungID;
            container.Charge = charge.Charge;
            container.Verfallsdatum = charge.Verfallsdatum;
            container.Langtext = charge.Langtext;
            container.VerpackungVAuftraege = (List<VerpackungVAuftrag>)charge.ParameterBag.ObjectValues[VerpackungHelper.KeyOrders] ?? new List<VerpackungVAuftrag>();
            container.VerpackungVStatistik = (List<VerpackungVStatistik>)charge.ParameterBag.ObjectValues[VerpackungHelper.KeyStatistik] ?? new List<VerpackungVStatistik>();
        }

        /// <summary>
        /// The batch's editable fields; the scale's orders and statistics are not edited on screen.
        /// </summary>
        public static void FillBo(Mandant man, ChargeMainDataContainer container, ChargeMainContainer charge)
        {
            charge.Verfallsdatum = container.Verfallsdatum;
            charge.Langtext = container.Langtext;
        }
    }
}
