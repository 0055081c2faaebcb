using System;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.Helper
{
    /// <summary>
    /// Weighing statistics of a filling order read back from the scale (abaVerpackVStatistik).
    /// </summary>
    public class VerpackungVStatistik
    {
        public int StatistikID { get; set; }
        public int AuftragID { get; set; }
        public int Anzahl { get; set; }
        public decimal Mittelwert { get; set; }
        public decimal Standardabweichung { get; set; }
        public int AnzahlTU1 { get; set; }
        public int AnzahlTU2 { get; set; }
        public DateTime? Datum { get; set; }
        public string Datei { get; set; }
    }
}
