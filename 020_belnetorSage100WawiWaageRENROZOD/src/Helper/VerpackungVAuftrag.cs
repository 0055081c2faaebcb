using System;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.Helper
{
    /// <summary>
    /// A filling order of a batch for the scale (abaVerpackVAuftraege).
    /// </summary>
    public class VerpackungVAuftrag
    {
        public int AuftragID { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public string Charge { get; set; }
        public decimal Nennfuellmenge { get; set; }
        public decimal Tara { get; set; }
        public bool IstUebertragen { get; set; }
        public DateTime? Erstellt { get; set; }
    }
}
