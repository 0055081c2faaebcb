namespace ZensaLix
{
    // interface type

    /// <summary>
    /// Defines the <see cref="InterfaceType" />.
    /// </summary>
    public enum InterfaceType
    {
        /// <summary>
        /// Implicit values 0, 1, 2; reordering changes the numbers, and Usb, as 0, is the default.
        /// </summary>
        Usb, Ethernet, RS232
    }
}
