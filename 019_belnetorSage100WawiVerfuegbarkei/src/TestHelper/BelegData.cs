/*
 * Builds the article query that supplies test positions: sales articles of the current client,
 * filtered further by what the given mode needs. Purchase modes require order articles with a
 * variant that names a main or last supplier. Production modes require manufacturing articles that
 * have a PPS resource header. Other modes get no extra filter. The query runs through the client's
 * main device.
 */
using belnetor.Sage100.Integration.Data;
using belnetor.Sage100.Wawi.Verfuegbarkeit.Entities;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Sagede.OfficeLine.Wawi.Tools;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Tests.TestHelper
{
    internal static class BelegData
    {
        internal static System.Collections.Generic.IEnumerable<string> GetVerkaufsartikelList(Mandant man, Enums.BedarfsdeckerModus bedarfsdeckerModus)
        {
            // Every condition below is appended to this text, so the base query must end inside
            // its WHERE clause.
            const string sql = "SELECT TOP (100) Artikelnummer FROM KHKArtikel WHERE Mandant = @Mandant AND IstVerkaufsartikel = -1";
            string sqlCondition = "";
            switch (bedarfsdeckerModus)
            {
                case Enums.BedarfsdeckerModus.Bestellung:
                case Enums.BedarfsdeckerModus.DispoStapelEinkauf:
                    sqlCondition += " AND IstBestellartikel = -1";
                    sqlCondition += " AND EXISTS( SELECT 1 FROM KHKArtikelVarianten v WHERE v.Mandant = KHKArtikel.Mandant AND v.Artikelnummer = KHKArtikel.Artikelnummer AND ((ISNULL(v.Hauptlieferant, '') <> '') OR (ISNULL(v.LetzterLieferant, '') <> '')))";
                    break;
                case Enums.BedarfsdeckerModus.Fertigungsauftrag:
                case Enums.BedarfsdeckerModus.DispoStapelProduktion:
                    sqlCondition += " AND IstFertigungsartikel = -1";
                    sqlCondition += " AND EXISTS( SELECT 1 FROM KHKPpsRessourcenkopf r WHERE r.Mandant = KHKArtikel.Mandant AND r.Artikelnummer = KHKArtikel.Artikelnummer )";
                    break;
            }
            
            // The ORDER BY must stay last in the appended text. Together with TOP (100) it decides
            // which articles return, and the first rows fill the first positions.
            sqlCondition += " ORDER BY Aktiv ASC, IstFavorit ASC";

            // The anonymous object's property name binds the client id to @Mandant.
            var par = new { Mandant  = man.Id};
            return GenericDeviceDapper.QueryString(man.MainDevice, sql + sqlCondition, par, true);
        }
    }
}
