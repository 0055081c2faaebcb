/*
 * Declares the central sync service contract, serialized with XmlSerializer. It covers a version
 * query, building per-machine SQL Compact or SQLite databases that return a zip name or an empty
 * string, and listing aliases. It also runs SQL, stored procedures or queries against the database
 * named by an alias. The byte[] results hold compressed XML of a DataSet or DataTable, and
 * UploadSql takes a compressed SQL script.
 */
using System.Collections.Generic;
using System.ServiceModel;
using System.Data.SqlClient;

namespace belnetor.MDE.BelegeServices
{
    [ServiceContract]
    [XmlSerializerFormat]
    public interface IZentraleService
    {
        [OperationContract]
        string GetServerVersion();

        [OperationContract]
        string GenerateSqlCeDB(string machineID, string alias);
        [OperationContract]
        string CreateSqlCeDB(string machineID, string alias, bool isOnline);

        [OperationContract]
        string CreateSQLiteDB(string machineID, string alias, bool isOnline);

        [OperationContract]
        List<string> GetAliasList();

        [OperationContract]
        int ExecuteSql(string alias, string sql);

        [OperationContract]
        byte[] ExecuteSp(string alias, string storageProcedure, params SqlParameter[] parameters);

        [OperationContract]
        byte[] GetDataTable(string alias, string query, string table);

        [OperationContract]
        byte[] GetDataSet(string alias, string query, string table);

        [OperationContract]
        int UploadSql(string alias, string fileName, long length, byte[] fileByteStream);

    }
}
