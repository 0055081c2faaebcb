/*
 * Wraps ADO.NET access through the provider factory named in one configuration entry, giving each
 * query or command a short-lived connection unless an IDbTransaction is passed. With a
 * transaction, every call reuses the transaction's connection and leaves it open; BeginTransaction
 * opens it and CommitTransaction or RollbackTransaction close it, so those calls must pair.
 * Readers opened without a transaction close their connection when disposed. InsertSingleRecord
 * combines these pieces to insert a row and return its identity, and the remaining helpers build
 * SQL text fragments or convert values.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using System.Configuration;

namespace belnetor.MDE.BelegeTools
{
    /// <summary>
    /// Opens connections from the "belnetor.MDE.BelegeService.TestConnection" configuration entry.
    /// Each call without a transaction gets its own connection.
    /// </summary>
    public static class DBManager
    {
        #region Private Methods

        /// <summary>
        /// Reads the connection string and provider name on every call and returns an unopened
        /// connection. A missing configuration entry makes the indexer return null, so the property
        /// access throws.
        /// </summary>
        private static IDbConnection GetConnection()
        {
            IDbConnection myConnection;
            string dbConnectionString = ConfigurationManager.ConnectionStrings["belnetor.MDE.BelegeService.TestConnection"].ConnectionString;
            string dbProvider = ConfigurationManager.ConnectionStrings["belnetor.MDE.BelegeService.TestConnection"].ProviderName;

            myConnection = DbProviderFactories.GetFactory(dbProvider).CreateConnection();
            myConnection.ConnectionString = dbConnectionString;
            return myConnection;
        }

        #endregion
        #region Public Methods

        /// <summary>
        /// The connection opened here belongs to the returned transaction and stays open until
        /// CommitTransaction or RollbackTransaction closes it.
        /// </summary>
        public static IDbTransaction BeginTransaction()
        {
            var myConnection = GetConnection();
            myConnection.Open();
            IDbTransaction tran = myConnection.BeginTransaction();
            return tran;
        }

        public static void CommitTransaction(IDbTransaction tranDbTransaction)
        {
            // The connection is read before Commit because providers such as SqlClient clear the
            // transaction's Connection once it completes, and the connection must still be closed
            // afterwards.
            IDbConnection myConnection = tranDbTransaction.Connection;
            tranDbTransaction.Commit();
            myConnection.Close();
        }

        public static void RollbackTransaction(IDbTransaction tranDbTransaction)
        {
            IDbConnection myConnection = tranDbTransaction.Connection;
            tranDbTransaction.Rollback();
            myConnection.Close();
        }

        public static IDbCommand CreateCommand()
        {
            return CreateCommand(null);
        }

        /// <summary>
        /// Without a transaction the command gets a fresh unopened connection. The
        /// ExecuteDataReader, ExecuteNonQuery and ExecuteScalar overloads that take a command
        /// replace it with another new connection, so only the transaction decides which connection
        /// runs it.
        /// </summary>
        public static IDbCommand CreateCommand(IDbTransaction tranDbTransaction)
        {
            IDbCommand myCommand;

            if (tranDbTransaction == null)
            {
                myCommand = GetConnection().CreateCommand();
            }
            else
            {
                myCommand = tranDbTransaction.Connection.CreateCommand();
                myCommand.Transaction = tranDbTransaction;
            }

            return myCommand;
        }

        public static IDbCommand CreateSpCommand()
        {
            return CreateSpCommand(null);
        }

        /// <summary>
        /// Same connection rule as CreateCommand, with CommandType set so that CommandText is taken
        /// as a stored procedure name.
        /// </summary>
        public static IDbCommand CreateSpCommand(IDbTransaction tranDbTransaction)
        {
            IDbCommand myCommand;

            if (tranDbTransaction == null)
            {
                myCommand = GetConnection().CreateCommand();
            }
            else
            {
                myCommand = tranDbTransaction.Connection.CreateCommand();
                myCommand.Transaction = tranDbTransaction;
            }

            myCommand.CommandType = CommandType.StoredProcedure;
            return myCommand;
        }

        /// <summary>
        /// Without a value the parameter gets null, which the string branch of the full overload
        /// turns into DBNull.
        /// </summary>
        public static void AddCommandParameter(IDbCommand cmdDbCommand, string sParameterName, DbType eDbType)
        {
            AddCommandParameter(cmdDbCommand, sParameterName, eDbType, ParameterDirection.Input, null);
        }

        public static void AddCommandParameter(IDbCommand cmdDbCommand, string sParameterName, DbType eDbType, object oValue)
        {
            AddCommandParameter(cmdDbCommand, sParameterName, eDbType, ParameterDirection.Input, oValue);
        }

        public static void AddCommandParameter(IDbCommand cmdDbCommand, string sParameterName, DbType eDbType, ParameterDirection eParameterDirection)
        {
            AddCommandParameter(cmdDbCommand, sParameterName, eDbType, eParameterDirection, null);
        }

        /// <summary>
        /// For the four string DbTypes, null or a value whose ToString is empty becomes DBNull, and
        /// anything else is sent as its ToString text. DbType.String with 42 sends "42" and with ""
        /// sends NULL. Other types keep the value as given, including a plain null.
        /// </summary>
        public static void AddCommandParameter(IDbCommand cmdDbCommand, string sParameterName, DbType eDbType, ParameterDirection eParameterDirection, object oValue)
        {
            var dbParameter = cmdDbCommand.CreateParameter();
            dbParameter.ParameterName = sParameterName;
            dbParameter.DbType = eDbType;
            dbParameter.Direction = eParameterDirection;
            dbParameter.Value = oValue;

            if (eDbType == DbType.AnsiString || eDbType == DbType.AnsiStringFixedLength || eDbType == DbType.String || eDbType == DbType.StringFixedLength)
            {
                if (oValue != null)
                {
                    if (string.IsNullOrEmpty(oValue.ToString()))
                        dbParameter.Value = DBNull.Value;
                    else
                        dbParameter.Value = oValue.ToString();
                }
                else
                {
                    dbParameter.Value = DBNull.Value;
                }
            }

            cmdDbCommand.Parameters.Add(dbParameter);
        }

        public static IDataReader ExecuteDataReader(string sQuery)
        {
            return ExecuteDataReader(null, sQuery);
        }

        /// <summary>
        /// With no transaction the reader runs with CommandBehavior.CloseConnection, so disposing
        /// it closes the connection opened here, and the caller must dispose it. With a transaction
        /// the connection stays open for the later commit or rollback.
        /// </summary>
        public static IDataReader ExecuteDataReader(IDbTransaction tranDbTransaction, string sQuery)
        {
            IDbConnection myConnection;

            if (tranDbTransaction != null)
            {
                myConnection = tranDbTransaction.Connection;
            }
            else
            {
                myConnection = GetConnection();
            }

            IDbCommand myCommand = myConnection.CreateCommand();
            myCommand.Transaction = tranDbTransaction;
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandText = sQuery;

            if (tranDbTransaction == null)
            {
                myConnection.Open();
            }

            return myCommand.ExecuteReader(tranDbTransaction == null ? CommandBehavior.CloseConnection : CommandBehavior.Default);
        }

        public static IDataReader ExecuteDataReader(IDbCommand cmdDbCommand)
        {
            IDbConnection myConnection;

            // The command's Transaction decides the connection: the transaction's own connection
            // when set, otherwise a new one that is opened here and closed when the reader is
            // disposed.
            if (cmdDbCommand.Transaction != null)
            {
                myConnection = cmdDbCommand.Transaction.Connection;
            }
            else
            {
                myConnection = GetConnection();
            }

            if (cmdDbCommand.Transaction == null)
            {
                myConnection.Open();
            }

            cmdDbCommand.Connection = myConnection;

            return cmdDbCommand.ExecuteReader(cmdDbCommand.Transaction == null ? CommandBehavior.CloseConnection : CommandBehavior.Default);
        }

        public static int ExecuteNonQuery(string sQuery)
        {
            return ExecuteNonQuery(null, sQuery);
        }

        /// <summary>
        /// Returns the affected row count. A connection opened here is closed again after the
        /// command runs; a transaction's connection is left open.
        /// </summary>
        public static int ExecuteNonQuery(IDbTransaction tranDbTransaction, string sQuery)
        {
            IDbConnection myConnection;

            if (tranDbTransaction != null)
            {
                myConnection = tranDbTransaction.Connection;
            }
            else
            {
                myConnection = GetConnection();
            }

            IDbCommand myCommand = myConnection.CreateCommand();
            myCommand.Transaction = tranDbTransaction;
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandText = sQuery;

            if (tranDbTransaction == null)
            {
                myConnection.Open();
            }

            int count = myCommand.ExecuteNonQuery();

            if (tranDbTransaction == null)
            {
                myConnection.Close();
            }

            return count;
        }

        public static int ExecuteNonQuery(IDbCommand cmdDbCommand)
        {
            IDbConnection myConnection;

            if (cmdDbCommand.Transaction != null)
            {
                myConnection = cmdDbCommand.Transaction.Connection;
            }
            else
            {
                myConnection = GetConnection();
            }

            if (cmdDbCommand.Transaction == null)
            {
                myConnection.Open();
            }

            cmdDbCommand.Connection = myConnection;

            int count = cmdDbCommand.ExecuteNonQuery();

            if (cmdDbCommand.Transaction == null)
            {
                myConnection.Close();
            }

            return count;
        }

        public static object ExecuteScalar(string sQuery)
        {
            return ExecuteScalar(null, sQuery);
        }

        /// <summary>
        /// Returns the first column of the first row, or null when the query yields no rows;
        /// bExists relies on that null.
        /// </summary>
        public static object ExecuteScalar(IDbTransaction tranDbTransaction, string sQuery)
        {
            IDbConnection myConnection;

            if (tranDbTransaction != null)
            {
                myConnection = tranDbTransaction.Connection;
            }
            else
            {
                myConnection = GetConnection();
            }

            IDbCommand myCommand = myConnection.CreateCommand();
            myCommand.Transaction = tranDbTransaction;
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandText = sQuery;

            if (tranDbTransaction == null)
            {
                myConnection.Open();
            }

            myCommand.Connection = myConnection;

            object scalar = myCommand.ExecuteScalar();

            if (tranDbTransaction == null)
            {
                myConnection.Close();
            }

            return scalar;
        }

        public static object ExecuteScalar(IDbCommand cmdDbCommand)
        {
            IDbConnection myConnection;

            if (cmdDbCommand.Transaction != null)
            {
                myConnection = cmdDbCommand.Transaction.Connection;
            }
            else
            {
                myConnection = GetConnection();
            }

            if (cmdDbCommand.Transaction == null)
            {
                myConnection.Open();
            }

            cmdDbCommand.Connection = myConnection;

            object scalar = cmdDbCommand.ExecuteScalar();

            if (cmdDbCommand.Transaction == null)
            {
                myConnection.Close();
            }

            return scalar;
        }

        // if transaction is null, the query is included in a transaction
        public static int InsertSingleRecord(string sQuery)
        {
            return InsertSingleRecord(null, sQuery);
        }

        // if transaction is null, the query is included in a transaction
        public static int InsertSingleRecord(IDbTransaction tranDbTransaction, string sQuery)
        {
            // bRollBack marks a transaction begun here, which this method must commit or roll back
            // itself. A caller's transaction is left for the caller to finish.
            bool bRollBack;

            if (tranDbTransaction != null)
            {
                bRollBack = false;
            }
            else
            {
                tranDbTransaction = BeginTransaction();
                bRollBack = true;
            }

            int IdNew;

            try
            {
                IdNew = ExecuteNonQuery(tranDbTransaction, sQuery);

                // Exactly one affected row is required, so 0 or 2 rows count as a failed insert.
                if (IdNew != 1)
                {
                    if (bRollBack)
                    {
                        RollbackTransaction(tranDbTransaction);
                    }

                    throw new Exception("Insert good exception here !!!!");
                }
            }
            catch (Exception ex)
            {
                if (bRollBack)
                {
                    RollbackTransaction(tranDbTransaction);
                }

                throw ex;
            }

            try
            {
                // SCOPE_IDENTITY runs on the same transaction connection as the insert, so it
                // returns the identity value that insert generated. SQL Server returns it as a
                // decimal, which is why Convert.ToInt32 is used.
                IdNew = Convert.ToInt32(ExecuteScalar(tranDbTransaction, "SELECT SCOPE_IDENTITY()"));
            }
            catch (Exception ex)
            {
                if (bRollBack)
                {
                    RollbackTransaction(tranDbTransaction);
                }

                throw ex;
            }

            // Commit happens only after the identity has been read, because committing also closes
            // the connection.
            if (bRollBack)
            {
                CommitTransaction(tranDbTransaction);
            }

            return IdNew;
        }

        /// <summary>
        /// Builds SELECT 1 Exist FROM sTable WHERE sClause from raw text, so ("T", "Id = 5") gives
        /// SELECT 1 Exist FROM T WHERE Id = 5. Returns true when at least one row matches.
        /// </summary>
        public static bool bExists(string sTable, string sClause)
        {
            string sQuery = "SELECT 1 Exist FROM " + sTable + " WHERE " + sClause;
            return ExecuteScalar(null, sQuery) != null;
        }

        /// <summary>
        /// Same check inside the given transaction, so rows written there but not yet committed are
        /// seen.
        /// </summary>
        public static bool bExists(IDbTransaction tranDbTransaction, string sTable, string sClause)
        {
            string sQuery = "SELECT 1 Exist FROM " + sTable + " WHERE " + sClause;
            return ExecuteScalar(tranDbTransaction, sQuery) != null;
        }

        /// <summary>
        /// Wandelt einen String in einen für die Datenbank brauchbaren String um. Leere Strings
        /// werden als null interpretiert. Strings werden mit ' uminterpretiert. Nicht als erstes Zeichen
        /// mit ' uminterpretiert.
        /// </summary>
        /// <param name="oString">String, der in einen DB-String (ansatzweise) umgewandelt werden soll.</param>
        /// <returns></returns>
        public static string StringToSql(string oString)
        {
            // Example: "it's" becomes 'it''s' with surrounding quotes, while null or "" yields the
            // bare word null for direct use in SQL text.
            string myReturn = "null";

            if (!String.IsNullOrEmpty(oString))
            {
                myReturn = "'" + oString.Replace("'", "''") + "'";
            }

            return myReturn;
        }

        /// <summary>
        /// Umwandlung eines DateTime-Objektes in einen SQL-tauglichen String.
        /// </summary>
        public static string DateToSql(DateTime? oDateTime)
        {
            // The date is formatted as yyyy-MM-dd without quotes, unlike StringToSql, and the time
            // part is dropped. No value gives the bare word null.
            string myReturn = "null";

            if (oDateTime.HasValue)
            {
                myReturn = oDateTime.Value.ToString("yyyy-MM-dd");
            }

            return myReturn;
        }


        public static object ChangeDbNullToNull(object dataField)
        {
            // Lets callers test reader values against null instead of DBNull.
            return Convert.IsDBNull(dataField) ? null : dataField;
        }


        /// <summary>
        /// Decodes a BASE64 encoded string to a string.
        /// </summary>
        /// <param name="str2Decode">The String to decode.</param>
        /// <returns>The string decoded from BASE64 - String.</returns>
        public static string DecodeString(string str2Decode)
        {
            // ASCII decoding turns any byte above 127 into '?'.
            return Encoding.ASCII.GetString(Convert.FromBase64String(str2Decode));
        }
        #endregion
    }
}
