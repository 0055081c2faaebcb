/*
 * Writes the row that ties a production feedback to a pallet position, inside the current
 * transaction of the company's main connection.
 */
using Dapper;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Pps.RueckmeldungEngine;

namespace belnetor.RENROZO.Paletten
{
    public static class PalettenDataPps
    {
        /// <summary>
        /// Links a saved feedback to the pallet position it reports (abaPalettenPpsRm).
        /// </summary>
        public static void Insert(Mandant man, Rueckmeldung rm)
        {
            // Reads the reference stored by PalettenManager.AddPalPosReference2PpsRm under the
            // same key.
            var palPos = (PalPosReference)rm.DcmProperties.ObjectValues[PalettenManager.DcmKeyPalPosReference];
            // Stores the first bin of the feedback, or 0 when it has none.
            var platz = rm.Lagerplaetze != null && rm.Lagerplaetze.Count > 0 ? rm.Lagerplaetze[0].PlatzHandle : 0;
            var con = man.MainDevice.GenericConnection;
            con.Connection.Execute("insert into abaPalettenPpsRm (Mandant, PalID, PalPosID, RueckmeldungID, FaBelID, PlatzID, Menge) values (@Mandant, @PalID, @PalPosID, @RueckmeldungID, @FaBelID, @PlatzID, @Menge)",
                new { Mandant = man.Id, palPos.PalID, palPos.PalPosID, RueckmeldungID = rm.Handle, FaBelID = rm.BelegHandle, PlatzID = platz, rm.Menge }, con.Transaction);
        }
    }
}
