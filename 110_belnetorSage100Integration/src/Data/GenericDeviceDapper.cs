using System.Data;
using Dapper;
using Sagede.OfficeLine.Data;

namespace belnetor.Sage100.Integration.Data
{
    /// <summary>
    /// Dapper queries on a host device's connection, inside its open transaction if there is one.
    /// </summary>
    public static partial class GenericDeviceDapper
    {
        /// <summary>True when the query returns a row.</summary>
        public static bool Exists(GenericDevice device, string sql, object param = null)
        {
            using (IDataReader reader = device.GenericConnection.Connection.ExecuteReader(sql, param, device.GenericConnection.Transaction))
                return reader.Read();
        }

        /// <summary>The query's rows, read into memory so the device's connection is free for other commands meanwhile.</summary>
        public static IDataReader ExecuteReader(this GenericDevice device, string sql, object param = null)
        {
            var table = new DataTable();
            using (IDataReader reader = device.GenericConnection.Connection.ExecuteReader(sql, param, device.GenericConnection.Transaction))
                table.Load(reader);
            return table.CreateDataReader();
        }
    }
}
