namespace belnetor.Sage100.Integration
{
    /// <summary>
    /// The licence mode a scheduled task asks for; the scheduler keeps one Mandant per mode
    /// (a mode other than Standard gets its own cache entry).
    /// </summary>
    public enum LicenseModeEnum
    {
        Standard = 0,
    }
}
