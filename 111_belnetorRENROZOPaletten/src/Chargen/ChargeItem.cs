using System;
using belnetor.Shared.Data;

namespace belnetor.RENROZO.Chargen
{
    /// <summary>
    /// A batch of an article (host table KHKChargen) with its production data and release status.
    /// </summary>
    public class ChargeItem : IUserDefinedFieldsItem
    {
        public short Mandant { get; set; }
        public string Artikel { get; set; }
        public int AuspraegungId { get; set; }
        public string Charge { get; set; }
        public DateTime? Verfallsdatum { get; set; }
        public string Langtext { get; set; }
        public string MaschinenNr { get; set; }
        public int? FaBelId { get; set; }
        public int? SchichtID { get; set; }
        public short FreigabeStatus { get; set; }
        public UserDefinedFields UserDefinedFields { get; set; } = new UserDefinedFields();
        public string UserDefinedFieldsClassName => "KHKChargen";
    }
}
