using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Chargen.DCM
{
    /// <summary>
    /// Context of the hook raised when a batch has been loaded.
    /// </summary>
    public class DcmContextChargeMainContainer : DcmContextEngine
    {
        public ChargeMainContainer ChargeMainContainer { get; set; }
    }
}
