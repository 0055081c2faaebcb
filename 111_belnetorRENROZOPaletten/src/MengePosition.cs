namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// A quantity of an article variant on a bin, with its batch.
    /// </summary>
    public class MengePosition
    {
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public decimal Menge { get; set; }
        public decimal MengeBasis { get; set; }
        public string Mengeneinheit { get; set; }
        public string Charge { get; set; }
        public int PlatzID { get; set; }
    }
}
