namespace belnetor.MDE.Interface
{
    /// <summary>
    /// Ids of the device's texts (table abaSysStrings, resource "*") and messages (abaSysMessages)
    /// used by the login form. Ids the main form uses for the same text are the same here.
    /// </summary>
    public static class StringCodes
    {
        public const int ADMIN = 39;
        public const int BELEGSERFASSUNG = 174;
        public const int DATEN_SENDEN_AENDERUNG = 191;
        public const int BEENDEN = 205;
        public const int MENU = 206;
        public const int EINSTELLUNGEN = 207;
        public const int KENNWORT = 276;
        public const int DATENBANK = 600;
        public const int MANDANT = 601;
        public const int BENUTZER = 602;
        public const int PASSWORT = 603;
        public const int ANMELDEN = 604;

        // messages
        public const int PASSWORT_UNGUELTIG = 5600;
        public const int BEENDEN_ABFRAGE = 5601;
        public const int MANDANT_NICHT_ERKANNT = 5602;
        public const int KENNWORT_FALSCH = 5603;
    }
}
