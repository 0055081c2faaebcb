/*
 * Reads scanned quantities from abaTmpMDEGescanntePositionen with Dapper, matched to one target
 * document by Mandant and its machine and document IDs.
 */
using System.Collections.Generic;
using System.Data;
using Dapper;

namespace belnetor.Shared.Data.ERP
{
    public static class GescanntePositionenData
    {
        /// <summary>
        /// The quantities all devices scanned so far for the target document machineId/mdeBelId.
        /// </summary>
        public static IEnumerable<MdeGescanntePosition> GetItems4SollBeleg(IDbConnection db, short manId, string machineId, long mdeBelId)
        {
            // Sorted by target position first, so the scans for one target position come together,
            // then by each scanning device's own document and position.
            return db.Query<MdeGescanntePosition>("SELECT Mandant, MachineID, MdeBelID, MdeBelPosID, Artikelnummer, MengeBasis, LagerPlatzId,"
                + " SollBelegMachineId, SollBelegMdeBelId, SollBelegMdeBelPosId FROM abaTmpMDEGescanntePositionen"
                + " WHERE Mandant = @manId AND SollBelegMachineId = @machineId AND SollBelegMdeBelId = @mdeBelId"
                + " ORDER BY SollBelegMdeBelPosId, MachineID, MdeBelID, MdeBelPosID", new { manId, machineId, mdeBelId });
        }
    }
}
