/*
 * Extension methods that send Dapper calls through the connection and transaction of a
 * MainDevice's GenericConnection, so each query joins whatever transaction that connection
 * currently holds.
 */
using System.Collections.Generic;
using System.Data;
using Dapper;
using Sagede.OfficeLine.Data;

namespace belnetor.Sage100.Integration.Data
{
    /// <summary>
    /// Dapper on the company's connection, inside its open transaction if there is one.
    /// </summary>
    public static class MainDeviceExtensions
    {
        /// <summary>
        /// RealConnection and RealTransaction are the two accessors that Query, QueryFirstOrDefault
        /// and Execute go through.
        /// </summary>
        public static IDbConnection RealConnection(this MainDevice device)
        {
            return device.GenericConnection.Connection;
        }

        /// <summary>
        /// This may be null when the connection has no transaction open; Dapper then runs the
        /// command without one.
        /// </summary>
        public static IDbTransaction RealTransaction(this MainDevice device)
        {
            return device.GenericConnection.Transaction;
        }

        public static IEnumerable<T> Query<T>(this MainDevice device, string sql, object param = null)
        {
            return device.RealConnection().Query<T>(sql, param, device.RealTransaction());
        }

        /// <summary>
        /// Returns default(T) when the query yields no row.
        /// </summary>
        public static T QueryFirstOrDefault<T>(this MainDevice device, string sql, object param = null)
        {
            return device.RealConnection().QueryFirstOrDefault<T>(sql, param, device.RealTransaction());
        }

        /// <summary>
        /// Returns the row count that Dapper reports for the statement.
        /// </summary>
        public static int Execute(this MainDevice device, string sql, object param = null)
        {
            return device.RealConnection().Execute(sql, param, device.RealTransaction());
        }
    }
}
