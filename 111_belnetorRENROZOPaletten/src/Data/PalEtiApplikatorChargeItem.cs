/*
 * Holds one batch row of an applicator pallet record, linked to it by ApplikatorID, together with
 * that table's user-defined fields.
 */
using System;
using belnetor.Shared.Data;

namespace belnetor.RENROZO.Paletten.Data
{
    /// <summary>
    /// A batch of an applicator pallet record (abaPalEtiApplikatorPalettenChargen).
    /// </summary>
    public class PalEtiApplikatorChargeItem : IUserDefinedFieldsItem
    {
        /// <summary>
        /// Matches the pallet record's ID; GetUnprocessed loads batches by this value.
        /// </summary>
        public int ApplikatorID { get; set; }
        public string Charge { get; set; }
        public DateTime? Verfallsdatum { get; set; }
        public UserDefinedFields UserDefinedFields { get; set; } = new UserDefinedFields();
        public string UserDefinedFieldsClassName => "abaPalEtiApplikatorPalettenChargen";
    }
}
