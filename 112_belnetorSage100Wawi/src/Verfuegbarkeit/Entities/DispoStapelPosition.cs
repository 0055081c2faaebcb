using System;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Entities
{
    /// <summary>
    /// A line of the purchase or production MRP batch.
    /// </summary>
    public class DispoStapelPosition
    {
        public int DispoStapelPosId { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public decimal MengeBasis { get; set; }
        public DateTime? Bedarfstermin { get; set; }
    }
}
