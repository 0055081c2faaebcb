using Sagede.OfficeLine.Pps.Fertigungsauftrag;
using Sagede.OfficeLine.Shared;

namespace belnetor.Sage100.Integration.Pps
{
    /// <summary>
    /// The complete finish report as the production facade drives it: prepared from the order document,
    /// with its errors, batch and the flags the host sets.
    /// </summary>
    public partial class GesamtFm
    {
        public ApplicationStateInfo Errors { get; } = new ApplicationStateInfo();
        public int BatchId { get; set; }
        public bool MitFertigungsauftragBeenden { get; set; }
        public decimal IstMenge { get; set; }
        public Beleg FaBeleg { get; private set; }

        /// <summary>
        /// The finish report of the order document for the quantity (stock unit), for the order's article.
        /// </summary>
        public void Prepare(Beleg fa, decimal menge)
        {
            FaBeleg = fa;
            IstMenge = menge;
            Prepare(fa, menge, fa.ArtikelItem(Mandant), fa.ArtikelVariant(Mandant));
        }
    }
}
