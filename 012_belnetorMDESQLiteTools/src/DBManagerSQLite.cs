/*
 * Builds a SQLite database file from data held in a Microsoft SQL Server database.
 * GenerateSQLiteDB opens one connection to each side and keeps both in fields that the private
 * helpers share. It then runs three steps in order: it creates the tables from a server-supplied
 * script, copies rows in batched INSERT statements, and adds indexes. Both connections are closed
 * at the end. Table and index creation each stop at their first failing statement and log it,
 * while the data copy runs in one SQLite transaction that is rolled back on any error.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SQLite;
using System.IO;

namespace belnetor.MDE.SQLiteTools
{
  public class DBManagerSQLite
  {
    /// <summary>
    /// SQLite target connection: opened by openConnectionSQlite and used by every SQLite helper
    /// until closeConnectionSQlite.
    /// </summary>
    private System.Data.SQLite.SQLiteConnection _connectionSQlite = null;
    /// <summary>
    /// SQL Server source connection: reused if it already exists, and set back to null by
    /// closeConnection so the next open builds a new one.
    /// </summary>
    private SqlConnection _connection = null;

    public DBManagerSQLite()
    {
    }

    /// <summary>
    /// Returns the number of rows reported as inserted by copyData, or 0 when no table was created.
    /// The database file is named after machineID in path, so "m1" gives m1.db3. isOnline chooses
    /// which filter column selects the rows to copy.
    /// </summary>
    public long GenerateSQLiteDB(string path, string machineID, string msSqlConnectionString, bool isOnline)
    {
      //connectionstring
      string connectionStringSQLite = getSQLiteConnectionString(path, machineID);

      DateTime timeStart = DateTime.Now;

      string fullName = System.IO.Path.Combine(path, machineID + ".db3");
      System.Data.SQLite.SQLiteConnection.CreateFile(fullName);

      openConnectionSQlite(connectionStringSQLite);
      openConnection(msSqlConnectionString);

      int tables = 0;
      long rows = 0;

      // When createTables yields 0, for example because the script procedure failed and returned
      // null, both the copy and the index step are skipped.
      tables = createTables();

      if (tables > 0)
        rows = copyData(path, machineID, isOnline);

      // Indexes are created after the rows are loaded, so SQLite builds each index once over the
      // finished data.
      if (tables > 0)
        createIndexes();

      closeConnectionSQlite();
      closeConnection();

      DateTime timeFinish = DateTime.Now;
      TimeSpan duration = timeFinish - timeStart;
      string message = "GenerateSQLiteDB - tables.Count - " + tables.ToString() + ", rows.Count - " + rows.ToString("N0") + ", duration - " + duration.ToString(@"hh\:mm\:ss\.fff");
      Log.Save(message);

      return rows;
    }

    /// <summary>
    /// Appends ".db3" only when the name lacks it, so "m1" and "m1.db3" both give "Data
    /// Source=&lt;path&gt;/m1.db3".
    /// </summary>
    private string getSQLiteConnectionString(string path, string fileName)
    {
      if (fileName.IndexOf(".db3") == -1)
        fileName += ".db3";

      string location = System.IO.Path.Combine(path, fileName);

      string connectionString = "Data Source=" + location;
      return connectionString;
    }


    private void openConnectionSQlite(string connectionString)
    {
      // Any listeners registered before this call are removed and not restored; only a console and
      // a default listener are added back once the open succeeds.
      System.Diagnostics.Trace.Listeners.Clear();
      _connectionSQlite = new System.Data.SQLite.SQLiteConnection(connectionString);
      _connectionSQlite.Open();

      System.Diagnostics.Trace.Listeners.Add(new System.Diagnostics.ConsoleTraceListener());
      System.Diagnostics.Trace.Listeners.Add(new System.Diagnostics.DefaultTraceListener());
    }

    private void closeConnectionSQlite()
    {
      _connectionSQlite.Close();
    }

    /// <summary>
    /// Failures are only logged, not rethrown, so GenerateSQLiteDB continues even when the server
    /// connection could not be opened.
    /// </summary>
    private void openConnection(string connectionString)
    {
      try
      {
        if (_connection == null)
        {
          _connection = new SqlConnection();
          _connection.ConnectionString = connectionString;
        }

        if (_connection.State != System.Data.ConnectionState.Open)
        {
          _connection.Open();
        }
      }
      catch (Exception ex)
      {
        Log.AddLine(ex.Message);
      }
    }

    private void closeConnection()
    {
      // Disposal and reset to null happen only when the connection is open.
      if ((_connection != null) && _connection.State == System.Data.ConnectionState.Open)
      {
        _connection.Close();
        _connection.Dispose();
        _connection = null;
      }
    }

    /// <summary>
    /// Runs each non-empty "create_table" statement from the first result table of the procedure
    /// and returns how many ran. On an exception it logs the failing statement and returns the
    /// count so far, and tables that were already created remain.
    /// </summary>
    private int createTables()
    {
      int tables = 0;
      string line = string.Empty;

      try
      {
        DataSet dsScript = executeProcedure("abaMDEsp_getScriptCreateTablesSQLite", null);
        if (dsScript == null)
          return tables;

        DataTable dtScript = dsScript.Tables[0];
        if (dtScript != null)
        {

          for (int i = 0; i < dtScript.Rows.Count; i++)
          {
            line = string.Empty;
            line = dtScript.Rows[i].IsNull("create_table") ? "" : (string)dtScript.Rows[i]["create_table"];
            if (line == "")
              continue;

            executeNonQuerySQLite(line);

            tables++;
          }
        }

        line = string.Empty;
      }
      catch (Exception ex)
      {
        Log.AddLine("CreateTables - " + ex.Message + "\n" + line);
      }

      return tables;

    }

    /// <summary>
    /// Same pattern as createTables, reading the "index" column; returns 0 if the procedure call
    /// failed.
    /// </summary>
    private int createIndexes()
    {
      DataSet dsScript = executeProcedure("abaMDEsp_getScriptCreateIndexesSQLite", null);
      if (dsScript == null)
        return 0;

      DataTable dtScript = dsScript.Tables[0];
      string line = string.Empty;
      int indexes = 0;
      try
      {

        DataTable dtScript2 = dsScript.Tables[0];
        for (int i = 0; i < dtScript2.Rows.Count; i++)
        {
          line = string.Empty;
          line = dtScript2.Rows[i].IsNull("index") ? "" : (string)dtScript2.Rows[i]["index"];
          if (line == "")
            continue;

          executeNonQuerySQLite(line);

          indexes++;
        }
        line = string.Empty;
      }
      catch (Exception ex)
      {
        Log.AddLine("CreateIndexes - " + ex.Message + "\n" + line);
      }
      return indexes;
    }


    /// <summary>
    /// Asks the server, table by table, for ready-made value tuples and writes them to SQLite as
    /// multi-row INSERT statements. The returned count is the sum of SQLite affected-row counts,
    /// and it is reset to 0 when any step throws and the transaction is rolled back.
    /// </summary>
    private long copyData(string path, string fileName, bool isOnline)
    {
      long rows = 0;

      //connectionstring
      string connectionStringSQLite = getSQLiteConnectionString(path, fileName);

      string queryGetTables = string.Empty;
      if (isOnline)
        queryGetTables = "SELECT [article], [join_filterclause], [filterclause], [is_optional_article], sys.tables.object_id FROM [abaSysSyncTables] LEFT JOIN sys.tables ON (abaSysSyncTables.article = sys.tables.name) WHERE app = 'mde' order by abaSysSyncTables.id";
      else
        queryGetTables = "SELECT [article], [join_filterclause], [filterclauseOffline] as filterclause, [is_optional_article], sys.tables.object_id FROM [abaSysSyncTables] LEFT JOIN sys.tables ON (abaSysSyncTables.article = sys.tables.name) WHERE app = 'mde' order by abaSysSyncTables.id";

      //Update journal mode pragma
      executeNonQuerySQLite("PRAGMA journal_mode = MEMORY;");

      // This transaction is committed only after every listed table has been processed.
      SQLiteTransaction transaction = _connectionSQlite.BeginTransaction();

      DataTable dtTables = getDataTable(queryGetTables, "abaSysSyncTables");

      string tableName = string.Empty;
      string queryJoin = string.Empty;
      string queryFilter = string.Empty;
      int optionalTable = 0;
      int objectId = 0;
      long rows1 = 0;

      try
      {
        for (int i = 0; i < dtTables.Rows.Count; i++)
        {
          tableName = dtTables.Rows[i].IsNull("article") ? "" : (string)dtTables.Rows[i]["article"];
          queryJoin = dtTables.Rows[i].IsNull("join_filterclause") ? "" : (string)dtTables.Rows[i]["join_filterclause"];
          queryFilter = dtTables.Rows[i].IsNull("filterclause") ? "" : (string)dtTables.Rows[i]["filterclause"];
          optionalTable = dtTables.Rows[i].IsNull("is_optional_article") ? 0 : (int)dtTables.Rows[i]["is_optional_article"];
          objectId = dtTables.Rows[i].IsNull("object_id") ? 0 : (int)dtTables.Rows[i]["object_id"];

          // A missing object_id means the LEFT JOIN found no server table of that name; such
          // tables are skipped only when marked optional, and any other missing table reaches the
          // procedure call.
          if ((objectId == 0) && (optionalTable == 1)) //table not exist but optional
            continue;

          // Quotes are doubled because the filter is embedded in a quoted literal of the exec
          // string: x = 'a' becomes x = ''a''. The join clause is prepended only when a filter
          // exists.
          queryFilter = queryFilter.Replace("'", "''");

          if (!string.IsNullOrEmpty(queryFilter))
            queryFilter = queryJoin.Replace("'", "''") + " " + queryFilter;

          string query = "exec abaGetInsertsSQLite '" + tableName.Replace("'", "''") + "','" + queryFilter + "'";
          using (SqlDataReader sqlDataReader = executeReader(query))
          {
            List<string> sqlList = new List<string>();

            int tableRows = 0;

            string insertRowBegin = "INSERT INTO " + tableName + " VALUES";
            string row = string.Empty;
            while (sqlDataReader.Read())
            {
              rows++;
              // Each statement collects six tuples. Rows 1–5 are appended while tableRows counts
              // 1..5, and the sixth is appended in the else branch, which then queues the
              // statement and resets the counter.
              if (tableRows < 5) //we are taking the first 5 rows
              {
                if (row == string.Empty)
                {
                  row = insertRowBegin;
                  row += sqlDataReader[0].ToString(); //append to statement
                  tableRows++;
                }
                else
                {
                  row = row + "," + sqlDataReader[0].ToString(); //append to statement
                  tableRows++;
                }
              }
              else
              {
                row = row + "," + sqlDataReader[0].ToString(); //append to statement
                sqlList.Add(row);
                row = string.Empty;
                tableRows = 0;

                // Queued statements run in groups of ten, that is 60 source rows, to bound memory
                // use.
                if (sqlList.Count >= 10)
                {
                  rows1 += executeNonQuerySQLite3(sqlList, null);
                  sqlList.Clear();
                }
                continue;
              }
            }

            // Handles leftovers: a partial statement is queued and everything pending runs under
            // the transaction. For example, 64 rows give ten full statements executed in the loop
            // plus one 4-tuple statement here.
            if ((sqlList.Count == 0) && (row != string.Empty))
            {
              sqlList.Add(row);
              row = string.Empty;
            }

            if (sqlList.Count > 0)
            {
              if (row != string.Empty)
              {
                sqlList.Add(row);
                row = string.Empty;
              }

              rows1 += executeNonQuerySQLite3(sqlList, transaction);
            }

            if (sqlDataReader.IsClosed == false)
              sqlDataReader.Close();
          }

        }
        transaction.Commit();
      }
      catch (Exception ex)
      {
        //Roll back the transaction. 
        rows1 = 0;
        transaction.Rollback();
        Log.AddLine(ex.Message + "\nexec abaGetInsertsSQLite '" + tableName + "','" + queryFilter + "'");
      }
      finally
      {
      }

      return rows1;
    }

    private SqlDataReader executeReader(string sql)
    {
      SqlCommand cmd = new SqlCommand(sql, _connection);
      return cmd.ExecuteReader();
    }

    /// <summary>
    /// Returns null instead of throwing on any failure, and callers treat null as "nothing to do".
    /// parameters may be null or empty.
    /// </summary>
    private DataSet executeProcedure(string procedureName, List<SqlParameter> parameters)
    {
      DataSet ds = new DataSet();
      try
      {
        SqlCommand cmd = new SqlCommand(procedureName, _connection);
        cmd.CommandType = System.Data.CommandType.StoredProcedure;

        if (parameters != null)
        {
          if (parameters.Count > 0)
          {
            foreach (SqlParameter parameter in parameters)
            {
              cmd.Parameters.Add(parameter);
            }
          }
        }

        SqlDataAdapter adapter = new SqlDataAdapter(cmd);
        adapter.Fill(ds);

        adapter.Dispose();
        adapter = null;

      }
      catch (Exception)
      {
        ds = null;
      }
      finally
      {
      }

      return ds;
    }

    private int executeNonQuerySQLite(string sql)
    {
      int rows = 0;

      using (var cmd = new System.Data.SQLite.SQLiteCommand(_connectionSQlite))
      {
        cmd.CommandText = sql;
        rows = cmd.ExecuteNonQuery();
      }
      return rows;

    }


    /// <summary>
    /// Runs every statement on one command and sums the affected-row counts. A failure is rethrown
    /// as a new Exception carrying only the message, which reaches copyData's rollback. t may be
    /// null.
    /// </summary>
    private int executeNonQuerySQLite3(List<string> sqlList, System.Data.SQLite.SQLiteTransaction t)
    {
      int rows = 0;

      System.Data.SQLite.SQLiteCommand cmd = new System.Data.SQLite.SQLiteCommand();
      cmd.Connection = _connectionSQlite;
      cmd.CommandType = System.Data.CommandType.Text;
      cmd.Transaction = t;

      try
      {
        for (int i = 0; i < sqlList.Count; i++)
        {
          cmd.CommandText = sqlList[i];
          rows = rows + cmd.ExecuteNonQuery();
        }
      }
      catch (System.Exception ex)
      {
        throw new Exception(ex.Message);
      }
      finally
      {
        cmd.Dispose();
        cmd = null;
      }
      return rows;
    }


    private DataTable getDataTable(string query, string table)
    {
      DataTable dtTable = new DataTable(table);
      try
      {
        SqlCommand cmd = new SqlCommand(query, _connection);
        SqlDataAdapter adapter = new SqlDataAdapter(cmd);
        // With AcceptChangesDuringFill off, the filled rows keep the Added state.
        adapter.AcceptChangesDuringFill = false;
        adapter.Fill(dtTable);

        adapter.Dispose();
        adapter = null;
      }
      catch (Exception ex)
      {
        // On failure the table name, query and error are logged and null is returned.
        Log.Save("GetDataTable \r\n" +
                       "Table-[" + table + "]\r\n" +
                       query + "\r\n" +
                       ex.Message
                      );
        dtTable = null;
      }
      finally
      {
      }

      return dtTable;
    }

  }
}
