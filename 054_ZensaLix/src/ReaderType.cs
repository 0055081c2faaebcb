namespace ZensaLix
{
    // REader TYpe

    /// <summary>
    /// Defines the <see cref="ReaderType" />.
    /// </summary>
    public enum ReaderType
    {
        /// <summary>
        /// The numbers are set explicitly, so changing one changes what existing code and stored
        /// values mean.
        /// </summary>
        QuasarMR1 = 0,
        QuasarSR = 1,
        DeskID_ISO = 2,
        QuasarMX = 3,
        QR15 = 4,
    }
}
