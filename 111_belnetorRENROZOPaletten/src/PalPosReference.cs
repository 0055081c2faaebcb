namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// A pallet position by its ids.
    /// </summary>
    public class PalPosReference
    {
        public int PalID { get; set; }
        public int PalPosID { get; set; }
    }
}
