/*
 * Row object filled by ArtikelData.Get; Varianten starts empty rather than null when variants are
 * not loaded.
 */
using System.Collections.Generic;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// An article (KHKArtikel) with its variants.
    /// </summary>
    public class ArtikelItem
    {
        public short Mandant { get; set; }
        public string Artikelnummer { get; set; }
        public string Bezeichnung1 { get; set; }
        public string Lagermengeneinheit { get; set; }
        public List<ArtikelVariantItem> Varianten { get; set; } = new List<ArtikelVariantItem>();
    }
}
