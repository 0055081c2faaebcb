/*
 * Numbers the tag types that reader calls and RfidTag use, with Auto as zero, so an unset TagType
 * field reads as Auto.
 */
namespace ZensaLix
{
    /// <summary>
    /// Defines the <see cref="TagType" />.
    /// </summary>
    public enum TagType
    {
        Auto = 0,
        ISO14443A = 1,
        ISO14443B = 2,
        ISO15693 = 3,
        TagItHF = 4,
        ICodeSL1 = 5,
        PicoTag = 6,
        EPC1Gen2 = 7,
        EPC1Gen1 = 8,
        EPC0 = 9,
        ISO180006A = 10,
        ISO180006B = 11,
        ISO15693ASK10 = 12,
        ISO15693ASK100 = 13,
    }
}
