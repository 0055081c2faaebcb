/*
 * Screen container of a batch that adds the scale's packaging lists to the base batch data.
 */
using System.Collections.Generic;
using belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DataContainers.Charge;
using belnetor.Sage100.Wawi.Waage.RENROZO.Helper;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.RealTimeData.DataContainers.Charge
{
    /// <summary>
    /// The batch's screen data with its packaging-ordinance orders and statistics.
    /// </summary>
    public class ChargeMainDataContainer : ChargeDataContainer
    {
        /// <summary>
        /// Both lists start empty, so they are not null before FillDataContainer sets them.
        /// </summary>
        public List<VerpackungVAuftrag> VerpackungVAuftraege { get; set; } = new List<VerpackungVAuftrag>();
        public List<VerpackungVStatistik> VerpackungVStatistik { get; set; } = new List<VerpackungVStatistik>();
    }
}
