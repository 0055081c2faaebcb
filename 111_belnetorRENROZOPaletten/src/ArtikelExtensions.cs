/*
 * Builds pallet settings from an article and an optional variant.
 */
using belnetor.Shared.Data;

namespace belnetor.RENROZO.Paletten
{
    public static class ArtikelExtensions
    {
        /// <summary>
        /// The pallet settings of an article variant.
        /// </summary>
        public static PalettenConfig ToPalettenConfig(this ArtikelItem artikel, ArtikelVariantItem variante)
        {
            // Without a variant, AuspraegungID is 0; the unit is always the article's stock unit.
            return new PalettenConfig { Artikelnummer = artikel.Artikelnummer, AuspraegungID = variante?.AuspraegungID ?? 0, Mengeneinheit = artikel.Lagermengeneinheit };
        }
    }

    /// <summary>
    /// Holds the article, variant and unit that a pallet is configured for.
    /// </summary>
    public class PalettenConfig
    {
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public string Mengeneinheit { get; set; }
    }
}
