using System.Data;
using Dapper;

namespace belnetor.Sage100.Integration.Data
{
    /// <summary>
    /// Company options read straight from the host's option table.
    /// </summary>
    public static class MandantPropertyManager
    {
        /// <summary>
        /// The option as a number; 0 when it is not set.
        /// </summary>
        public static int GetIntValue(IDbConnection conn, IDbTransaction trans, short manId, int propertyId)
        {
            const string sql = "select Wert from HostProperties where Mandant = @manId and PropertyId = @propertyId";
            int value;
            return int.TryParse(conn.QueryFirstOrDefault<string>(sql, new { manId, propertyId }, trans), out value) ? value : 0;
        }
    }
}
