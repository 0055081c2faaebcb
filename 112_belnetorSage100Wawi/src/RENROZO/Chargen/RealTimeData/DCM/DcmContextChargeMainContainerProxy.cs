using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Chargen.RealTimeData.DCM
{
    /// <summary>
    /// Context of the hooks that copy a batch into its data container for the screen and back.
    /// </summary>
    public class DcmContextChargeMainContainerProxy : DcmContextEngine2
    {
        public ChargeMainContainer ChargeMainContainer { get; set; }
        public object DataContainer { get; set; }
    }
}
