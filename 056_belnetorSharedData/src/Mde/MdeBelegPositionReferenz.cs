/*
 * Carries one reference row as Dapper fills it by column name in MdeBelegeData.Get, which attaches
 * it to the position with the same MdeBelPosID.
 */
namespace belnetor.Shared.Data
{
    /// <summary>
    /// A reference of an MDE position to a position of the target document
    /// (abaMdeBelegePositionenReferenz).
    /// </summary>
    public class MdeBelegPositionReferenz
    {
        /// <summary>
        /// Back-link set by MdeBelegeData.Get after loading; it stays null until that method sets
        /// it.
        /// </summary>
        public MdeBelegPosition Parent { get; set; }

        public short Mandant { get; set; }
        public string MachineID { get; set; }
        public int SessionID { get; set; }
        public long MdeBelID { get; set; }
        public int MdeBelPosID { get; set; }
        public int ReferenzBelPosID { get; set; }
        public long ReferenzBelID { get; set; }
        public string Referenznummer { get; set; }
        public string ReferenzTyp { get; set; }
        public decimal Menge { get; set; }
        public decimal MengeBasis { get; set; }
        public int VorPosID { get; set; }
        public string Kostenstelle { get; set; }
        public string Kostentraeger { get; set; }
        public short IstVerarbeitet { get; set; }
    }
}
