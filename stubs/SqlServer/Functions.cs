// SQL Server stand-in: Microsoft SQL Server's built-in functions (GETDATE, NEWID, CONVERT styles, DATEADD, + on strings, ...)
// and user functions, registered as SQLite functions; plus the catalog views (sysobjects, sys.tables, sys.columns, ...).
using System;
using System.Globalization;
using System.Linq;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    static class Catalog
    {
        const string Objects = "SELECT name, tsql_objid(name) AS id, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS xtype, 1 AS uid, 0 AS parent_obj, '2026-01-01 00:00:00.000' AS crdate FROM {0} WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND name <> '__procs'";
        public static readonly string[] Setup =
        {
            "PRAGMA busy_timeout = 5000",
            "CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, type TEXT, params TEXT, body TEXT)",
            "CREATE TEMP TABLE sys_databases (name TEXT COLLATE NOCASE, database_id INT)",
            "CREATE TEMP VIEW sysobjects AS SELECT name, id, xtype, xtype AS type, uid, parent_obj, crdate FROM (" + string.Format(Objects, "main.sqlite_master") + " UNION ALL " + string.Format(Objects, "sqlite_temp_master") +
                " UNION ALL SELECT name, tsql_objid(name), type, 1, 0, '2026-01-01 00:00:00.000' FROM main.__procs)",
            "CREATE TEMP VIEW sys_objects AS SELECT name, id AS object_id, type, CASE type WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' WHEN 'P' THEN 'SQL_STORED_PROCEDURE' ELSE 'SQL_SCALAR_FUNCTION' END AS type_desc, 1 AS schema_id, crdate AS create_date, crdate AS modify_date FROM sysobjects",
            "CREATE TEMP VIEW sys_tables AS SELECT * FROM sys_objects WHERE type = 'U'",
            "CREATE TEMP VIEW sys_views AS SELECT * FROM sys_objects WHERE type = 'V'",
            "CREATE TEMP VIEW sys_procedures AS SELECT * FROM sys_objects WHERE type = 'P'",
            "CREATE TEMP VIEW sys_schemas AS SELECT 1 AS schema_id, 'dbo' AS name",
            "CREATE TEMP VIEW sys_columns AS SELECT tsql_objid(m.name) AS object_id, p.name AS name, p.cid + 1 AS column_id, tsql_typeid(p.type) AS system_type_id, tsql_typeid(p.type) AS user_type_id, " +
                "1 - p.\"notnull\" AS is_nullable, CASE WHEN p.pk = 1 AND upper(p.type) = 'INTEGER' THEN 1 ELSE 0 END AS is_identity, p.type AS type_name " +
                "FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table', 'view') AND m.name <> '__procs'",
            "CREATE TEMP VIEW syscolumns AS SELECT name, object_id AS id, column_id AS colid, system_type_id AS xtype, is_nullable AS isnullable FROM sys_columns",
            "CREATE TEMP VIEW information_schema_tables AS SELECT 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, CASE type WHEN 'U' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM sysobjects WHERE type IN ('U', 'V')",
            "CREATE TEMP VIEW information_schema_columns AS SELECT 'dbo' AS TABLE_SCHEMA, o.name AS TABLE_NAME, c.name AS COLUMN_NAME, c.column_id AS ORDINAL_POSITION, c.type_name AS DATA_TYPE, " +
                "CASE c.is_nullable WHEN 1 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE FROM sys_columns c JOIN sysobjects o ON o.id = c.object_id",
        };
    }

    abstract class Fn : SqliteFunction
    {
        public static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        internal static bool Null(object v) => v == null || v is DBNull;
        internal static string Date(DateTime d) => d.ToString(Session.DateFormat, Inv);

        static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
            "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy HH:mm", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss", "dd-MM-yyyy", "MM/dd/yyyy", "yyyy.MM.dd", "HH:mm:ss" };

        internal static DateTime ToDate(object v)
        {
            if (v is DateTime d) return d;
            if (v is string s)
            {
                if (DateTime.TryParseExact(s.Trim(), DateFormats, Inv, DateTimeStyles.None, out d)) return d;
                return DateTime.Parse(s, Inv);
            }
            return new DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v, Inv));
        }

        internal static bool IsNumber(object v, out double d)
        {
            d = 0;
            if (v is long l) { d = l; return true; }
            if (v is double x) { d = x; return true; }
            return v is string s && double.TryParse(s.Trim(), NumberStyles.Float, Inv, out d);
        }

        internal static string Part(object p)
        {
            switch (Convert.ToString(p, Inv).ToLowerInvariant())
            {
                case "yy": case "yyyy": return "year";
                case "q": case "qq": return "quarter";
                case "m": case "mm": return "month";
                case "dy": case "y": return "dayofyear";
                case "d": case "dd": return "day";
                case "wk": case "ww": return "week";
                case "dw": case "w": return "weekday";
                case "hh": return "hour";
                case "mi": case "n": return "minute";
                case "ss": case "s": return "second";
                case "ms": return "millisecond";
                default: return Convert.ToString(p, Inv).ToLowerInvariant();
            }
        }

        internal static object Convert_(object v, string type, int style)
        {
            if (Null(v)) return null;
            var t = type.ToLowerInvariant();
            int len = -1;
            var m = System.Text.RegularExpressions.Regex.Match(t, @"\((\d+)");
            if (m.Success) len = int.Parse(m.Groups[1].Value);
            if (t.Contains("char") || t.Contains("text"))
            {
                string s;
                if (v is string vs && !Session.IsDate(vs) || v is long || v is byte[]) s = v is byte[] b ? System.Text.Encoding.Unicode.GetString(b) : Convert.ToString(v, Inv);
                else if (v is double dbl) s = dbl.ToString("0.0#####", Inv);
                else s = DateStyle(ToDate(v), style);
                return len > 0 && s.Length > len ? s.Substring(0, len) : s;
            }
            if (t.Contains("uniqueidentifier")) return new Guid(Convert.ToString(v, Inv)).ToString().ToUpperInvariant();
            if (t.Contains("date") || t.Contains("time"))
            {
                var d = ToDate(v);
                return Date(t == "date" ? d.Date : d);
            }
            if (t.Contains("binary") || t.Contains("image")) return v is string bs ? System.Text.Encoding.Unicode.GetBytes(bs) : v;
            if (!IsNumber(v, out double n)) throw new FormatException($"Conversion failed when converting the value '{v}' to data type {type}.");
            if (t.Contains("int")) return (long)Math.Truncate(n);
            if (t.Contains("bit")) return n != 0 ? 1L : 0L;
            if (t.Contains("decimal") || t.Contains("numeric") || t.Contains("money"))
            {
                var sc = System.Text.RegularExpressions.Regex.Match(t, @",(\d+)");
                return Math.Round(n, sc.Success ? int.Parse(sc.Groups[1].Value) : t.Contains("money") ? 4 : 0, MidpointRounding.AwayFromZero);
            }
            return n;
        }

        static string DateStyle(DateTime d, int style)
        {
            switch (style % 100)
            {
                case 1: return d.ToString(style > 100 ? "MM/dd/yyyy" : "MM/dd/yy", Inv);
                case 2: return d.ToString(style > 100 ? "yyyy.MM.dd" : "yy.MM.dd", Inv);
                case 3: return d.ToString(style > 100 ? "dd/MM/yyyy" : "dd/MM/yy", Inv);
                case 4: return d.ToString(style > 100 ? "dd.MM.yyyy" : "dd.MM.yy", Inv);
                case 5: return d.ToString(style > 100 ? "dd-MM-yyyy" : "dd-MM-yy", Inv);
                case 8: return d.ToString("HH:mm:ss", Inv);
                case 12: return d.ToString(style > 100 ? "yyyyMMdd" : "yyMMdd", Inv);
                case 14: return d.ToString("HH:mm:ss:fff", Inv);
                case 20: return d.ToString("yyyy-MM-dd HH:mm:ss", Inv);
                case 21: return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
                case 23: return d.ToString("yyyy-MM-dd", Inv);
                case 26: return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv);
                default: return d.ToString("MMM d yyyy h:mmtt", Inv);
            }
        }

        public static void RegisterAll()
        {
            foreach (var t in typeof(Fn).Assembly.GetTypes().Where(t => t.IsSubclassOf(typeof(Fn)) && !t.IsAbstract)) RegisterFunction(t);
        }
    }

    [SqliteFunction(Name = "getdate", Arguments = 0, FuncType = FunctionType.Scalar)]
    sealed class GetDateFn : Fn { public override object Invoke(object[] a) => Date(DateTime.Now); }

    [SqliteFunction(Name = "getutcdate", Arguments = 0, FuncType = FunctionType.Scalar)]
    sealed class GetUtcDateFn : Fn { public override object Invoke(object[] a) => Date(DateTime.UtcNow); }

    [SqliteFunction(Name = "newid", Arguments = 0, FuncType = FunctionType.Scalar)]
    sealed class NewIdFn : Fn { public override object Invoke(object[] a) => Guid.NewGuid().ToString().ToUpperInvariant(); }

    [SqliteFunction(Name = "tsql_convert", Arguments = -1, FuncType = FunctionType.Scalar)]
    sealed class ConvertFn : Fn { public override object Invoke(object[] a) => Convert_(a[0], (string)a[1], a.Length > 2 && !Null(a[2]) ? Convert.ToInt32(a[2]) : 0); }

    [SqliteFunction(Name = "tsql_add", Arguments = 2, FuncType = FunctionType.Scalar)]
    sealed class AddFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[0]) || Null(a[1])) return null;
            if (a[0] is string s0 && a[1] is string s1) return s0 + s1;
            if (a[0] is byte[] b0 && a[1] is byte[] b1) return b0.Concat(b1).ToArray();
            if (a[0] is string d && Session.IsDate(d) && IsNumber(a[1], out double days)) return Date(ToDate(d).AddDays(days));
            if (IsNumber(a[0], out double x) && IsNumber(a[1], out double y))
                return a[0] is long l0 && a[1] is long l1 ? (object)(l0 + l1) : x + y;
            return Convert.ToString(a[0], Inv) + Convert.ToString(a[1], Inv);
        }
    }

    [SqliteFunction(Name = "tsql_dateadd", Arguments = 3, FuncType = FunctionType.Scalar)]
    sealed class DateAddFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[1]) || Null(a[2])) return null;
            var d = ToDate(a[2]); double n = Convert.ToDouble(a[1], Inv);
            switch (Part(a[0]))
            {
                case "year": return Date(d.AddYears((int)n));
                case "quarter": return Date(d.AddMonths(3 * (int)n));
                case "month": return Date(d.AddMonths((int)n));
                case "week": return Date(d.AddDays(7 * (int)n));
                case "hour": return Date(d.AddHours((int)n));
                case "minute": return Date(d.AddMinutes((int)n));
                case "second": return Date(d.AddSeconds((int)n));
                case "millisecond": return Date(d.AddMilliseconds((int)n));
                default: return Date(d.AddDays((int)n));
            }
        }
    }

    [SqliteFunction(Name = "tsql_datediff", Arguments = 3, FuncType = FunctionType.Scalar)]
    sealed class DateDiffFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[1]) || Null(a[2])) return null;
            DateTime x = ToDate(a[1]), y = ToDate(a[2]);
            switch (Part(a[0]))
            {
                case "year": return (long)(y.Year - x.Year);
                case "quarter": return (long)((y.Year - x.Year) * 4 + (y.Month - 1) / 3 - (x.Month - 1) / 3);
                case "month": return (long)((y.Year - x.Year) * 12 + y.Month - x.Month);
                case "week": return (long)Math.Floor((y.Date.AddDays(-(int)y.DayOfWeek) - x.Date.AddDays(-(int)x.DayOfWeek)).TotalDays / 7);
                case "hour": return (long)(y.Date.AddHours(y.Hour) - x.Date.AddHours(x.Hour)).TotalHours;
                case "minute": return (long)Math.Round((new DateTime(y.Ticks - y.Ticks % TimeSpan.TicksPerMinute) - new DateTime(x.Ticks - x.Ticks % TimeSpan.TicksPerMinute)).TotalMinutes);
                case "second": return (long)Math.Round((new DateTime(y.Ticks - y.Ticks % TimeSpan.TicksPerSecond) - new DateTime(x.Ticks - x.Ticks % TimeSpan.TicksPerSecond)).TotalSeconds);
                case "millisecond": return (long)(y - x).TotalMilliseconds;
                default: return (long)(y.Date - x.Date).TotalDays;
            }
        }
    }

    [SqliteFunction(Name = "tsql_datepart", Arguments = 2, FuncType = FunctionType.Scalar)]
    sealed class DatePartFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[1])) return null;
            var d = ToDate(a[1]);
            switch (Part(a[0]))
            {
                case "year": return (long)d.Year;
                case "quarter": return (long)((d.Month - 1) / 3 + 1);
                case "month": return (long)d.Month;
                case "dayofyear": return (long)d.DayOfYear;
                case "week": return (long)Inv.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday);
                case "iso_week": case "isowk": case "isoww": return (long)Inv.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday);
                case "weekday": return (long)d.DayOfWeek + 1;
                case "hour": return (long)d.Hour;
                case "minute": return (long)d.Minute;
                case "second": return (long)d.Second;
                case "millisecond": return (long)d.Millisecond;
                default: return (long)d.Day;
            }
        }
    }

    [SqliteFunction(Name = "tsql_datename", Arguments = 2, FuncType = FunctionType.Scalar)]
    sealed class DateNameFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[1])) return null;
            var d = ToDate(a[1]); var p = Part(a[0]);
            return p == "month" ? d.ToString("MMMM", Inv) : p == "weekday" ? d.ToString("dddd", Inv) : Convert.ToString(new DatePartFn().Invoke(a), Inv);
        }
    }

    [SqliteFunction(Name = "year", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class YearFn : Fn { public override object Invoke(object[] a) => Null(a[0]) ? null : (object)(long)ToDate(a[0]).Year; }

    [SqliteFunction(Name = "month", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class MonthFn : Fn { public override object Invoke(object[] a) => Null(a[0]) ? null : (object)(long)ToDate(a[0]).Month; }

    [SqliteFunction(Name = "day", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class DayFn : Fn { public override object Invoke(object[] a) => Null(a[0]) ? null : (object)(long)ToDate(a[0]).Day; }

    [SqliteFunction(Name = "tsql_left", Arguments = 2, FuncType = FunctionType.Scalar)]
    sealed class LeftFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[0])) return null;
            var s = Convert.ToString(a[0], Inv); int n = Convert.ToInt32(a[1]);
            return n >= s.Length ? s : s.Substring(0, n);
        }
    }

    [SqliteFunction(Name = "tsql_right", Arguments = 2, FuncType = FunctionType.Scalar)]
    sealed class RightFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[0])) return null;
            var s = Convert.ToString(a[0], Inv); int n = Convert.ToInt32(a[1]);
            return n >= s.Length ? s : s.Substring(s.Length - n);
        }
    }

    [SqliteFunction(Name = "tsql_len", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class LenFn : Fn { public override object Invoke(object[] a) => Null(a[0]) ? null : (object)(long)Convert.ToString(a[0], Inv).TrimEnd(' ').Length; }

    [SqliteFunction(Name = "tsql_charindex", Arguments = -1, FuncType = FunctionType.Scalar)]
    sealed class CharIndexFn : Fn
    {
        public override object Invoke(object[] a)
        {
            if (Null(a[0]) || Null(a[1])) return null;
            string f = Convert.ToString(a[0], Inv), s = Convert.ToString(a[1], Inv);
            int start = a.Length > 2 ? Math.Max(Convert.ToInt32(a[2]) - 1, 0) : 0;
            return start > s.Length ? 0L : (long)(s.IndexOf(f, start, StringComparison.OrdinalIgnoreCase) + 1);
        }
    }

    [SqliteFunction(Name = "tsql_isnumeric", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class IsNumericFn : Fn { public override object Invoke(object[] a) => IsNumber(a[0], out _) ? 1L : 0L; }

    [SqliteFunction(Name = "tsql_objname", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class ObjNameFn : Fn { public override object Invoke(object[] a) => Null(a[0]) ? null : Session.ObjName(Convert.ToString(a[0], Inv)); }

    [SqliteFunction(Name = "tsql_objid", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class ObjIdFn : Fn
    {
        public override object Invoke(object[] a)
        {
            uint h = 2166136261;
            foreach (char c in Convert.ToString(a[0], Inv).ToLowerInvariant()) h = (h ^ c) * 16777619;
            return (long)(h & 0x3FFFFFFF) + 1000;
        }
    }

    [SqliteFunction(Name = "tsql_typeid", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class TypeIdFn : Fn
    {
        public override object Invoke(object[] a)
        {
            var t = Convert.ToString(a[0], Inv).ToLowerInvariant();
            var ids = new[] { ("bigint", 127), ("smallint", 52), ("tinyint", 48), ("int", 56), ("bit", 104), ("money", 60), ("decimal", 106), ("numeric", 108), ("float", 62), ("real", 59),
                ("datetime", 61), ("date", 40), ("uniqueidentifier", 36), ("nvarchar", 231), ("varchar", 167), ("nchar", 239), ("char", 175), ("ntext", 99), ("text", 35), ("varbinary", 165), ("image", 34) };
            foreach (var (n, id) in ids) if (t.StartsWith(n)) return (long)id;
            return 231L;
        }
    }

    [SqliteFunction(Name = "tsql_udf", Arguments = -1, FuncType = FunctionType.Scalar)]
    sealed class UdfFn : Fn { public override object Invoke(object[] a) => Session.Current.CallFunction(Convert.ToString(a[0], Inv), a.Skip(1).ToArray()); }
}
