namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Entry of the serial numbers of a position from the stock of the bin: the serial-number form under its own name.
    /// </summary>
    public partial class frmBelPosSeriennrMitLagerBestand : frmBelPosSeriennr
    {
        public frmBelPosSeriennrMitLagerBestand(Beleg beleg, BelegPosition position, DBManager dbManager)
            : base(beleg, position, dbManager)
        {
            this.Name = "frmBelPosSeriennrMitLagerBestand";
        }
    }
}
