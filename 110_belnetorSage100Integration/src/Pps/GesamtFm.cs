using System.Collections.Generic;
using belnetor.RENROZO.Paletten;
using belnetor.Shared.Data;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.Fertigungsauftrag;
using Sagede.OfficeLine.Pps.RueckmeldungEngine;

namespace belnetor.Sage100.Integration.Pps
{
    /// <summary>
    /// Complete finish report of a production order: Prepare builds the reports, Execute saves them.
    /// </summary>
    public partial class GesamtFm
    {
        public GesamtFm(Mandant man)
        {
            Mandant = man;
        }

        public Mandant Mandant { get; }
        public bool MitUnterbaugruppenFertigmelden { get; set; }
        public GesamtFmConfig Config { get; } = new GesamtFmConfig();
        public List<Rueckmeldung> Rueckmeldungen { get; } = new List<Rueckmeldung>();

        /// <summary>
        /// The finish report of the order for the quantity (stock unit).
        /// </summary>
        public void Prepare(Fertigungsauftrag fa, decimal menge, ArtikelItem artikel, ArtikelVariantItem variante)
        {
            var rm = RueckmeldungProvider.CreateRueckmeldung(Mandant, fa.BelegHandle, 6, artikel, variante, new MengePosition { MengeBasis = menge, Menge = menge });
            rm.MaterialZugangArt = Config.MaterialZugangArt;
            Rueckmeldungen.Add(rm);
        }

        /// <summary>
        /// Saves the reports and adds the reported quantity to the order document, which the finish flag finishes;
        /// an order already finished takes no further report.
        /// </summary>
        public void Execute()
        {
            if (FaBeleg != null && FaBeleg.Status != 0)
            {
                Errors.AppendError(2, "Fertigungsauftrag " + FaBeleg.BelegHandle + " ist bereits beendet");
                return;
            }
            RueckmeldungProvider.SaveRueckmeldungen(Mandant, Rueckmeldungen);
            if (FaBeleg == null) return;
            FaBeleg.Istmenge += IstMenge;
            if (MitFertigungsauftragBeenden) FaBeleg.Status = 1;
            FaBeleg.Save();
        }
    }

    public class GesamtFmConfig
    {
        public Rueckmeldung.MaterialZugangArten MaterialZugangArt { get; set; }
    }
}
