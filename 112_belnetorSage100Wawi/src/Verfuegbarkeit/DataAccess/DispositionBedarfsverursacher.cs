namespace belnetor.Sage100.Wawi.Verfuegbarkeit.DataAccess
{
    /// <summary>
    /// What caused a demand; a sales line is the default.
    /// </summary>
    public enum DispositionBedarfsverursacher
    {
        Verkauf = 0,
        Fertigung = 1,
    }
}
