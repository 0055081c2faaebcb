using System.Data;
using Dapper;

namespace belnetor.RENROZO
{
    public static class ProduktionFunctions
    {
        /// <summary>
        /// The company's production variant (abaProduktionKonfiguration); "" when none is set.
        /// </summary>
        public static string GetVarianteProduktion(IDbConnection conn, IDbTransaction trans, short manId)
        {
            return conn.QueryFirstOrDefault<string>("select VarianteProduktion from abaProduktionKonfiguration where Mandant = @manId", new { manId }, trans) ?? "";
        }
    }
}
