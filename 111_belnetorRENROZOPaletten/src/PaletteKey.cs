namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// A pallet by shipping unit and year.
    /// </summary>
    public class PaletteKey
    {
        public long Versandeinheit { get; set; }
        public short Belegjahr { get; set; }

        public string CollectionKey => Versandeinheit + "/" + Belegjahr;
    }
}
