using System.Collections.Generic;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.Fertigungsauftrag;

namespace belnetor.Sage100.Integration.Pps
{
    /// <summary>
    /// Production order documents loaded once per manager, and complete finish reports prepared from them.
    /// </summary>
    public class FaBelegManager
    {
        private readonly Dictionary<int, Beleg> _belege = new Dictionary<int, Beleg>();

        public void Clear()
        {
            _belege.Clear();
        }

        /// <summary>The order document; null when there is none.</summary>
        public Beleg GetFaBeleg(Mandant man, int faBelId)
        {
            if (_belege.TryGetValue(faBelId, out var held)) return held;
            var fa = new Beleg(man);
            if (!fa.Load(faBelId)) return null;
            _belege[faBelId] = fa;
            return fa;
        }

        public GesamtFm PrepareGesamtRueckmeldung(Mandant man, int faBelId, decimal menge, bool mitUnterbaugruppen, bool mitFertigungsauftragBeenden)
        {
            var fa = GetFaBeleg(man, faBelId);
            if (fa == null) return null;
            var fm = new GesamtFm(man) { MitUnterbaugruppenFertigmelden = mitUnterbaugruppen, MitFertigungsauftragBeenden = mitFertigungsauftragBeenden };
            fm.Prepare(fa, menge);
            return fm;
        }

        /// <summary>
        /// The finish report of the quantity still open, so that the order can be finished.
        /// </summary>
        public GesamtFm PrepareGesamtRueckmeldungMaterialForFaBeenden(Mandant man, int faBelId, bool mitUnterbaugruppen)
        {
            var fa = GetFaBeleg(man, faBelId);
            if (fa == null) return null;
            var offen = fa.Menge - fa.Istmenge;
            return PrepareGesamtRueckmeldung(man, faBelId, offen > 0 ? offen : 0, mitUnterbaugruppen, true);
        }
    }
}
