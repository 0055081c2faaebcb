/*
 * Holds one load carrier. Tara comes from the Gewicht column and becomes the pallet's tare weight
 * through SetLadungstraeger.
 */
namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// A load carrier (abaLadungstraeger).
    /// </summary>
    public class LadungstraegerItem
    {
        public int LadungstraegerID { get; set; }
        public string Kennung { get; set; }
        public string Bezeichnung { get; set; }
        public decimal Tara { get; set; }
    }
}
