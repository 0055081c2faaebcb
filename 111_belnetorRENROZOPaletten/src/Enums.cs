namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// Option 250203942: what the applicator import does with a shipping unit that exists already.
    /// </summary>
    public enum LogopackImportVorhandenePalette
    {
        Fehler = 0,
        Update = 1,
    }

    /// <summary>
    /// Option 250203929: when a printed pallet label counts as finish-scanned.
    /// </summary>
    public enum PalEtikettSofortScannenBuchen
    {
        Nie = 0,
        BeimDruck = 1,
        BeimScan = 2,
        NurManAP = 3,
    }

    /// <summary>
    /// Option PROP_PAL_PPSRM_MIT_UNTERBAUGRUPPEN: which consumers a complete finish report reports too.
    /// </summary>
    public enum UnterbauGruppenFMAuswahl
    {
        Keine = 0,
        AlleVerbraeucherFM = 1,
    }

    /// <summary>
    /// Option numbers of the pallet module.
    /// </summary>
    public enum PropertyDataDefault
    {
        PROP_PAL_PPSRM_MIT_UNTERBAUGRUPPEN = 250203940,
    }
}
