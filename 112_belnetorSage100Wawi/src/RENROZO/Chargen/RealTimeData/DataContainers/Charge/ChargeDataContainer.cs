using System;

namespace belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DataContainers.Charge
{
    /// <summary>
    /// The batch's fields as the screen shows and edits them.
    /// </summary>
    public class ChargeDataContainer
    {
        public string Artikel { get; set; }
        public int AuspraegungID { get; set; }
        public string Charge { get; set; }
        public DateTime? Verfallsdatum { get; set; }
        public string Langtext { get; set; }
    }
}
