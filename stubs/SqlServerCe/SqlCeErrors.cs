// Stands in for System.Data.SqlServerCe (SQL Server Compact): the members 051 calls beyond the basic ones —
// SqlCeException.Errors, SqlCeTransaction.TrackingContext and the typed SqlCeCommand.Parameters.
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SQLite;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeError
    {
        internal SqlCeError(string message, int nativeError, int hResult)
        {
            Message = message;
            NativeError = nativeError;
            HResult = hResult;
        }

        public string Message { get; }
        public int NativeError { get; }
        public int HResult { get; }
        public string Source { get; } = "SQL Server Compact ADO.NET Data Provider";
        public string[] ErrorParameters { get; } = new string[3];
        public int[] NumericErrorParameters { get; } = new int[3];
    }

    /// <summary>
    /// Offers only Count and the indexer, unlike the real collection, which can also be walked with
    /// foreach.
    /// </summary>
    public sealed class SqlCeErrorCollection
    {
        private readonly List<SqlCeError> _errors = new List<SqlCeError>();

        internal void Add(SqlCeError error)
        {
            _errors.Add(error);
        }

        public int Count { get { return _errors.Count; } }
        public SqlCeError this[int index] { get { return _errors[index]; } }
    }

    public partial class SqlCeException
    {
        private readonly SqlCeErrorCollection _errors = new SqlCeErrorCollection();

        public SqlCeErrorCollection Errors { get { return _errors; } }
    }

    public sealed partial class SqlCeTransaction
    {
        /// <summary>A caller's mark on the transaction; the provider only keeps it.</summary>
        public Guid TrackingContext { get; set; }
    }

    public sealed class SqlCeParameterCollection
    {
        private readonly SQLiteParameterCollection _inner;

        internal SqlCeParameterCollection(SQLiteParameterCollection inner)
        {
            _inner = inner;
        }

        public int Count { get { return _inner.Count; } }

        public DbParameter AddWithValue(string parameterName, object value)
        {
            return _inner.AddWithValue(parameterName, value);
        }

        public void Clear()
        {
            _inner.Clear();
        }
    }

    public sealed partial class SqlCeCommand
    {
        /// <summary>
        /// Wraps the SQLite collection anew on each get, unlike the real command, which keeps one
        /// SqlCeParameterCollection.
        /// </summary>
        public new SqlCeParameterCollection Parameters { get { return new SqlCeParameterCollection(_inner.Parameters); } }
    }
}
