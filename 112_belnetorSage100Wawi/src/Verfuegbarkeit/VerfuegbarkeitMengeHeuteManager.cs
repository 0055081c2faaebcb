/*
 * Reads every VVA line with a positive base quantity and the summed bin stock per article variant.
 * It then deletes the company's availability rows and inserts one row per line, with all rows of a
 * run stamped with the same time. Each row's Liefertermin column holds the document date.
 */
using System;
using System.Linq;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit
{
    /// <summary>
    /// Computes how much of each sales order line (VVA) the stock covers today: the stock of the
    /// article variant goes to the lines in the order of their document date and document; the
    /// result replaces the company's rows of abaVerfuegbarkeit.
    /// </summary>
    public class VerfuegbarkeitMengeHeuteManager : PrepareExecuteProcessBase
    {
        public VerfuegbarkeitMengeHeuteManager(Mandant man) : base(man)
        {
        }

        public override void Prepare()
        {
        }

        public override void Execute()
        {
            // The sort decides who gets stock first: earlier document date, then document id, then
            // position. Lines with base quantity 0 or less are left out.
            var lines = Mandant.MainDevice.Query<VerfuegbarkeitItem>(
                "select p.BelPosID, p.Artikelnummer, p.AuspraegungID, p.MengeBasis, b.Belegdatum as Liefertermin from KHKVKBelegePositionen p " +
                "inner join KHKVKBelege b on b.Mandant = p.Mandant and b.BelID = p.BelID " +
                "where p.Mandant = @Mandant and b.Belegkennzeichen = 'VVA' and p.MengeBasis > 0 order by b.Belegdatum, p.BelID, p.Position", new { Mandant = Mandant.Id }).ToList();
            // Stock is keyed "article/variant", the same key built for each line below. The reused
            // item's MengeBasis carries the summed stock.
            var bestand = Mandant.MainDevice.Query<VerfuegbarkeitItem>(
                "select Artikelnummer, AuspraegungID, sum(Bestand) as MengeBasis from KHKLagerplatzbestaende where Mandant = @Mandant group by Artikelnummer, AuspraegungID", new { Mandant = Mandant.Id })
                .ToDictionary(b => b.Artikelnummer + "/" + b.AuspraegungID, b => b.MengeBasis);

            Mandant.MainDevice.Execute("delete from abaVerfuegbarkeit where Mandant = @Mandant", new { Mandant = Mandant.Id });
            // One timestamp for the whole run, so every row of a run has the same Berechnet value.
            var now = DateTime.Now;
            foreach (var line in lines)
            {
                var key = line.Artikelnummer + "/" + line.AuspraegungID;
                decimal rest;
                // A variant without stock rows leaves rest at 0, so its lines get 0 today.
                bestand.TryGetValue(key, out rest);
                line.MengeHeute = Math.Max(0, Math.Min(rest, line.MengeBasis));
                // The remainder is written back, so later lines of the variant see only what is
                // left. Negative stock stays negative and gives them 0 as well.
                bestand[key] = rest - line.MengeHeute;
                Mandant.MainDevice.Execute("insert into abaVerfuegbarkeit (Mandant, BelPosID, Artikelnummer, AuspraegungID, MengeBasis, MengeHeute, Liefertermin, Berechnet) values (@Mandant, @BelPosID, @Artikelnummer, @AuspraegungID, @MengeBasis, @MengeHeute, @Liefertermin, @now)",
                    new { Mandant = Mandant.Id, line.BelPosID, line.Artikelnummer, line.AuspraegungID, line.MengeBasis, line.MengeHeute, line.Liefertermin, now });
            }
        }
    }
}
