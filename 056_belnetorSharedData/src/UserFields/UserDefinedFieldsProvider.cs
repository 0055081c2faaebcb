using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class UserDefinedFieldsProvider
    {
        /// <summary>
        /// The empty user-defined fields of a class: one per USER_* column of its table.
        /// </summary>
        public static UserDefinedFields GetUserDefinedFields(IDbConnection conn, IDbTransaction trans, string className)
        {
            const string sql = "select COLUMN_NAME from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME = @className and LEFT(COLUMN_NAME, 5) = 'USER_'";
            var ret = new UserDefinedFields();
            ret.AddRange(conn.Query<string>(sql, new { className }, trans).Select(n => new UserDefinedField { Name = n }));
            return ret;
        }
    }
}
