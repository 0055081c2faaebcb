using System;
using belnetor.Shared.FromSage;

namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// Quantities of a pallet position in its units.
    /// </summary>
    public class PalMengenCalculator
    {
        public PalMengenCalculator(PalettePosItem palPos)
        {
            PalettePos = palPos;
        }

        public PalettePosItem PalettePos { get; }

        /// <summary>
        /// The base quantity in the unit asked for; only the stock unit is known to pallets.
        /// </summary>
        public decimal GetMenge(decimal mengeBasis, ArtikelMengenart mengenart, bool runden)
        {
            if (mengenart != ArtikelMengenart.Lager) throw new NotSupportedException(mengenart.ToString());
            return runden ? Math.Round(mengeBasis, 0, MidpointRounding.AwayFromZero) : mengeBasis;
        }
    }
}
