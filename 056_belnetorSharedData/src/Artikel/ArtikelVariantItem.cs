namespace belnetor.Shared.Data
{
    /// <summary>
    /// A variant of an article (KHKArtikelVarianten); variant 0 is the article itself.
    /// </summary>
    public class ArtikelVariantItem
    {
        public short Mandant { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public string EANNummer { get; set; }
    }
}
