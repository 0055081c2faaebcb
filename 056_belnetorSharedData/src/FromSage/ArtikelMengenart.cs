namespace belnetor.Shared.FromSage
{
    /// <summary>
    /// The unit a quantity is given in: the stock (base) unit or the sales unit.
    /// </summary>
    public enum ArtikelMengenart
    {
        Lager = 0,
        Verkaufsmengeneinheit = 1,
    }
}
