/*
 * Holds one pallet row with its positions. Positions are added with the next number, the load
 * carrier sets the tare, and Calculate renumbers the positions and sums the gross weight.
 */
using System;
using System.Linq;
using belnetor.Shared.Data;

namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// A pallet (abaPaletten) with its positions.
    /// </summary>
    public class PaletteItem : PaletteKey, IUserDefinedFieldsItem
    {
        public short Mandant { get; set; }
        /// <summary>
        /// Assigned by GetNewPalette or read from the row; positions copy it when they are added.
        /// </summary>
        public int PalID { get; set; }
        public string MaschinenNr { get; set; }
        public int? SchichtID { get; set; }
        public string RFID { get; set; }
        public int LagerplatzID { get; set; }
        public DateTime? Herstellungsdatum { get; set; }
        public int? ProdAuftragNr { get; set; }
        /// <summary>
        /// PalettenManager.Execute stores this and the other bool flags as -1 for true and 0 for
        /// false.
        /// </summary>
        public bool IstAnbruchPalette { get; set; }
        public bool IstInBestand { get; set; }
        public int? LadungstraegerID { get; set; }
        public decimal Taragewicht { get; set; }
        public decimal Bruttogewicht { get; set; }
        /// <summary>
        /// Set by PaletteDataFunctions.InitFreigabeStatus to the highest status of the batches on
        /// the pallet.
        /// </summary>
        public short FreigabeStatus { get; set; }
        public string Mitarbeiternummer { get; set; }
        public string Langtext { get; set; }
        public DateTime? GedrucktDatum { get; set; }
        public DateTime? GescanntDatum { get; set; }
        public bool IstScanVerarbeitet { get; set; }
        public bool IstScanVerarbeitetFehler { get; set; }
        public string ScanVerarbeitetMeldung { get; set; }
        public bool IstVerarbeitet2Fertigmeldung { get; set; }
        public bool IstGeloescht { get; set; }
        public PalettePositionen Positionen { get; set; } = new PalettePositionen();
        public UserDefinedFields UserDefinedFields { get; set; } = new UserDefinedFields();
        public string UserDefinedFieldsClassName => "abaPaletten";

        public PalettePosItem AddPosition(ArtikelItem artikel, int auspraegungId, decimal menge, UserDefinedFields userDefinedFields)
        {
            // The position number is Count + 1, so numbers stay gapless only while no position is
            // removed; Calculate(true) renumbers them. Menge and MengeBasis both take menge in the
            // article's stock unit, and null user fields become an empty set.
            var pos = new PalettePosItem
            {
                Mandant = Mandant,
                PalID = PalID,
                Position = Positionen.Count + 1,
                Artikelnummer = artikel.Artikelnummer,
                AuspraegungID = auspraegungId,
                Mengeneinheit = artikel.Lagermengeneinheit,
                Menge = menge,
                MengeBasis = menge,
                UserDefinedFields = userDefinedFields ?? new UserDefinedFields()
            };
            Positionen.Add(pos);
            return pos;
        }

        public void SetLadungstraeger(LadungstraegerItem lad)
        {
            // Null clears the carrier and sets the tare to 0.
            LadungstraegerID = lad?.LadungstraegerID;
            Taragewicht = lad?.Tara ?? 0;
        }

        /// <summary>
        /// Numbers the positions and totals the gross weight (load carrier and positions).
        /// </summary>
        public void Calculate(bool positionen)
        {
            if (positionen)
                for (int i = 0; i < Positionen.Count; i++) Positionen[i].Position = i + 1;
            // Example: a tare of 25 and positions weighing 100 and 150.5 give a gross weight of
            // 275.5.
            Bruttogewicht = Taragewicht + Positionen.Sum(p => p.Gewicht);
        }
    }
}
