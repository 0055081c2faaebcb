/*
 * Runs the query on the device's connection inside its current transaction and maps each row's
 * first column to a string; with buffered false, Dapper yields rows as they are enumerated.
 */
using System.Collections.Generic;
using Dapper;
using Sagede.OfficeLine.Data;

namespace belnetor.Sage100.Integration.Data
{
    public static partial class GenericDeviceDapper
    {
        /// <summary>The first column of the query's rows as text.</summary>
        public static IEnumerable<string> QueryString(GenericDevice device, string sql, object param, bool buffered)
        {
            return device.GenericConnection.Connection.Query<string>(sql, param, device.GenericConnection.Transaction, buffered);
        }
    }
}
