/*
 * Builds a SQL Server Compact .sdf file from a SQL Server database. GenerateSqlCeDB creates the
 * empty file and opens one connection to each side. It then runs the table, primary-key and index
 * scripts that server stored procedures return, and copies rows as INSERT statements that the
 * server produces. Last, it closes both connections and compacts the file. The two connection
 * fields are shared state, so the private helpers only work between the Open and Close calls. Most
 * failures are logged and swallowed inside each step, so the returned row count, 0 after a
 * rollback, is the caller's main sign of success.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlServerCe;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.IO;
using belnetor.MDE.SqlCeTools;
namespace belnetor.MDE.SqlCeTools
{
    public class DbManager
    {
        /// <summary>
        /// Server-side connection, created lazily by OpenConnection and used by every SqlCommand
        /// here; CloseConnection sets it back to null so the next open builds a new one.
        /// </summary>
        private SqlConnection _connection = null;
        /// <summary>
        /// Compact-side connection; the copy transaction and every SqlCeCommand run on it, so it
        /// must be open before CreateDbStructur or CopyData.
        /// </summary>
        private SqlCeConnection _connectionCE = null;
        List<String> _inserts = new List<String>();
        public DbManager()
        {
        }
        #region - Metode Publice -

        /// <summary>
        /// Returns the affected-row total reported for the copied INSERT statements, or 0 when the
        /// copy rolled back. machineID becomes the file name, with .sdf appended if missing.
        /// </summary>
        public long GenerateSqlCeDB(string path, string machineID, string aliasConnectionString, Boolean isOnline)
        {
            string ceConnectionString = getSqlSeverCeConnectionString(path, machineID);

            DateTime start = DateTime.Now;

            // If the file cannot be created, for example because it already exists, the error is
            // only logged and the steps below still run against the file the connection string
            // names.
            try
            {
                SqlCeEngine en = new SqlCeEngine(ceConnectionString);
                en.CreateDatabase();
                en.Dispose();
            }
            catch (Exception ex)
            {
                Log.Save("GenerateSqlCeDB\r\n" + ex.Message);
            }


            // Both connections must be open before CreateDbStructur, which reads scripts from the
            // server and runs them on the file.
            OpenConnectionCE(ceConnectionString);

            OpenConnection(aliasConnectionString);

            int tables = 0;
            // Tables are created before CopyData so its INSERT statements have target tables.
            tables = CreateDbStructur();

            long rows = 0;
            rows = CopyData(path, machineID, isOnline);

            CloseConnectionCE();

            CloseConnection();

            // Runs after both connections are closed; the same connection string is given to the
            // engine and to Compact.
            CompactSDF(ceConnectionString);

            DateTime end = DateTime.Now;
            TimeSpan duration = end - start;

            Log.Save("GenerateSqlCeDB - tables.Count-" + tables.ToString() + ", rows.Count-" + rows.ToString("N0") + ", duration-" + duration.ToString());

            return rows;
        }

        public void OpenConnection(String connectionString)
        {
            try
            {
                // The connection string is only taken when the instance is first created; a later
                // call with a different string reuses the existing connection.
                if (_connection == null)
                {
                    _connection = new SqlConnection();
                    _connection.ConnectionString = connectionString;
                }
                if (_connection.State != ConnectionState.Open)
                {
                    _connection.Open();
                }
            }
            catch (Exception ex)
            {
                // Failures are logged, not thrown, so a failed open shows up later as an error
                // from the first command on this connection.
                Log.Save("OpenConnection\r\n" + ex.Message);
            }
        }

        public void CloseConnection()
        {
            if (_connection != null)
            {
                // Disposal and reset to null happen only for an open connection; a closed or
                // broken one keeps its instance, and OpenConnection will reuse it.
                if (_connection.State == ConnectionState.Open)
                {
                    _connection.Close();
                    _connection.Dispose();
                    _connection = null;
                }
            }
        }

        /// <summary>
        /// Same lazy pattern as OpenConnection for the Compact file: the string is applied only
        /// when the field is null, and errors are logged instead of thrown.
        /// </summary>
        public void OpenConnectionCE(String connectionString)
        {
            try
            {
                if (_connectionCE == null)
                {
                    _connectionCE = new SqlCeConnection();
                    _connectionCE.ConnectionString = connectionString;
                }
                if (_connectionCE.State != ConnectionState.Open)
                {
                    _connectionCE.Open();
                }
            }
            catch (Exception ex)
            {
                Log.Save("OpenConnectionCE\r\n" + ex.Message);
            }
        }

        public void CloseConnectionCE()
        {
            if (_connectionCE != null)
            {
                if (_connectionCE.State == ConnectionState.Open)
                {
                    _connectionCE.Close();
                    _connectionCE.Dispose();
                    _connectionCE = null;
                }
            }
        }

        /// <summary>
        /// Errors are logged and do not reach GenerateSqlCeDB, whose row count is already computed
        /// by the time this runs.
        /// </summary>
        public void CompactSDF(string connectionString)
        {
            try
            {
                SqlCeEngine en = new SqlCeEngine(connectionString);
                en.Compact(connectionString);
            }
            catch (Exception ex)
            {
                Log.Save("CompactSDF \r\n" + ex.Message);
            }
        }
        #endregion - Metode Publice -

        #region - DataManipulation -
        /// <summary>
        /// Copies every 'mde' row of abaSysSyncTables in id order inside one Compact transaction.
        /// One failing statement rolls back all tables. The failure is then logged with the current
        /// table and filter, and 0 is returned.
        /// </summary>
        private long CopyData(string path, string fileName, bool isOnline)
        {            
            string ceConnectionString = getSqlSeverCeConnectionString(path, fileName);

            string sqlSyncTable = string.Empty;
            // Online runs read filterclause, while offline runs read filterclauseOffline under the
            // same alias, so the loop handles both alike. The LEFT JOIN on sys.tables leaves
            // object_id null when no server table matches the article name.
            if(isOnline)
                sqlSyncTable = "SELECT [article], [join_filterclause], [filterclause], [is_optional_article], sys.tables.object_id FROM [abaSysSyncTables] LEFT JOIN sys.tables ON (abaSysSyncTables.article = sys.tables.name) WHERE app = 'mde' order by abaSysSyncTables.id";
            else
                sqlSyncTable = "SELECT [article], [join_filterclause], [filterclauseOffline] as filterclause, [is_optional_article], sys.tables.object_id FROM [abaSysSyncTables] LEFT JOIN sys.tables ON (abaSysSyncTables.article = sys.tables.name) WHERE app = 'mde' order by abaSysSyncTables.id";


            // The transaction starts before the list is read; if GetDataTable returned null,
            // dt.Rows throws inside the try and the catch rolls back an empty transaction.
            SqlCeTransaction t = _connectionCE.BeginTransaction();
            DataTable dt = GetDataTable(sqlSyncTable, "abaSysSyncTables");

            long rows = 0;

            string tableName = "";
            string whereClause = "";
            string commandCE = "";
            int isOptional = 0;
            int objectID = 0;

            try
            {
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    tableName = (dt.Rows[i].IsNull("article")) ? "" : (String)dt.Rows[i]["article"];
                    commandCE = (dt.Rows[i].IsNull("join_filterclause")) ? "" : (String)dt.Rows[i]["join_filterclause"];
                    whereClause = (dt.Rows[i].IsNull("filterclause")) ? "" : (String)dt.Rows[i]["filterclause"];
                    isOptional = (dt.Rows[i].IsNull("is_optional_article")) ? 0 : (int)dt.Rows[i]["is_optional_article"];
                    // Null flags and a null object_id both become 0, so a missing server table
                    // reads as objectID 0.
                    objectID = (dt.Rows[i].IsNull("object_id")) ? 0 : (int)dt.Rows[i]["object_id"];

                    //Daca tabelul nu exista in matrice
                    if (objectID == 0 && isOptional == 1)
                    {
                        continue;
                    }

                    // The join clause is prepended only when a filter exists. For example, join
                    // 'INNER JOIN b ON ...' with filter 'WHERE b.x = 1' gives 'INNER JOIN b ON ...
                    // WHERE b.x = 1'. With an empty filter, an empty clause is passed and the join
                    // text is dropped.
                    if (!String.IsNullOrEmpty(whereClause))
                        whereClause = commandCE + " " + whereClause;

                    // Column 0 of each result row is taken as one statement to run on the file;
                    // the reader keeps the server connection busy until the using block ends.
                    using (SqlDataReader reader = ExecuteReader("exec abaGetInserts @tableName, @whereClause",
                        new SqlParameter("@tableName", tableName), new SqlParameter("@whereClause", whereClause)))
                    {
                        List<String> list = new List<string>();
                        while(reader.Read())
                        {
                            // A batch flushes when the 1001st statement arrives: the list holds
                            // 1000, the next row is added, and then all 1001 run. For 2500 rows
                            // this gives batches of 1001, 1001 and 498.
                            if (list.Count < 1000)
                            {
                                list.Add(reader[0].ToString());
                            }
                            else 
                            {
                                list.Add(reader[0].ToString());
                                // Adds the affected-row counts reported by the Compact engine, not
                                // the number of statements.
                                rows += ExecuteNonQueryCE(list, t);
                                list.Clear();
                            }
                        }
                        if (list.Count > 0)
                        {
                            rows += ExecuteNonQueryCE(list, t);
                        }
                        if (!reader.IsClosed)
                            reader.Close();
                    }
                }
                // Commits only after every article has succeeded, so the file holds either all
                // copied rows or none.
                t.Commit();
            }
            catch (Exception ex)
            {
                Log.Save("CopyData\r\n" + ex.Message + "\r\ntable -> '" + tableName + "'\r\nfilterclause -> '" + whereClause
                + "'\r\nTransaction.Rollback()");
                // Resetting to 0 makes the return value match the rolled-back content.
                rows = 0;
                t.Rollback();
            }
            finally
            {

            }
            return rows;
        }

        /// <summary>
        /// Appends the statement as one line to a fixed file on the C: drive, creating the file on
        /// first use.
        /// </summary>
        public void DmlSave(String sql)
        {
            string file = @"C:\insert.sql";

            if (!File.Exists(file))
            {
                using (StreamWriter sw = File.CreateText(file))
                {
                    sw.WriteLine(sql);
                    sw.Close();
                }
            }
            else 
            {
                using (StreamWriter sw = File.AppendText(file))
                {
                    sw.WriteLine(sql);
                    sw.Close();
                }
            }
        }

        #region ExecuteReader
        /// <summary>
        /// The caller owns the returned reader and must dispose it; while it is open, _connection
        /// cannot run another command unless its connection string enables multiple active result
        /// sets.
        /// </summary>
        private SqlDataReader ExecuteReader(string sql, params SqlParameter[] parameters)
        {
            SqlCommand cmd = new SqlCommand(sql, _connection);
            if (parameters != null)
                cmd.Parameters.AddRange(parameters);
            return cmd.ExecuteReader();
        }
        #endregion ExecuteReader

        /// <summary>
        /// Runs one statement outside any transaction; CreateDbStructur uses it for the table, key
        /// and index scripts. On failure it logs the statement and throws a new exception that
        /// carries only the message.
        /// </summary>
        private int ExecuteNonQueryCE(String sql)
        {
            int rows = 0;

            SqlCeCommand cmd = new SqlCeCommand();
            cmd.Connection = _connectionCE;
            cmd.CommandText = sql;
            try
            {
                rows = cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                Log.Save("ExecuteNonQueryCE\r\n" + sql + "\r\n" + ex.Message);
                throw new Exception(ex.Message);
            }
            finally
            {
                cmd.Dispose();
                cmd = null;
            }
            GC.Collect();
            return rows;
        }

        /// <summary>
        /// Runs each non-empty statement of the batch in order on one reused command enlisted in t
        /// and returns the summed affected rows. The first failing statement is logged, the rest of
        /// the batch does not run, and the exception propagates so CopyData rolls back.
        /// </summary>
        private int ExecuteNonQueryCE(List<String> sqlList, SqlCeTransaction t)
        {
            DateTime start = DateTime.Now;

            int rows = 0;

            SqlCeCommand cmd = new SqlCeCommand();
            cmd.Connection = _connectionCE;
            cmd.CommandType = CommandType.Text;
            cmd.Transaction = t;
            string sql = string.Empty;

            try
            {
                for (int i = 0; i < sqlList.Count; i++)
                {
                    sql = sqlList[i];
                    
                    if (String.IsNullOrEmpty(sql))
                        continue;

                    cmd.CommandText = sql;
                    rows += cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Log.Save("ExecuteNonQueryCE\r\n" + sql + "\r\n" + ex.Message);
                throw new Exception(ex.Message);
            }
            finally
            {
                cmd.Dispose();
                cmd = null;
            }
            GC.Collect();

            DateTime end = DateTime.Now;
            TimeSpan duration = end - start;

            return rows;
        }

        /// <summary>
        /// Fills a DataSet from a stored procedure on the server connection; on any error it
        /// returns null, which CreateDbStructur checks before reading Tables[0].
        /// </summary>
        private DataSet ExecuteProcedure(string procedureName, List<SqlParameter> parameters)
        {
            DataSet ds = new DataSet();
            try
            {
                SqlCommand cmd = new SqlCommand(procedureName, _connection);
                cmd.CommandType = CommandType.StoredProcedure;
                if (parameters != null && parameters.Count > 0)
                {
                    foreach (SqlParameter param in parameters)
                    {
                        cmd.Parameters.Add(param);
                    }
                }
                
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(ds);
                da.Dispose();
                da = null;
            }
            catch (Exception ex)
            {
                ds = null;
                Log.Save("ExecuteProcedure\r\n" + procedureName + "\r\n" + ex.Message);
            }
            finally
            {

            }
            return ds;
        }

        private String getSqlSeverCeConnectionString(string path, string fileName)
        {
            // '.sdf' is appended only if it appears nowhere in the name. For example, path C:\data
            // and name M01 give 'DataSource=C:\data\M01.sdf; Max Database Size = 4091; Max Buffer
            // Size = 4096'.
            if (fileName.IndexOf(".sdf") == -1)
                fileName = fileName + ".sdf";
            string ceConnectionString = "DataSource=" + path + "\\" + fileName + "; Max Database Size = 4091; Max Buffer Size = 4096";
            return ceConnectionString;
        }

        /// <summary>
        /// Returns how many create_table scripts ran; primary keys and indexes are not counted.
        /// </summary>
        private int CreateDbStructur()
        {
            int tables = 0;
            string tableName = string.Empty;
            string primaryKey = string.Empty;
            string index = string.Empty;

            try
            {


                DataSet dsTables = ExecuteProcedure("abaMDEsp_getScriptCreateTables", null);
                if (dsTables == null) return tables;
                DataTable dtTables = dsTables.Tables[0];

                // Each row's primary key runs right after its table and only when the table script
                // was non-empty; a row with an empty create_table also skips its key.
                for (int i = 0; i < dtTables.Rows.Count; i++)
                {
                    tableName = string.Empty;
                    primaryKey = string.Empty;
                    tableName = (dtTables.Rows[i].IsNull("create_table")) ? "" : (String)dtTables.Rows[i]["create_table"];
                    if (tableName == "")
                        continue;
                    ExecuteNonQueryCE(tableName);
                    tables++;

                    primaryKey = (dtTables.Rows[i].IsNull("create_primary_key")) ? "" : (String)dtTables.Rows[i]["create_primary_key"];
                    if (primaryKey == "")
                        continue;
                    ExecuteNonQueryCE(primaryKey);
                }
                tableName = string.Empty;
                primaryKey = string.Empty;

                // Indexes run only after all tables exist; a null result here returns the table
                // count with no indexes created.
                DataSet dsIndexes = ExecuteProcedure("abaMDEsp_getScriptCreateIndexes", null); ;
                if (dsIndexes == null) return tables;
                DataTable dtIndexes = dsIndexes.Tables[0];

                for (int i = 0; i < dtIndexes.Rows.Count; i++)
                {
                    index = string.Empty;
                    index = (dtIndexes.Rows[i].IsNull("index")) ? "" : (String)dtIndexes.Rows[i]["index"];
                    if (index == "")
                        continue;
                    ExecuteNonQueryCE(index);
                }
                index = string.Empty;
            }
            catch(Exception ex)
            {
                // Any script failure stops all remaining scripts, and the tables already created
                // stay in the file; the log shows whichever table, key or index text was current.
                Log.Save("CreateDbStructur\r\n" + ex.Message + "\r\ncreate_table -> '" + tableName + "'\r\ncreate_primary_key -> '" + primaryKey
                    + "'\r\nindex  -> '" + index + "'");
            }
            return tables;

        }

        private DataTable GetDataTable(String query, string table)
        {
            DataTable dt = new DataTable(table);

            try
            {
                SqlCommand cmd = new SqlCommand(query, _connection);
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                // Leaves the filled rows in the Added state; CopyData only reads them.
                da.AcceptChangesDuringFill = false;
                da.Fill(dt);
                da.Dispose();
                da = null;
            }
            catch (Exception ex)
            {
                Log.Save("GetDataTable \r\nTable-[" + table + "]\r\n" + query + "\r\n" + ex.Message);
                // On failure the caller gets null rather than an empty table.
                dt = null;
            }
            finally
            {

            }
            return dt;

        }
        #endregion - DataManipulation -
    }
}
