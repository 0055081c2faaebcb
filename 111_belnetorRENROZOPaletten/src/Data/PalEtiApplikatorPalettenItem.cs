/*
 * Holds one applicator pallet record with its batches, user fields and import flags. Clone gives a
 * copy whose lists can change without touching the original. ToMengePositionItem turns the record
 * into a stock quantity position.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using belnetor.Shared.Data;
using belnetor.Shared.FromSage;

namespace belnetor.RENROZO.Paletten.Data
{
    /// <summary>
    /// A pallet record of the label applicator (abaPalEtiApplikatorPaletten) with its batches and
    /// the import's flags.
    /// </summary>
    public class PalEtiApplikatorPalettenItem : IUserDefinedFieldsItem
    {
        /// <summary>
        /// Mandant and ID identify the row: UpdateImport writes by them, and batches are loaded by
        /// them.
        /// </summary>
        public short Mandant { get; set; }
        public int ID { get; set; }
        public long Versandeinheit { get; set; }
        public short? Belegjahr { get; set; }
        public string MaschinenNr { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public int PlatzID { get; set; }
        public DateTime? Herstellungsdatum { get; set; }
        public int? ProdAuftragNr { get; set; }
        public bool IstAnbruchPalette { get; set; }
        public string Ladungstraeger { get; set; }
        public decimal Menge { get; set; }
        public bool IgnoreDruck { get; set; }
        /// <summary>
        /// These flags decide whether GetUnprocessed picks the record up again.
        /// </summary>
        public bool IstImportiert { get; set; }
        public bool IstGeaendert { get; set; }
        public bool IstAenderungImportiert { get; set; }
        public bool IstFehler { get; set; }
        public string Meldungen { get; set; }
        public List<PalEtiApplikatorChargeItem> Chargen { get; set; } = new List<PalEtiApplikatorChargeItem>();
        public UserDefinedFields UserDefinedFields { get; set; } = new UserDefinedFields();
        public string UserDefinedFieldsClassName => "abaPalEtiApplikatorPaletten";

        public PalEtiApplikatorPalettenItem Clone()
        {
            // MemberwiseClone copies fields shallowly, so both lists are replaced next.
            var ret = (PalEtiApplikatorPalettenItem)MemberwiseClone();
            // This is a new list holding the same batch objects: adding or removing batches leaves
            // the original alone, but editing a batch affects both.
            ret.Chargen = Chargen.ToList();
            var udf = new UserDefinedFields();
            // Each user field is copied into a new object, so editing a field value in the clone
            // leaves the original unchanged.
            udf.AddRange(UserDefinedFields.Select(f => new UserDefinedField { Name = f.Name, Value = f.Value }));
            ret.UserDefinedFields = udf;
            return ret;
        }

        /// <summary>
        /// The record's quantity (stock unit) with its first batch on its bin.
        /// </summary>
        public MengePosition ToMengePositionItem(PalMengenCalculator calculator)
        {
            // Menge stays in the record's unit, while MengeBasis is converted by the calculator to
            // the stock unit; only the first batch is carried, and it is null when there is none.
            return new MengePosition
            {
                Artikelnummer = Artikelnummer,
                AuspraegungID = AuspraegungID,
                Menge = Menge,
                MengeBasis = calculator.GetMenge(Menge, ArtikelMengenart.Lager, false),
                Charge = Chargen.FirstOrDefault()?.Charge,
                PlatzID = PlatzID
            };
        }
    }
}
