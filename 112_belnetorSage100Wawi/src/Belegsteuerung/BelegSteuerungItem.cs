namespace belnetor.Sage100.Wawi.Belegsteuerung
{
    /// <summary>
    /// A row of a document-control view: one line of the document to make for its account.
    /// </summary>
    public class BelegSteuerungItem
    {
        public int QuellID { get; set; }
        public string Belegkennzeichen { get; set; }
        public string Konto { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public decimal Menge { get; set; }
    }
}
