// Stand-in for the built-in scalar functions of SQL Server Compact that SQLite lacks (GETDATE, NEWID, ISNULL,
// CONVERT(DATETIME, text, style)),
// registered with System.Data.SQLite, which binds every [SQLiteFunction] class of the loaded assemblies.
using System;
using System.Data.SQLite;

namespace System.Data.SqlServerCe
{
    [SQLiteFunction(Name = "GETDATE", Arguments = 0, FuncType = FunctionType.Scalar)]
    internal sealed class SqlCeGetDate : SQLiteFunction
    {
        public override object Invoke(object[] args) { return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"); }
    }

    [SQLiteFunction(Name = "NEWID", Arguments = 0, FuncType = FunctionType.Scalar)]
    internal sealed class SqlCeNewId : SQLiteFunction
    {
        public override object Invoke(object[] args) { return Guid.NewGuid().ToString().ToUpperInvariant(); }
    }

    [SQLiteFunction(Name = "ISNULL", Arguments = 2, FuncType = FunctionType.Scalar)]
    internal sealed class SqlCeIsNull : SQLiteFunction
    {
        public override object Invoke(object[] args) { return args[0] == null || args[0] is DBNull ? args[1] : args[0]; }
    }

    [SQLiteFunction(Name = "CONVERT_DATETIME", Arguments = 2, FuncType = FunctionType.Scalar)]
    internal sealed class SqlCeConvertDateTime : SQLiteFunction
    {
        public override object Invoke(object[] args)
        {
            if (args[0] == null || args[0] is DBNull) return DBNull.Value;
            // style 101 is the US form mm/dd/yyyy; the stored form is the one GETDATE gives
            var culture = Convert.ToInt32(args[1]) == 101 ? Globalization.CultureInfo.GetCultureInfo("en-US") : Globalization.CultureInfo.InvariantCulture;
            return DateTime.Parse(Convert.ToString(args[0]), culture).ToString("yyyy-MM-dd HH:mm:ss.fff");
        }
    }
}
