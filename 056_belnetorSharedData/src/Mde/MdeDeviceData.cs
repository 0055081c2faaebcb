using System.Collections.Generic;
using System.Data;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class MdeDeviceData
    {
        /// <summary>
        /// All rows of abaMDEGeraete of the connection's database, newest login first.
        /// </summary>
        public static IEnumerable<T> GetDevices<T>(IDbConnection db) where T : MdeDevice
        {
            return db.Query<T>("SELECT MachineID, AppName, AppVersion, Bearbeiter, Abonnement, DatumLetzteAnmeldung, IpAddress"
                + " FROM abaMDEGeraete ORDER BY DatumLetzteAnmeldung DESC");
        }
    }
}
