[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
public interface IZentraleService
{
    string GetServerVersion();

    string CreateSqlCeDB(string machineID, string alias, bool isOnline);

    string CreateSQLiteDB(string machineID, string alias, bool isOnline);

    string[] GetAliasList();

    int ExecuteSql(string alias, string sql);

    byte[] ExecuteSp(string alias, string storageProcedure, System.Data.SqlClient.SqlParameter[] parameters);

    byte[] GetDataTable(string alias, string query, string table);

    byte[] GetDataSet(string alias, string query, string table);

    int UploadSql(string alias, string fileName, long length, byte[] fileByteStream);
}
