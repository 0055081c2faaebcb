/*
 * Implements the central service contract as a thin layer over DataHelper. Every operation creates
 * a fresh DataHelper, so its connection-string cache lasts only for that one call.
 * Database-building operations return the name of the zip placed in OUT, or an empty string on
 * failure. Query operations serialize the DataSet or DataTable to XML with schema and compress it
 * with Compressor before returning the bytes.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Data.SqlClient;
using belnetor.MDE.BelegeTools;
using Ionic.Zip;

namespace belnetor.MDE.BelegeServices
{
    public class ZentraleService : IZentraleService
    {
        public string GetServerVersion()
        {
            var version = Assembly.GetExecutingAssembly().GetName();
            string AssemblyVersion = "Version " +
                        version.Version.Major + "." +
                        version.Version.Minor + "." +
                        version.Version.Build + "." +
                        version.Version.Revision;

            return AssemblyVersion;
        }
        /// <summary>
        /// Differs from CreateSqlCeDB only in always passing isOnline = true.
        /// </summary>
        public string GenerateSqlCeDB(string machineID, string alias)
        {
            DataHelper dh = new DataHelper();
            string result = dh.GenerateSqlCeDB(machineID, alias, true);

            return result;
        }
        public string CreateSqlCeDB(string machineID, string alias, bool isOnline)
        {
            DataHelper dh = new DataHelper();
            string result = dh.GenerateSqlCeDB(machineID, alias, isOnline);

            return result;
        }
        public string CreateSQLiteDB(string machineID, string alias, bool isOnline)
        {
            DataHelper dh = new DataHelper();
            string result = dh.GenerateSQLiteDB(machineID, alias, isOnline);

            return result;
        }
        public List<string> GetAliasList()
        {
            DataHelper dh = new DataHelper();
            List<string> aliasen = dh.GetAliasList();

            return aliasen;
        }
        public int ExecuteSql(string alias, string sql)
        {
            DataHelper dh = new DataHelper();
            int result = dh.ExecuteSql(alias, sql);

            return result;
        }
        /// <summary>
        /// If the procedure fails, DataHelper returns null and Serialize passes null on to
        /// Compressor.Compress. A procedure with several SELECTs arrives as several tables in the
        /// DataSet.
        /// </summary>
        public byte[] ExecuteSp(string alias, string storageProcedure, params SqlParameter[] parameters)
        {
            DataHelper dh = new DataHelper();
            var ds = dh.ExecuteSp(alias, storageProcedure, parameters);

            byte[] cmdByteStream = dh.Serialize(ds);
            byte[] compressedCmdByteStream = Compressor.Compress(cmdByteStream);

            return compressedCmdByteStream;
        }
        public byte[] GetDataTable(string alias, string query, string table)
        {
            DataHelper dh = new DataHelper();
            var dt = dh.GetDataTable(alias, query, table);

            byte[] cmdByteStream = dh.Serialize(dt);
            byte[] compressedCmdByteStream = Compressor.Compress(cmdByteStream);

            return compressedCmdByteStream;
        }
        public byte[] GetDataSet(string alias, string query, string table)
        {
            DataHelper dh = new DataHelper();
            var ds = dh.GetDataSet(alias, query, table);

            byte[] cmdByteStream = dh.Serialize(ds);
            byte[] compressedCmdByteStream = Compressor.Compress(cmdByteStream);

            return compressedCmdByteStream;
        }
        /// <summary>
        /// Returns the row count of the script's last batch, or -1 on any failure.
        /// </summary>
        public int UploadSql(string alias, string fileName, long length, byte[] fileByteStream)
        {
            DataHelper dh = new DataHelper();
            int result = dh.UploadSql(alias, fileName, length, fileByteStream);

            return result;
        }
    }
}
