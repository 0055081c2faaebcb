namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// How a PalettenManager books: the kind of run (e.g. "FM" finish report) and whether the
    /// pallet goes into stock when saved.
    /// </summary>
    public class BehaviorConfig
    {
        public string Vorgang { get; set; } = "";
        public bool InBestandBuchen { get; set; }
    }
}
