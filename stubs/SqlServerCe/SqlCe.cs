// Stands in for System.Data.SqlServerCe (SQL Server Compact, Windows only): SqlCeEngine, SqlCeConnection,
// SqlCeCommand, SqlCeTransaction, SqlCeDataReader, SqlCeDataAdapter and SqlCeException over an SQLite file
// (System.Data.SQLite). The .sdf file named in "Data Source" is an SQLite database.
using System.Data.Common;
using System.Data.SQLite;
using System.IO;
using System.Text.RegularExpressions;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeEngine : IDisposable
    {
        private readonly string _connectionString;

        public SqlCeEngine(string connectionString)
        {
            _connectionString = connectionString;
        }

        public void CreateDatabase()
        {
            string file = SqlCeConnection.FileOf(_connectionString);
            if (File.Exists(file))
                throw new SqlCeException("The database file already exists: " + file);
            SQLiteConnection.CreateFile(file);
        }

        /// <summary>Rewrites the database without free pages; into another file when the target names one.</summary>
        public void Compact(string connectionString)
        {
            string source = SqlCeConnection.FileOf(_connectionString);
            string target = string.IsNullOrEmpty(connectionString) ? source : SqlCeConnection.FileOf(connectionString);
            using (var con = new SqlCeConnection(_connectionString))
            {
                con.Open();
                using (var cmd = con.Inner.CreateCommand())
                {
                    bool inPlace = Path.GetFullPath(source) == Path.GetFullPath(target);
                    cmd.CommandText = inPlace ? "VACUUM" : "VACUUM INTO @target";
                    if (!inPlace)
                        cmd.Parameters.AddWithValue("@target", target);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public void Dispose()
        {
        }
    }

    public sealed class SqlCeConnection : DbConnection
    {
        private string _connectionString = string.Empty;
        internal SQLiteConnection Inner;

        public SqlCeConnection()
        {
        }

        public SqlCeConnection(string connectionString)
        {
            _connectionString = connectionString;
        }

        /// <summary>The file of "Data Source" (or "DataSource"), with '\' read as the folder separator.</summary>
        internal static string FileOf(string connectionString)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
            object file;
            if (!builder.TryGetValue("Data Source", out file) && !builder.TryGetValue("DataSource", out file))
                throw new ArgumentException("Data Source is missing: " + connectionString);
            return ((string)file).Replace('\\', Path.DirectorySeparatorChar);
        }

        public override string ConnectionString
        {
            get { return _connectionString; }
            set { _connectionString = value; }
        }

        public override string Database { get { return string.Empty; } }
        public override string DataSource { get { return FileOf(_connectionString); } }
        /// <summary>
        /// The version is fixed at "3.5" whatever SQLite version runs underneath, where SQL Server
        /// Compact reports its engine's own version.
        /// </summary>
        public override string ServerVersion { get { return "3.5"; } }
        public override ConnectionState State { get { return Inner == null ? ConnectionState.Closed : Inner.State; } }

        public override void Open()
        {
            if (State == ConnectionState.Open)
                throw new InvalidOperationException("The connection is already open.");
            // Only Data Source is taken from the connection string, so keywords such as Password
            // have no effect, unlike SQL Server Compact, which applies them when opening the file.
            var builder = new SQLiteConnectionStringBuilder { DataSource = FileOf(_connectionString), FailIfMissing = true };
            try
            {
                Inner = new SQLiteConnection(builder.ConnectionString);
                Inner.Open();
            }
            catch (SQLiteException e)
            {
                Inner = null;
                throw new SqlCeException(e.Message, e);
            }
        }

        public override void Close()
        {
            if (Inner != null)
                Inner.Close();
            Inner = null;
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException();
        }

        public new SqlCeTransaction BeginTransaction()
        {
            return (SqlCeTransaction)BeginDbTransaction(IsolationLevel.Unspecified);
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            // The requested isolation level is dropped and SQLite's default transaction is used,
            // where SQL Server Compact honours the level it is given.
            return new SqlCeTransaction(this, Inner.BeginTransaction());
        }

        public new SqlCeCommand CreateCommand()
        {
            return new SqlCeCommand(null, this);
        }

        protected override DbCommand CreateDbCommand()
        {
            return CreateCommand();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                Close();
            base.Dispose(disposing);
        }
    }

    public sealed partial class SqlCeTransaction : DbTransaction
    {
        private readonly SqlCeConnection _connection;
        internal readonly SQLiteTransaction Inner;

        internal SqlCeTransaction(SqlCeConnection connection, SQLiteTransaction inner)
        {
            _connection = connection;
            Inner = inner;
        }

        protected override DbConnection DbConnection { get { return _connection; } }
        public override IsolationLevel IsolationLevel { get { return Inner.IsolationLevel; } }
        public override void Commit() { Inner.Commit(); }
        public override void Rollback() { Inner.Rollback(); }
    }

    public sealed partial class SqlCeCommand : DbCommand
    {
        // SQL Server Compact adds a primary key by ALTER TABLE, which SQLite lacks: it becomes a unique index.
        private static readonly Regex AddPrimaryKey = new Regex(
            @"^\s*ALTER\s+TABLE\s+(?<table>\S+)\s+ADD\s+CONSTRAINT\s+(?<name>\S+)\s+PRIMARY\s+KEY\s*(?<cols>\(.*\))\s*;?\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        // CONVERT(DATETIME, text, style) names a type where SQLite expects a value: it becomes the function
        // CONVERT_DATETIME(text, style) of SqlCeFunctions.cs.
        private static readonly Regex ConvertDateTime = new Regex(@"\bCONVERT\s*\(\s*DATETIME\s*,", RegexOptions.IgnoreCase);

        // SELECT TOP(n) ... (SQL Server Compact's row limit) is SELECT ... LIMIT n in SQLite.
        private static readonly Regex SelectTop = new Regex(@"^\s*SELECT\s+TOP\s*\(?\s*(?<n>\d+)\s*\)?\s+(?<rest>.*?)\s*;?\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        private readonly SQLiteCommand _inner = new SQLiteCommand();
        private SqlCeConnection _connection;
        private SqlCeTransaction _transaction;

        public SqlCeCommand()
        {
        }

        public SqlCeCommand(string commandText)
        {
            CommandText = commandText;
        }

        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            CommandText = commandText;
            _connection = connection;
        }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }

        public new SqlCeConnection Connection
        {
            get { return _connection; }
            set { _connection = value; }
        }

        protected override DbConnection DbConnection
        {
            get { return _connection; }
            set { _connection = (SqlCeConnection)value; }
        }

        public new SqlCeTransaction Transaction
        {
            get { return _transaction; }
            set { _transaction = value; }
        }

        protected override DbTransaction DbTransaction
        {
            get { return _transaction; }
            set { _transaction = (SqlCeTransaction)value; }
        }

        protected override DbParameterCollection DbParameterCollection { get { return _inner.Parameters; } }

        protected override DbParameter CreateDbParameter()
        {
            return _inner.CreateParameter();
        }

        private SQLiteCommand prepare()
        {
            if (_connection == null || _connection.State != ConnectionState.Open)
                throw new InvalidOperationException("ExecuteNonQuery requires an open and available Connection.");
            if (CommandType != CommandType.Text)
                throw new NotSupportedException("SQL Server Compact runs text commands only.");
            var m = AddPrimaryKey.Match(CommandText ?? string.Empty);
            // Unlike a real primary key, the unique index leaves the columns nullable, and SQLite
            // lets such an index hold several NULLs.
            _inner.CommandText = m.Success
                ? "CREATE UNIQUE INDEX " + m.Groups["name"].Value + " ON " + m.Groups["table"].Value + " " + m.Groups["cols"].Value
                : SelectTop.Replace(ConvertDateTime.Replace(CommandText ?? string.Empty, "CONVERT_DATETIME("), "SELECT ${rest} LIMIT ${n}");
            _inner.Connection = _connection.Inner;
            _inner.Transaction = _transaction == null ? null : _transaction.Inner;
            return _inner;
        }

        public override int ExecuteNonQuery()
        {
            try { return prepare().ExecuteNonQuery(); }
            catch (SQLiteException e) { throw new SqlCeException(e.Message, e); }
        }

        public override object ExecuteScalar()
        {
            try { return prepare().ExecuteScalar(); }
            catch (SQLiteException e) { throw new SqlCeException(e.Message, e); }
        }

        public new SqlCeDataReader ExecuteReader()
        {
            return ExecuteReader(CommandBehavior.Default);
        }

        public new SqlCeDataReader ExecuteReader(CommandBehavior behavior)
        {
            try { return new SqlCeDataReader(prepare().ExecuteReader(behavior)); }
            catch (SQLiteException e) { throw new SqlCeException(e.Message, e); }
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            return ExecuteReader(behavior);
        }

        /// <summary>
        /// This does nothing, where SQL Server Compact prepares the command ahead of execution.
        /// </summary>
        public override void Prepare()
        {
        }

        public override void Cancel()
        {
            _inner.Cancel();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                _inner.Dispose();
            base.Dispose(disposing);
        }
    }

    public sealed class SqlCeDataReader : DbDataReader
    {
        private readonly DbDataReader _inner;

        internal SqlCeDataReader(DbDataReader inner)
        {
            _inner = inner;
        }

        public override object this[int ordinal] { get { return _inner[ordinal]; } }
        public override object this[string name] { get { return _inner[name]; } }
        public override int Depth { get { return _inner.Depth; } }
        public override int FieldCount { get { return _inner.FieldCount; } }
        public override bool HasRows { get { return _inner.HasRows; } }
        public override bool IsClosed { get { return _inner.IsClosed; } }
        public override int RecordsAffected { get { return _inner.RecordsAffected; } }
        public override bool GetBoolean(int ordinal) { return _inner.GetBoolean(ordinal); }
        public override byte GetByte(int ordinal) { return _inner.GetByte(ordinal); }
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) { return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length); }
        public override char GetChar(int ordinal) { return _inner.GetChar(ordinal); }
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) { return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length); }
        public override string GetDataTypeName(int ordinal) { return _inner.GetDataTypeName(ordinal); }
        public override DateTime GetDateTime(int ordinal) { return _inner.GetDateTime(ordinal); }
        public override decimal GetDecimal(int ordinal) { return _inner.GetDecimal(ordinal); }
        public override double GetDouble(int ordinal) { return _inner.GetDouble(ordinal); }
        public override Collections.IEnumerator GetEnumerator() { return _inner.GetEnumerator(); }
        public override Type GetFieldType(int ordinal) { return _inner.GetFieldType(ordinal); }
        public override float GetFloat(int ordinal) { return _inner.GetFloat(ordinal); }
        public override Guid GetGuid(int ordinal) { return _inner.GetGuid(ordinal); }
        public override short GetInt16(int ordinal) { return _inner.GetInt16(ordinal); }
        public override int GetInt32(int ordinal) { return _inner.GetInt32(ordinal); }
        public override long GetInt64(int ordinal) { return _inner.GetInt64(ordinal); }
        public override string GetName(int ordinal) { return _inner.GetName(ordinal); }
        public override int GetOrdinal(string name) { return _inner.GetOrdinal(name); }
        public override DataTable GetSchemaTable() { return _inner.GetSchemaTable(); }
        public override string GetString(int ordinal) { return _inner.GetString(ordinal); }
        public override object GetValue(int ordinal) { return _inner.GetValue(ordinal); }
        public override int GetValues(object[] values) { return _inner.GetValues(values); }
        public override bool IsDBNull(int ordinal) { return _inner.IsDBNull(ordinal); }
        public override bool NextResult() { return _inner.NextResult(); }
        public override bool Read() { return _inner.Read(); }
        public override void Close() { _inner.Close(); }
    }

    public sealed class SqlCeDataAdapter : DbDataAdapter
    {
        public SqlCeDataAdapter(SqlCeCommand selectCommand)
        {
            SelectCommand = selectCommand;
        }
    }

    public partial class SqlCeException : DbException
    {
        public SqlCeException(string message) : base(message)
        {
            _errors.Add(new SqlCeError(message, 0, HResult));
        }

        public SqlCeException(string message, Exception inner) : base(message, inner)
        {
            var sqlite = inner as SQLiteException;
            _errors.Add(new SqlCeError(message, sqlite == null ? 0 : sqlite.ErrorCode, HResult));
        }
    }
}
