/*
 * Row shape of the availability table, also used to carry order lines and summed stock during the
 * quantity-today run.
 */
using System;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit
{
    /// <summary>
    /// The availability of a sales line (abaVerfuegbarkeit).
    /// </summary>
    public class VerfuegbarkeitItem
    {
        public int BelPosID { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public decimal MengeBasis { get; set; }
        /// <summary>
        /// Ranges from 0 to MengeBasis, as set by the quantity-today run.
        /// </summary>
        public decimal MengeHeute { get; set; }
        public DateTime? Liefertermin { get; set; }
        /// <summary>
        /// Set by the date-shift run only when the coverers' latest date is later.
        /// </summary>
        public DateTime? LieferterminNeu { get; set; }
    }
}
