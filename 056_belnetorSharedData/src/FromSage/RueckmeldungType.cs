namespace belnetor.Shared.FromSage
{
    /// <summary>
    /// Kinds of production feedback (Rueckmeldung.RueckmeldungTyp).
    /// </summary>
    public enum RueckmeldungType
    {
        RUM_Fertigmeldung = 1,
        RUM_Materialentnahme = 2,
    }
}
