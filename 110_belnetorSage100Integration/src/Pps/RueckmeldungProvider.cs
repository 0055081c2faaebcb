using System.Collections.Generic;
using belnetor.RENROZO.Paletten;
using belnetor.Shared.Data;
using belnetor.Shared.FromSage;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.RueckmeldungEngine;
using Sagede.OfficeLine.Shared;

namespace belnetor.Sage100.Integration.Pps
{
    public static class RueckmeldungProvider
    {
        /// <summary>
        /// A finish report of a production order for an article variant and quantity (base unit).
        /// tplNr names the host's feedback template; only the finish-report template 6 is known.
        /// </summary>
        public static Rueckmeldung CreateRueckmeldung(Mandant man, int faNr, short tplNr, ArtikelItem artikel, ArtikelVariantItem variante, MengePosition mengenPos)
        {
            if (tplNr != 6) throw new OfficeLineException("Rueckmeldevorlage " + tplNr + " unbekannt");
            return new Rueckmeldung(man)
            {
                RueckmeldungTyp = (short)RueckmeldungType.RUM_Fertigmeldung,
                FaBelID = faNr,
                Artikelnummer = artikel.Artikelnummer,
                AuspraegungId = variante?.AuspraegungID ?? 0,
                Menge = mengenPos.MengeBasis
            };
        }

        /// <summary>
        /// Saves the reports through the host; the first one refused throws with its errors.
        /// </summary>
        public static void SaveRueckmeldungen(Mandant man, List<Rueckmeldung> rueckmeldungen)
        {
            foreach (var rm in rueckmeldungen)
                if (!rm.Save()) throw new OfficeLineException(rm.Errors.GetDescriptionSummary());
        }
    }
}
