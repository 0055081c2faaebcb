/*
 * Holds one pallet position and converts it to and from the quantity record and the id pair that
 * links it to a feedback.
 */
using belnetor.Shared.Data;

namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// A position of a pallet (abaPalettenPos).
    /// </summary>
    public class PalettePosItem : IUserDefinedFieldsItem
    {
        public short Mandant { get; set; }
        /// <summary>
        /// Stays 0 until PalettenManager.Execute draws an id; Execute also uses this to tell an
        /// insert from an update.
        /// </summary>
        public int PalPosID { get; set; }
        public int PalID { get; set; }
        public int Position { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        /// <summary>
        /// Null quantities become 0 in ToMengePosition and when Execute saves the position.
        /// </summary>
        public decimal? Menge { get; set; }
        public decimal? MengeBasis { get; set; }
        public string Mengeneinheit { get; set; }
        public string Charge { get; set; }
        public decimal Gewicht { get; set; }
        public int PlatzID { get; set; }
        public UserDefinedFields UserDefinedFields { get; set; } = new UserDefinedFields();
        public string UserDefinedFieldsClassName => "abaPalettenPos";

        public void SetMenge(MengePosition menge)
        {
            // Charge and PlatzID are replaced even when the new values are empty, while an empty
            // unit keeps the current one.
            Menge = menge.Menge;
            MengeBasis = menge.MengeBasis;
            if (!string.IsNullOrEmpty(menge.Mengeneinheit)) Mengeneinheit = menge.Mengeneinheit;
            Charge = menge.Charge;
            PlatzID = menge.PlatzID;
        }

        public MengePosition ToMengePosition()
        {
            return new MengePosition
            {
                Artikelnummer = Artikelnummer,
                AuspraegungID = AuspraegungID,
                Menge = Menge.GetValueOrDefault(),
                MengeBasis = MengeBasis.GetValueOrDefault(),
                Mengeneinheit = Mengeneinheit,
                Charge = Charge,
                PlatzID = PlatzID
            };
        }

        public PalPosReference ToPalPosReference()
        {
            // PalPosID is 0 for a position not yet saved.
            return new PalPosReference { PalID = PalID, PalPosID = PalPosID };
        }
    }
}
