/*
 * Decides whether palettes from a workplace go through finish scanning, using a mandant setting
 * and, when that setting defers to each workplace, the workplace's USER_PalettenScannen value.
 */
using belnetor.RENROZO.Paletten;
using belnetor.Sage100.Integration.Data;

using Sagede.Core.Tools;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs
{
    public static class ArbeitsplatzData
    {
        public const string USERPROP_AP_PAL_SCANNEN = "USER_PalettenScannen";
        public const string TABLE_AP_PPS = "KHKPpsArbeitsplaetze";
        public const string TABLE_AP_PPS_KEINE = "abaPalettenArbeitsplaetze";
        public static bool ArbeitsplatzFertigscannen(Mandant man, string arbeitsplatz)
        {
            var setting = (PalEtikettSofortScannenBuchen)ConversionHelper.ToInt32(man.PropertyManager.GetValue(250203929));
            // For NurManAP the workplace row decides, read from one of two tables depending on the
            // mandant's production variant; a missing row yields 0, which is cast to the setting.
            if (setting == PalEtikettSofortScannenBuchen.NurManAP)
            {
                var varianteProduktion = belnetor.RENROZO.ProduktionFunctions.GetVarianteProduktion(man.MainDevice.RealConnection(), man.MainDevice.RealTransaction(), man.Id);
                string sql = varianteProduktion == "Bauknecht PPS" ? $"select {USERPROP_AP_PAL_SCANNEN} from {TABLE_AP_PPS} with (readuncommitted) " : $"select {USERPROP_AP_PAL_SCANNEN} from {TABLE_AP_PPS_KEINE} with (readuncommitted) ";
                sql += " where Mandant = @Mandant and Arbeitsplatznummer = @Arbeitsplatznummer";
                setting = (PalEtikettSofortScannenBuchen)man.MainDevice.QueryFirstOrDefault<int>(sql, new { Mandant = man.Id, Arbeitsplatznummer = arbeitsplatz });
            }
            // Only BeimScan and BeimDruck return true.
            return setting == PalEtikettSofortScannenBuchen.BeimScan || setting == PalEtikettSofortScannenBuchen.BeimDruck;
        }
    }
}
