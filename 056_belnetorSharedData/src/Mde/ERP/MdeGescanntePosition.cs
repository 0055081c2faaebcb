namespace belnetor.Shared.Data.ERP
{
    /// <summary>
    /// A quantity scanned on a device for a position of a target document
    /// (abaTmpMDEGescanntePositionen).
    /// </summary>
    public class MdeGescanntePosition
    {
        public short Mandant { get; set; }
        public string MachineID { get; set; }
        public long MdeBelID { get; set; }
        public int MdeBelPosID { get; set; }
        public string Artikelnummer { get; set; }
        public decimal MengeBasis { get; set; }
        public int LagerPlatzId { get; set; }
        public string SollBelegMachineId { get; set; }
        public long SollBelegMdeBelId { get; set; }
        public int SollBelegMdeBelPosId { get; set; }
    }
}
