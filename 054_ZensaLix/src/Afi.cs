namespace ZensaLix
{
    // content type of a tag

    /// <summary>
    /// Defines the <see cref="Afi" />.
    /// </summary>
    public enum Afi
    {
        /// <summary>
        /// Values fit in one byte, matching the byte AFI fields and parameters elsewhere.
        /// </summary>
        None = 0x00,
        Transport = 0x01,
        Financial = 0x02,
        Identification = 0x03,
        Telecommunication = 0x04,
        Medical = 0x05,
        Multimedia = 0x06,
        Gaming = 0x07,
        DataStorage = 0x08,
        EANUCC = 0x09,
        ISOIEC = 0x0A,
        IATA = 0x0B,
        UPU = 0x0C
    }
}
