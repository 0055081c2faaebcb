/*
 * Backs the service operations with SQL Server access and file handling. An alias is resolved to a
 * connection string by looking up abaMdeSyncConfig through the configured server connection and
 * swapping in the alias's database name; the result is cached per instance. Query helpers open one
 * connection per call, and on failure they log, write an event log entry and return null or -1
 * rather than throw. Database builds write into an OUT folder beside the assembly and zip the
 * result. Uploaded scripts go into a per-alias IN subfolder, run in one transaction, then are
 * deleted.
 */
using belnetor.MDE.BelegeTools;
using belnetor.MDE.SqlCeTools;
using belnetor.MDE.SQLiteTools;
using System;
using System.IO;
using System.Configuration;
using System.Reflection;
using System.Diagnostics;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using Ionic.Zip;
using System.Text;
using Log = belnetor.MDE.SqlCeTools.Log;

namespace belnetor.MDE.BelegeServices
{

    public class DataHelper
    {
        /// <summary>
        /// Cache from alias to resolved connection string, created on the first lookup and living
        /// only as long as this instance.
        /// </summary>
        private Hashtable _htConnctionsString = null;
        public DataHelper()
        {
            // Konstruktor
        }
        public int ExecuteSql(string datenbankName, string sql)
        {
            string connectionString = getConnectionString(datenbankName);
            int result = executeSql(connectionString, sql);

            return result;
        }
        public DataSet ExecuteSp(string datenbankName, string storageProcedure, params SqlParameter[] parameters)
        {
            string connectionString = getConnectionString(datenbankName);
            DataSet ds = executeSp(connectionString, storageProcedure, parameters);

            return ds;
        }
        public DataTable GetDataTable(string datenbankName, string query, string table)
        {
            string connectionString = getConnectionString(datenbankName);
            DataTable dt = getDataTable(connectionString, query, table);

            return dt;
        }
        public DataSet GetDataSet(string datenbankName, string query, string table)
        {
            string connectionString = getConnectionString(datenbankName);
            DataSet ds = getDataSet(connectionString, query, table);

            return ds;
        }
        /// <summary>
        /// Builds a SQL Compact database for machineID in OUT, zips it, and returns the zip's file
        /// name relative to OUT, e.g. "M1.zip". GetDatabaseFile in FileTransferService resolves
        /// that name against the same folder. Returns an empty string if the path check fails or
        /// the build throws; the error is logged and not rethrown.
        /// </summary>
        public string GenerateSqlCeDB(string machineID, string datenbankName, bool isOnline)
        {
            string alias = string.Empty;
            var assembly = Assembly.GetExecutingAssembly();
            var fileLocation = assembly.Location;
            // OUT is placed next to the executing assembly, not in the process's current
            // directory.
            var folderPath = Path.Combine(Path.GetDirectoryName(fileLocation), "OUT");

            if (!Directory.Exists(folderPath))
            {
                Directory.CreateDirectory(folderPath);
            }

            var configuration = ConfigurationManager.GetSection("system.serviceModel");

            alias = Path.Combine(folderPath, machineID + ".sdf");

            // machineID comes from the caller, so the target path must stay below OUT. For
            // example, machineID "..\x" resolves outside OUT, and the method returns an empty
            // string without touching any file.
            if (!isInsideFolder(folderPath, alias))
            {
                return string.Empty;
            }

            // A database file already present for this machine is removed before a new one is
            // generated.
            if (File.Exists(alias))
            {
                File.Delete(alias);
            }

            try
            {
                generateSqlCeDB(folderPath, machineID, datenbankName, isOnline);
                // alias switches from the full .sdf path to the bare zip name only after a
                // successful build.
                alias = machineID + ".zip";
            }
            catch (Exception e)
            {
                Tools.LogSave(e.Message + "\n" + e.StackTrace);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message, EventLogEntryType.Error);
                alias = string.Empty;
            }

            return alias;

        }
        /// <summary>
        /// Follows the same flow as GenerateSqlCeDB, but the build goes through DBManagerSQLite and
        /// produces a .db3 file before zipping.
        /// </summary>
        public string GenerateSQLiteDB(string machineID, string datenbankName, bool isOnline)
        {
            string alias = string.Empty;
            var assembly = Assembly.GetExecutingAssembly();
            var fileLocation = assembly.Location;
            var folderPath = Path.Combine(Path.GetDirectoryName(fileLocation), "OUT");

            if (!Directory.Exists(folderPath))
            {
                Directory.CreateDirectory(folderPath);
            }

            var configuration = ConfigurationManager.GetSection("system.serviceModel");

            alias = Path.Combine(folderPath, machineID + ".sdf");

            if (!isInsideFolder(folderPath, alias))
            {
                return string.Empty;
            }

            if (File.Exists(alias))
            {
                File.Delete(alias);
            }

            try
            {
                generateSQLiteDB(folderPath, machineID, datenbankName, isOnline);
                alias = machineID + ".zip";
            }
            catch (Exception e)
            {
                Tools.LogSave(e.Message + "\n" + e.StackTrace);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message, EventLogEntryType.Error);
                alias = string.Empty;
            }

            return alias;

        }
        /// <summary>
        /// Lists every DatenbankName in abaMdeSyncConfig, read over the configured server
        /// connection. If the query fails, getDataTable returns null and an empty list comes back.
        /// </summary>
        public List<string> GetAliasList()
        {
            string sql = "select DatenbankName from abaMdeSyncConfig";
            var liste = new List<string>();
            string connectionString = ConfigurationManager.ConnectionStrings["belnetor.MDE.BelegeService.ServerConnectionString"].ConnectionString;
            connectionString = EncryptHelper.DecryptPasswordInConnectionString(connectionString);
            var dt = getDataTable(connectionString, sql, "abaMdeSyncConfig");


            if (dt == null)
                return liste;

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                liste.Add((string)dt.Rows[i]["DatenbankName"]);
            }

            return liste;
        }
        /// <summary>
        /// Stores a compressed SQL script as IN\&lt;datenbankName&gt;\&lt;fileName&gt;, runs it
        /// against the alias's database, then deletes the file. Returns executeSqlFile's result, or
        /// -1 when a path check, the decompression or the write throws; that error is logged and
        /// not rethrown.
        /// </summary>
        public int UploadSql(string datenbankName, string fileName, long length, byte[] fileByteStream)
        {
            int rc = 0;

            try
            {
                var assembly = Assembly.GetExecutingAssembly();
                var fileLocation = assembly.Location;
                var folderPath = Path.Combine(Path.GetDirectoryName(fileLocation), "IN");

                if (!Directory.Exists(folderPath))
                {
                    Directory.CreateDirectory(folderPath);
                }

                string inFolder = Path.GetFullPath(folderPath);
                folderPath = Path.GetFullPath(Path.Combine(folderPath, datenbankName));
                // The alias folder may be IN itself or any folder below it. An empty datenbankName
                // gives IN, because Path.Combine then returns IN unchanged. The equality test is
                // needed because isInsideFolder rejects the base folder itself. A name like "..\x"
                // throws here.
                if (!string.Equals(folderPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), inFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)
                    && !isInsideFolder(inFolder, folderPath))
                {
                    throw new UnauthorizedAccessException("Ungültiger Datenbankname: " + datenbankName);
                }
                if (!Directory.Exists(folderPath))
                {
                    Directory.CreateDirectory(folderPath);
                }

                string sqlFilePath = Path.GetFullPath(Path.Combine(folderPath, fileName));
                // fileName is checked against the alias folder the same way, so "..\..\x.sql" is
                // refused before anything is written.
                if (!isInsideFolder(folderPath, sqlFilePath))
                {
                    throw new UnauthorizedAccessException("Ungültiger Dateiname: " + fileName);
                }
                // Decompression starts only after both path checks pass. FileMode.Create then
                // overwrites any file of the same name.
                byte[] sqlBytes = Compressor.Decompress(fileByteStream);

                using (FileStream fs = new FileStream(sqlFilePath, FileMode.Create, FileAccess.ReadWrite))
                    fs.Write(sqlBytes, 0, sqlBytes.Length);

                // executeSqlFile resolves the connection string by alias again and reports its own
                // failures as -1, so the deletion below still runs after a failed script.
                rc = executeSqlFile(datenbankName, sqlFilePath);

                if (File.Exists(sqlFilePath))
                {
                    Log.Save("executeSqlFile File.Delete " + sqlFilePath);
                    File.Delete(sqlFilePath);
                }
                else
                {
                    Log.Save("executeSqlFile File.Delete " + sqlFilePath + " file not found");
                }
            }
            catch (Exception e)
            {
                rc = -1;
                Tools.LogSave(e.Message + "\n" + e.StackTrace);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message, EventLogEntryType.Error);
            }

            return rc;

        }

        /// <summary>
        /// Writes a DataTable or DataSet as XML including its schema, so the receiver can rebuild
        /// column types. A null graph gives null, and any other object type gives an empty array.
        /// </summary>
        public byte[] Serialize(object graph)
        {
            if (graph == null)
                return null;

            var ms = new MemoryStream();

            if (graph is DataTable)
            {
                var dt = (DataTable)graph;
                dt.WriteXml(ms, XmlWriteMode.WriteSchema);
            }
            else if (graph is DataSet)
            {
                var ds = (DataSet)graph;
                ds.WriteXml(ms, XmlWriteMode.WriteSchema);
            }

            byte[] result = ms.ToArray();
            ms.Close();

            return result;
        }
        /// <summary>
        /// Runs the script in batches of 500 lines inside one transaction, so either every batch
        /// commits or the whole file is rolled back. Returns 0 for a missing file and -1 if the
        /// connection cannot be opened or any batch fails. Otherwise it returns the row count of
        /// the last batch, since rowsAffected is overwritten for each batch.
        /// </summary>
        private int executeSqlFile(string datenbankName, string filePath)
        {
            int rowsAffected = 0;

            if (!File.Exists(filePath))
                return rowsAffected;

            var con = new SqlConnection();
            var cmd = new SqlCommand();
            SqlTransaction t = null;

            bool tryToCommit = false;

            try
            {
                string connectionString = getConnectionString(datenbankName);
                con.ConnectionString = connectionString;
                con.Open();
            }
            catch (Exception e)
            {
                Log.Save("sendSql-OpenConnection " + e.Message);
                rowsAffected = -1;
            }
            // A connection failure is signalled through rowsAffected, so the method returns before
            // any transaction exists.
            if (rowsAffected == -1)
                return rowsAffected;

            try
            {
                t = con.BeginTransaction();
                // tryToCommit marks a transaction that still needs Commit or Rollback; the catch
                // and finally blocks test it so a rollback happens only while the transaction is
                // open.
                tryToCommit = true;
                Log.Save("executeSqlFile-BeginTransaction");

                string line;
                StringBuilder sbLines = new StringBuilder();
                using (StreamReader file = new StreamReader(filePath, Encoding.UTF8))
                {
                    int rows = 0;
                    while (file.Peek() >= 0)
                    {
                        // A full batch is sent at the start of the next iteration, so it runs only
                        // when more lines follow. Example: 1200 lines run as 500, then 500, then
                        // the last 200 after the loop; a file of exactly 500 lines runs as one
                        // batch after the loop.
                        if (rows == 500)
                        {
                            if (sbLines.ToString() != string.Empty)
                            {
                                rowsAffected = executeNonQuery(con, t, ref sbLines);
                                Log.Save("executeSqlFile-RowsAffected - " + rowsAffected.ToString());
                            }

                            rows = 0;
                            sbLines.Length = 0;
                        }

                        line = file.ReadLine();
                        sbLines.Append(line);
                        rows++;
                    }
                }
                if (sbLines != null)
                {
                    // Sends the remaining lines. An empty file, or one holding only blank lines,
                    // sends no command.
                    if (sbLines.ToString() != string.Empty)
                    {
                        rowsAffected = executeNonQuery(con, t, ref sbLines);
                        Log.Save("executeSqlFile-RowsAffected - " + rowsAffected.ToString());
                    }
                }

                sbLines.Length = 0;

                Log.Save("executeSqlFile-CommitTransaction");
                t.Commit();
                tryToCommit = false;
            }
            catch (Exception e)
            {
                if (tryToCommit)
                {
                    t.Rollback();
                    tryToCommit = false;
                }

                Log.Save(e.Message);
                Log.Save("SendSql-RollbackTransaction");
                rowsAffected = -1;
            }
            finally
            {
                if (tryToCommit)
                {
                    t.Rollback();
                    tryToCommit = false;
                }

                if (con != null && con.State == ConnectionState.Open)
                    con.Close();

                if (con != null)
                    con.Dispose();
            }
            return rowsAffected;
        }
        /// <summary>
        /// Returns true only for paths strictly below baseFolder. Both sides are made absolute,
        /// which resolves "..". The base gets a trailing separator, so a sibling such as OUT2 does
        /// not count as inside OUT, and the base folder itself fails the test. The comparison
        /// ignores case.
        /// </summary>
        private static bool isInsideFolder(string baseFolder, string path)
        {
            string basePath = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }
        /// <summary>
        /// Runs one batch on the shared connection. The command must carry the open transaction,
        /// because SqlClient rejects commands that are not enlisted in a connection's pending local
        /// transaction.
        /// </summary>
        private int executeNonQuery(SqlConnection con, SqlTransaction t, ref StringBuilder sql)
        {
            var cmd = con.CreateCommand();
            cmd.Transaction = t;
            cmd.CommandText = sql.ToString();
            int rowsAffected = cmd.ExecuteNonQuery();
            cmd.Dispose();
            cmd = null;


            return rowsAffected;
        }
        /// <summary>
        /// Builds the SQL Compact file through DbManager into dbPath, then zips it in the same
        /// folder, writing the duration of each step to Trace. Exceptions are rethrown for
        /// GenerateSqlCeDB to log.
        /// </summary>
        private void generateSqlCeDB(string dbPath, string machineID, string datenbankName, bool isOnline)
        {
            try
            {
                string Msg = "Datenbank SQL Compact wird synchronisiert...: " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
                System.Diagnostics.Trace.WriteLine(Msg);
                string connectionString = getConnectionString(datenbankName);

                DateTime time1 = DateTime.Now;
                var dbm = new DbManager();
                var recordsAffected = dbm.GenerateSqlCeDB(dbPath, machineID, connectionString, isOnline);
                DateTime time2 = DateTime.Now;
                TimeSpan timediff = time2 - time1;
                Msg = "Datenbank wurde erstellt: " + timediff.TotalSeconds.ToString("F3") + " - Sekunden";
                System.Diagnostics.Trace.WriteLine(Msg);

                // Zipping expects <machineID>.sdf in dbPath, and AddFile fails if that file is
                // missing. The zip path swaps .sdf for .zip in the full path, e.g. OUT\M1.sdf
                // becomes OUT\M1.zip.
                dbPath = Path.Combine(dbPath, machineID + ".sdf");
                var dbZipPath = dbPath.Replace(".sdf", ".zip");

                time1 = DateTime.Now;

                using (ZipFile zip = new ZipFile())
                {
                    // An empty directory-in-archive puts the file at the root of the zip instead
                    // of reproducing its folder path.
                    zip.AddFile(dbPath, string.Empty);
                    zip.Save(dbZipPath);
                }
                time2 = DateTime.Now;
                timediff = time2 - time1;
                Msg = "Datenbank wurde gezippt: " + timediff.TotalSeconds.ToString("F3") + " - Sekunden";
                System.Diagnostics.Trace.WriteLine(Msg);
            }
            catch (Exception e)
            {
                string message = string.Empty;
                message = e.Message;
                throw;
            }

        }
        /// <summary>
        /// Works like generateSqlCeDB, with DBManagerSQLite producing &lt;machineID&gt;.db3
        /// instead.
        /// </summary>
        private void generateSQLiteDB(string dbPath, string machineID, string datenbankName, bool isOnline)
        {
            try
            {
                string Msg = "Datenbank SQLite wird synchronisiert...: " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
                System.Diagnostics.Trace.WriteLine(Msg);
                string connectionString = getConnectionString(datenbankName);
                var sqliteDB = new DBManagerSQLite();

                DateTime time1 = DateTime.Now;
                var recordsAffected = sqliteDB.GenerateSQLiteDB(dbPath, machineID, connectionString, isOnline);
                DateTime time2 = DateTime.Now;
                TimeSpan timediff = time2 - time1;
                Msg = "Datenbank wurde erstellt: " + timediff.TotalSeconds.ToString("F3") + " - Sekunden";
                System.Diagnostics.Trace.WriteLine(Msg);

                dbPath = Path.Combine(dbPath, machineID + ".db3");
                var dbZipPath = dbPath.Replace(".db3", ".zip");

                time1 = DateTime.Now;
                using (ZipFile zip = new ZipFile())
                {
                    zip.AddFile(dbPath, string.Empty);
                    zip.Save(dbZipPath);
                }
                time2 = DateTime.Now;
                timediff = time2 - time1;
                Msg = "Datenbank wurde gezippt: " + timediff.TotalSeconds.ToString("F3") + " - Sekunden";
                System.Diagnostics.Trace.WriteLine(Msg);
            }
            catch (Exception e)
            {
                string message = string.Empty;
                message = e.Message;
                throw;
            }

        }
        /// <summary>
        /// Returns the cached value if there is one. Otherwise it reads the alias's row from
        /// abaMdeSyncConfig over the server connection and copies the server connection string with
        /// Initial Catalog set to that row's DatenbankName. Example: a server string with Initial
        /// Catalog=MDEMuster and alias Firma1 yields the same string with Initial Catalog=Firma1. A
        /// matching row must exist, because Rows[0] is read directly.
        /// </summary>
        private string getConnectionString(string datenbankName)
        {
            string connectionString = string.Empty;

            if (_htConnctionsString != null && _htConnctionsString.ContainsKey(datenbankName))
            {
                connectionString = (string)_htConnctionsString[datenbankName];
                return connectionString;
            }

            string MDEDatenbankConnectionString = ConfigurationManager.ConnectionStrings["belnetor.MDE.BelegeService.ServerConnectionString"].ConnectionString;
            MDEDatenbankConnectionString = EncryptHelper.DecryptPasswordInConnectionString(MDEDatenbankConnectionString);
            string sql = "SELECT [ServerName],[DatenbankName] FROM [abaMdeSyncConfig] WHERE DatenbankName = @DatenbankName";

            // The alias is passed as a parameter. The ?? substitutes an empty string, because
            // SqlClient treats a parameter whose Value is null as not supplied.
            var dt = getDataTable(MDEDatenbankConnectionString, sql, "abaMdeSyncConfig", new SqlParameter("@DatenbankName", datenbankName ?? string.Empty));

            string server = dt.Rows[0].IsNull("ServerName") ? string.Empty : (string)dt.Rows[0]["ServerName"];
            string database = dt.Rows[0].IsNull("DatenbankName") ? string.Empty : (string)dt.Rows[0]["DatenbankName"];

            string string1 = string.Empty;
            string catalog = string.Empty;
            string string2 = string.Empty;
            string string3 = string.Empty;

            parseConnectionString(MDEDatenbankConnectionString, out string1, out catalog, out string2, out string3);

            // SqlConnectionStringBuilder keeps the server and credentials of the server connection
            // string and changes only the catalog.
            var csb = new SqlConnectionStringBuilder(MDEDatenbankConnectionString);
            csb.InitialCatalog = database;
            connectionString = csb.ConnectionString;
            if (_htConnctionsString == null)
            {
                _htConnctionsString = new Hashtable();
            }
            // The value is cached only after a successful lookup, and the ContainsKey test above
            // keeps Add from meeting a duplicate key.
            _htConnctionsString.Add(datenbankName, connectionString);
            return connectionString;
        }
        /// <summary>
        /// Splits a connection string into its parts. user and password stay null under integrated
        /// security, and all four stay null for a null or empty string.
        /// </summary>
        private void parseConnectionString(string connectionString, out string server, out string database, out string user, out string password)
        {
            server = null;
            database = null;
            user = null;
            password = null;

            if (string.IsNullOrEmpty(connectionString))
                return;

            SqlConnectionStringBuilder cnstr = new SqlConnectionStringBuilder(connectionString);

            if (cnstr.IntegratedSecurity)
            {
                server = cnstr.DataSource;
                database = cnstr.InitialCatalog;
            }
            else
            {
                server = cnstr.DataSource;
                database = cnstr.InitialCatalog;
                user = cnstr.UserID;
                password = cnstr.Password;
            }
        }
        /// <summary>
        /// Runs a stored procedure and loads every result set into the DataSet as a separate table.
        /// On failure it logs, writes an event log entry and returns null. When an inner exception
        /// exists, only its message goes to the log file.
        /// </summary>
        private DataSet executeSp(string connectionString, string storageProcedure, params SqlParameter[] parameters)
        {
            var ds = new DataSet();
            var con = new SqlConnection();
            try
            {
                con.ConnectionString = connectionString;
                con.Open();

                var cmd = new SqlCommand(storageProcedure, con);
                cmd.CommandType = CommandType.StoredProcedure;
                // Each SqlParameter is added to this command's collection, and a SqlParameter can
                // belong to only one collection at a time.
                foreach (SqlParameter p in parameters)
                {
                    cmd.Parameters.Add(p);
                }

                SqlDataAdapter da;
                da = new SqlDataAdapter(cmd);
                da.Fill(ds);
                da.Dispose();
                da = null;
            }
            catch (Exception e)
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                var msg = e.Message + "\n" + e.StackTrace;
                if (e.InnerException != null)
                    msg = e.InnerException.Message;
                Tools.LogSave(storageProcedure + "\n" + msg);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message + "\n" + e.StackTrace, EventLogEntryType.Error);
                ds = null;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Dispose();
            }

            return ds;
        }
        /// <summary>
        /// Executes arbitrary SQL in its own transaction and returns the affected row count, or -1
        /// after rolling back and logging. t stays null if Open or BeginTransaction fails, and the
        /// rollback is then skipped.
        /// </summary>
        private int executeSql(string connectionString, string sql)
        {
            SqlTransaction t = null;
            int rowsAffected = 0;

            var con = new SqlConnection();
            try
            {
                con.ConnectionString = connectionString;
                con.Open();

                t = con.BeginTransaction();

                var cmd = con.CreateCommand();
                cmd.Transaction = t;
                cmd.CommandText = sql;
                rowsAffected = cmd.ExecuteNonQuery();

                t.Commit();
                cmd.Dispose();
                cmd = null;
            }
            catch (Exception e)
            {
                rowsAffected = -1;
                if (t != null)
                {
                    t.Rollback();
                }
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                var msg = e.Message + "\n" + e.StackTrace;
                if (e.InnerException != null)
                    msg = e.InnerException.Message;

                Tools.LogSave(sql + "\n" + msg);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message + "\n" + e.StackTrace, EventLogEntryType.Error);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Dispose();
            }

            return rowsAffected;
        }
        /// <summary>
        /// Fills a DataTable named after table ("dt" if empty) and returns null on failure after
        /// logging. AcceptChangesDuringFill = false leaves every loaded row in the Added state.
        /// </summary>
        private DataTable getDataTable(string connectionString, string query, string table, params SqlParameter[] parameters)
        {
            if (table == string.Empty)
                table = "dt";

            var dt = new DataTable(table);
            string connString = connectionString;
            var con = new SqlConnection();
            try
            {
                con.ConnectionString = connString;
                con.Open();

                var cmd = new SqlCommand(query, con);
                if (parameters != null)
                    cmd.Parameters.AddRange(parameters);
                var da = new SqlDataAdapter(cmd);
                da.AcceptChangesDuringFill = false;
                da.Fill(dt);
                da.Dispose();
                da = null;
            }
            catch (Exception e)
            {
                dt = null;
                var msg = e.Message + "\n" + e.StackTrace;
                if (e.InnerException != null)
                    msg = e.InnerException.Message;

                Tools.LogSave(query + "\n" + msg);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message + "\n" + e.StackTrace, EventLogEntryType.Error);
            }
            finally
            {
                if (con != null && con.State == ConnectionState.Open)
                {
                    con.Close();
                    con.Dispose();
                }
            }

            return dt;
        }
        /// <summary>
        /// Works like getDataTable, but fills a DataSet whose first result table is named table
        /// ("ds" if empty), and it takes no parameters.
        /// </summary>
        private DataSet getDataSet(string connectionString, string query, string table)
        {
            if (table == string.Empty)
                table = "ds";

            var ds = new DataSet(table);
            string connString = connectionString;
            var con = new SqlConnection();
            try
            {
                con.ConnectionString = connString;
                con.Open();

                var cmd = new SqlCommand(query, con);
                var da = new SqlDataAdapter(cmd);
                da.AcceptChangesDuringFill = false;
                da.Fill(ds, table);
                da.Dispose();
                da = null;
            }
            catch (Exception e)
            {
                ds = null;
                var msg = e.Message + "\n" + e.StackTrace;
                if (e.InnerException != null)
                    msg = e.InnerException.Message;
                Tools.LogSave(query + "\n" + msg);
                EventLog.WriteEntry("belnetor MDE Synchronisationsdienst", e.Message + "\n" + e.StackTrace, EventLogEntryType.Error);
            }
            finally
            {
                if (con != null && con.State == ConnectionState.Open)
                {
                    con.Close();
                    con.Dispose();
                }
            }

            return ds;
        }
    }
}
