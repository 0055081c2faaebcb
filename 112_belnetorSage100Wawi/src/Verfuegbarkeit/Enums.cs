namespace belnetor.Sage100.Wawi.Verfuegbarkeit
{
    public static class Enums
    {
        /// <summary>
        /// What covers the demand of a sales line.
        /// </summary>
        public enum BedarfsdeckerModus
        {
            Bestellung = 0,
            DispoStapelEinkauf = 1,
            Fertigungsauftrag = 2,
            DispoStapelProduktion = 3,
        }
    }
}
