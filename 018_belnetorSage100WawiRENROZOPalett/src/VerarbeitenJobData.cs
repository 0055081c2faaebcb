/*
 * SQL helpers for the scan-processing job. One query lists the palettes ready for processing, and
 * two updates mark a palette as processed or as failed, each addressed by mandant, Versandeinheit
 * and BelegJahr.
 */
using System.Collections.Generic;
using System.Linq;

using belnetor.RENROZO.Paletten;
using belnetor.Sage100.Integration.Data;

using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs
{
    public static class VerarbeitenJobData
    {
        /// <summary>
        /// A palette qualifies when it is not deleted, has both GedrucktDatum and GescanntDatum
        /// after the zero date, and has neither the processed flag nor the error flag set; reads
        /// use readuncommitted.
        /// </summary>
        public static List<PaletteKey> GetPaletten2Verarbeiten(Mandant man)
        {
            string sql = "select Versandeinheit, BelegJahr from abaPaletten with (readuncommitted) ";
            sql += " where Mandant = @Mandant and not (GedrucktDatum is null) and IstGeloescht = 0 ";
            sql += " and IstScanVerarbeitet = 0 and GedrucktDatum > cast(0 as datetime) and GescanntDatum > cast(0 as datetime) and IstGeloescht = 0";
            sql += " and IstScanVerarbeitet = 0 and IstScanVerarbeitetFehler = 0"; // Darf beim 2. Mal nicht wieder verarbeitet werden.

            return man.MainDevice.Query<PaletteKey>(sql, new { Mandant = man.Id }).ToList();
        }

        /// <summary>
        /// Setting IstScanVerarbeitet to -1 drops the palette from the query above.
        /// IstVerarbeitet2Fertigmeldung is set true only when the mandant-wide property is 0.
        /// </summary>
        public static void UpdateOK(Mandant man, PaletteKey pal)
        {
            var IstVerarbeitet2Fertigmeldung = man.PropertyManager.PropertiesAllUsers.GetInt16(250203931) == 0;
            var sql = $"update abaPaletten ";
            sql += "set IstScanVerarbeitet = -1, IstVerarbeitet2Fertigmeldung = @IstVerarbeitet2Fertigmeldung ";
            sql += "where Mandant = @Mandant and Versandeinheit = @Versandeinheit and BelegJahr = @Belegjahr";
            man.MainDevice.Execute(sql, new { 
                IstVerarbeitet2Fertigmeldung = IstVerarbeitet2Fertigmeldung,
                Mandant = man.Id, 
                Versandeinheit = pal.Versandeinheit, 
                Belegjahr = pal.Belegjahr 
            });
        }


        /// <summary>
        /// The error flag likewise keeps the palette out of later runs; the exception text goes to
        /// ScanVerarbeitetMeldung.
        /// </summary>
        public static void UpdateFailed(Mandant man, PaletteKey pal, string message)
        {
            var sql = $"update abaPaletten ";
            sql += "set IstScanVerarbeitetFehler = -1, ScanVerarbeitetMeldung = @ScanVerarbeitetMeldung ";
            sql += "where Mandant = @Mandant and Versandeinheit = @Versandeinheit and BelegJahr = @Belegjahr";
            man.MainDevice.Execute(sql, new { 
                ScanVerarbeitetMeldung = message,
                Mandant = man.Id, 
                Versandeinheit = pal.Versandeinheit, 
                Belegjahr = pal.Belegjahr
            });
        }
    }
}
