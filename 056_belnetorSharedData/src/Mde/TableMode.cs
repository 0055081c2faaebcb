namespace belnetor.Shared.Data
{
    /// <summary>
    /// Which set of MDE document tables is read: Produktiv = abaMdeBelege, abaMdeBelegePositionen,
    /// abaMdeBelegePositionenReferenz.
    /// </summary>
    public enum TableMode
    {
        Produktiv
    }
}
