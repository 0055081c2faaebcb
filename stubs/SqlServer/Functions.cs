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
        /// <summary>
        /// Every object here gets one fixed creation date and uid 1. SQL Server records each
        /// object's own creation time and owner.
        /// </summary>
        const string Objects = "SELECT name, tsql_objid(name) AS id, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS xtype, 1 AS uid, 0 AS parent_obj, '2026-01-01 00:00:00.000' AS crdate FROM {0} WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\'";
        /// <summary>
        /// sys_schemas holds only dbo with id 1, and every table, column, index and default shown
        /// here is reported under it. SQL Server also lists sys, guest, INFORMATION_SCHEMA and
        /// other schemas.
        /// </summary>
        public static readonly string[] Setup =
        {
            "PRAGMA busy_timeout = 5000",
            "CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, type TEXT, params TEXT, body TEXT)",
            // @@DBTS: the last rowversion given out; rowversion columns get the next one on insert and update (triggers made by CREATE TABLE)
            "CREATE TABLE IF NOT EXISTS __dbts (v INTEGER)",
            "INSERT INTO __dbts SELECT 2000 WHERE NOT EXISTS (SELECT 1 FROM __dbts)",
            "CREATE TEMP TABLE sys_databases (name TEXT COLLATE NOCASE, database_id INT)",
            "CREATE TEMP VIEW sysobjects AS SELECT name, id, xtype, xtype AS type, uid, parent_obj, crdate FROM (" + string.Format(Objects, "main.sqlite_master") + " UNION ALL " + string.Format(Objects, "sqlite_temp_master") + " AND name LIKE '#%'" +
                " UNION ALL SELECT name, tsql_objid(name), type, 1, 0, '2026-01-01 00:00:00.000' FROM main.__procs)",
            "CREATE TEMP VIEW sys_objects AS SELECT name, id AS object_id, type, CASE type WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' WHEN 'P' THEN 'SQL_STORED_PROCEDURE' ELSE 'SQL_SCALAR_FUNCTION' END AS type_desc, 1 AS schema_id, crdate AS create_date, crdate AS modify_date FROM sysobjects",
            "CREATE TEMP VIEW sys_tables AS SELECT * FROM sys_objects WHERE type = 'U'",
            "CREATE TEMP VIEW sys_views AS SELECT * FROM sys_objects WHERE type = 'V'",
            "CREATE TEMP VIEW sys_procedures AS SELECT * FROM sys_objects WHERE type = 'P'",
            "CREATE TEMP VIEW sys_schemas AS SELECT 1 AS schema_id, 'dbo' AS name",
            // any login is let in: there are no logins or users but sa and dbo
            "CREATE TEMP VIEW sys_server_principals AS SELECT 'sa' AS name, 1 AS principal_id, 'S' AS type",
            "CREATE TEMP VIEW sys_database_principals AS SELECT 'dbo' AS name, 1 AS principal_id, 'S' AS type",
            "CREATE TEMP VIEW sys_columns AS SELECT tsql_objid(m.name) AS object_id, p.name AS name, p.cid + 1 AS column_id, tsql_typeid(p.type) AS system_type_id, tsql_typeid(p.type) AS user_type_id, " +
                "tsql_typelen(p.type) AS max_length, tsql_typeprec(p.type, 0) AS precision, tsql_typeprec(p.type, 1) AS scale, " +
                "1 - p.\"notnull\" AS is_nullable, CASE WHEN p.pk = 1 AND upper(p.type) = 'INTEGER' THEN 1 ELSE 0 END AS is_identity, p.type AS type_name, " +
                "CASE WHEN p.dflt_value IS NULL THEN 0 ELSE tsql_objid('DF_' || m.name || '_' || p.name) END AS default_object_id " +
                "FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table', 'view') AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\'",
            // a column's DEFAULT is its default constraint DF_<table>_<column>; the definition is the (translated) expression in parentheses
            "CREATE TEMP VIEW sys_default_constraints AS SELECT tsql_objid('DF_' || m.name || '_' || p.name) AS object_id, 'DF_' || m.name || '_' || p.name AS name, 'D' AS type, " +
                "tsql_objid(m.name) AS parent_object_id, p.cid + 1 AS parent_column_id, '(' || p.dflt_value || ')' AS definition " +
                "FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND p.dflt_value IS NOT NULL AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\'",
            // the primary key is index 1 (SQLite keeps no index for an INTEGER PRIMARY KEY); other indexes are numbered by name
            "CREATE TEMP VIEW sys_indexes AS SELECT tsql_objid(m.name) AS object_id, 1 AS index_id, 'PK_' || m.name AS name, 1 AS is_primary_key, 1 AS is_unique, 1 AS type " +
                "FROM main.sqlite_master m WHERE m.type = 'table' AND EXISTS (SELECT 1 FROM pragma_table_info(m.name) p WHERE p.pk > 0) " +
                "UNION ALL SELECT tsql_objid(m.name), tsql_objid(il.name), il.name, 0, il.\"unique\", 2 FROM main.sqlite_master m JOIN pragma_index_list(m.name) il " +
                "WHERE m.type = 'table' AND il.origin <> 'pk'",
            "CREATE TEMP VIEW sys_index_columns AS SELECT tsql_objid(m.name) AS object_id, 1 AS index_id, p.cid + 1 AS column_id, p.pk AS key_ordinal, 0 AS is_descending_key, 0 AS is_included_column " +
                "FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND p.pk > 0 " +
                "UNION ALL SELECT tsql_objid(m.name), tsql_objid(il.name), ii.cid + 1, ii.seqno + 1, ii.\"desc\", 0 FROM main.sqlite_master m JOIN pragma_index_list(m.name) il JOIN pragma_index_xinfo(il.name) ii " +
                "WHERE m.type = 'table' AND il.origin <> 'pk' AND ii.key = 1 AND ii.cid >= 0",
            "CREATE TEMP VIEW syscolumns AS SELECT name, object_id AS id, column_id AS colid, system_type_id AS xtype, is_nullable AS isnullable FROM sys_columns",
            "CREATE TEMP VIEW information_schema_tables AS SELECT 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, CASE type WHEN 'U' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM sysobjects WHERE type IN ('U', 'V')",
            "CREATE TEMP VIEW information_schema_columns AS SELECT 'dbo' AS TABLE_SCHEMA, o.name AS TABLE_NAME, c.name AS COLUMN_NAME, c.column_id AS ORDINAL_POSITION, " +
                "type_name(c.user_type_id) AS DATA_TYPE, CASE WHEN c.type_name LIKE '%char%' THEN CASE WHEN c.max_length = -1 THEN -1 WHEN c.type_name LIKE 'n%' THEN c.max_length / 2 ELSE c.max_length END END AS CHARACTER_MAXIMUM_LENGTH, " +
                "CASE WHEN c.precision > 0 THEN c.precision END AS NUMERIC_PRECISION, CASE WHEN c.precision > 0 THEN c.scale END AS NUMERIC_SCALE, " +
                "CASE c.is_nullable WHEN 1 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE FROM sys_columns c JOIN sysobjects o ON o.id = c.object_id",
        };
    }

    abstract class Fn : SqliteFunction
    {
        public static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        internal static bool Null(object v) => v == null || v is DBNull;
        internal static string Date(DateTime d) => d.ToString(Session.DateFormat, Inv);

        static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
            "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy HH:mm", "MM/dd/yyyy", "MM/dd/yyyy HH:mm:ss", "dd/MM/yyyy", "dd-MM-yyyy", "yyyy.MM.dd", "HH:mm:ss" }; // us_english: mdy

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
            // With no length in the type the result is not cut here. In SQL Server, CONVERT to
            // char or varchar with no length keeps at most 30 characters.
            int len = -1;
            var m = System.Text.RegularExpressions.Regex.Match(t, @"\((\d+)");
            if (m.Success) len = int.Parse(m.Groups[1].Value);
            if (t.Contains("char") || t.Contains("text"))
            {
                string s;
                if (v is string vs && !Session.IsDate(vs) || v is long || v is byte[]) s = v is byte[] b ? System.Text.Encoding.Unicode.GetString(b) : Convert.ToString(v, Inv);
                else if (v is double dbl) s = dbl.ToString("0.0#####", Inv);
                else if (style < 0) s = Convert.ToString(v, Inv);
                else s = DateStyle(ToDate(v), style);
                return len > 0 && s.Length > len ? s.Substring(0, len) : s;
            }
            if (t == "timestamp" || t == "rowversion" || t.Contains("int") && v is byte[])
                return v is byte[] rv ? rv.Aggregate(0L, (acc, b) => (acc << 8) | b) : (object)Convert.ToInt64(v, Inv);
            if (t.Contains("uniqueidentifier")) return new Guid(Convert.ToString(v, Inv)).ToString().ToUpperInvariant();
            if (t.Contains("date") || t.Contains("time"))
            {
                var d = ToDate(v);
                return Date(t == "date" ? d.Date : d);
            }
            if (t.Contains("binary") || t.Contains("image")) return v is string bs ? System.Text.Encoding.Unicode.GetBytes(bs) : v;
            if (!IsNumber(v, out double n)) throw new FormatException($"Conversion failed when converting the value '{v}' to data type {type}.");
            // A string such as '1.5' is parsed and then truncated to 1 for an int target. SQL
            // Server raises a conversion error for a non-integer string.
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
                // Any style not listed, including 9 and 109, falls back to the style 0 form here.
                // SQL Server gives those styles their own formats with seconds and milliseconds,
                // and rejects styles it does not define.
                default: return d.ToString("MMM ", Inv) + d.Day.ToString(Inv).PadLeft(2) + d.ToString(" yyyy ", Inv) + d.ToString("h:mmtt", Inv).PadLeft(7);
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

    [SqliteFunction(Name = "serverproperty", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class ServerPropertyFn : Fn
    {
        public override object Invoke(object[] a)
        {
            switch (Convert.ToString(a[0], Inv).ToLowerInvariant())
            {
                case "machinename": return Environment.MachineName;
                // servername and productversion are fixed strings here. SQL Server reports its own
                // instance name and build.
                case "servername": return "127.0.0.1";
                case "productversion": return "16.0.4000.0";
                case "edition": return "Developer Edition (SQL Server stand-in)";
                default: return null;
            }
        }
    }

    [SqliteFunction(Name = "newid", Arguments = 0, FuncType = FunctionType.Scalar)]
    sealed class NewIdFn : Fn { public override object Invoke(object[] a) => Guid.NewGuid().ToString().ToUpperInvariant(); }

    [SqliteFunction(Name = "tsql_convert", Arguments = -1, FuncType = FunctionType.Scalar)]
    sealed class ConvertFn : Fn { public override object Invoke(object[] a) => Convert_(a[0], (string)a[1], a.Length > 2 && !Null(a[2]) ? Convert.ToInt32(a[2]) : -1); }

    [SqliteFunction(Name = "tsql_add", Arguments = -1, FuncType = FunctionType.Scalar)]
    sealed class AddFn : Fn
    {
        public override object Invoke(object[] args)
        {
            object r = args[0];
            for (int k = 1; k < args.Length; k++) r = Add(new[] { r, args[k] });
            return r;
        }

        static object Add(object[] a)
        {
            if (Null(a[0]) || Null(a[1])) return null;
            if (a[0] is string s0 && a[1] is string s1) return s0 + s1;
            if (a[0] is byte[] b0 && a[1] is byte[] b1) return b0.Concat(b1).ToArray();
            if (a[0] is string d && Session.IsDate(d) && IsNumber(a[1], out double days)) return Date(ToDate(d).AddDays(days));
            if (IsNumber(a[0], out double x) && IsNumber(a[1], out double y))
                return a[0] is long l0 && a[1] is long l1 ? (object)(l0 + l1) : x + y;
            // Here a non-numeric string added to a number is concatenated. SQL Server converts the
            // string to the number's type by data type precedence and raises a conversion error.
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
                // Week and weekday numbering is fixed Sunday-first, the us_english DATEFIRST 7.
                // SQL Server shifts both with SET DATEFIRST.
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

    /// <summary>
    /// Only what double parsing accepts counts as numeric, so '$' or '1,000' give 0 here. SQL
    /// Server's ISNUMERIC returns 1 for currency symbols and such separators.
    /// </summary>
    [SqliteFunction(Name = "tsql_isnumeric", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class IsNumericFn : Fn { public override object Invoke(object[] a) => IsNumber(a[0], out _) ? 1L : 0L; }

    [SqliteFunction(Name = "tsql_objname", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class ObjNameFn : Fn { public override object Invoke(object[] a) => Null(a[0]) ? null : Session.ObjName(Convert.ToString(a[0], Inv)); }

    [SqliteFunction(Name = "tsql_objid", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class ObjIdFn : Fn
    {
        public override object Invoke(object[] a)
        {
            // The id is a hash of the lower-cased name, masked to 30 bits plus 1000. An object
            // therefore keeps its id when dropped and re-created, and a name with no object still
            // gets an id. SQL Server assigns ids when objects are created.
            uint h = 2166136261;
            foreach (char c in Convert.ToString(a[0], Inv).ToLowerInvariant()) h = (h ^ c) * 16777619;
            return (long)(h & 0x3FFFFFFF) + 1000;
        }
    }

    // sys.columns facts from a declared SQLite column type such as "nvarchar(50)" or "decimal(18,2)".
    abstract class TypeFn : Fn
    {
        internal static readonly (string name, int id, int len)[] Types = { ("bigint", 127, 8), ("smallint", 52, 2), ("tinyint", 48, 1), ("int", 56, 4), ("bit", 104, 1),
            ("money", 60, 8), ("decimal", 106, 17), ("numeric", 108, 17), ("float", 62, 8), ("real", 59, 4), ("datetime2", 42, 8), ("datetime", 61, 8), ("smalldatetime", 58, 4),
            ("date", 40, 3), ("time", 41, 5), ("uniqueidentifier", 36, 16), ("nvarchar", 231, 2), ("varchar", 167, 1), ("nchar", 239, 2), ("char", 175, 1), ("ntext", 99, 16),
            ("text", 35, 16), ("varbinary", 165, 1), ("binary", 173, 1), ("image", 34, 16), ("xml", 241, -1), ("sysname", 231, 2), ("rowversion", 189, 8), ("timestamp", 189, 8) };
        internal static (string name, int id, int len) Of(object decl)
        {
            var t = Convert.ToString(decl, Inv).ToLowerInvariant();
            foreach (var x in Types) if (t.StartsWith(x.name)) return x;
            return ("nvarchar", 231, 2);
        }
        internal static int[] Args(object decl) =>
            System.Text.RegularExpressions.Regex.Matches(Convert.ToString(decl, Inv), @"\d+").Cast<System.Text.RegularExpressions.Match>().Select(m => int.Parse(m.Value)).ToArray();
    }

    [SqliteFunction(Name = "tsql_typeid", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class TypeIdFn : TypeFn { public override object Invoke(object[] a) => (long)Of(a[0]).id; }

    [SqliteFunction(Name = "type_name", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class TypeNameFn : TypeFn { public override object Invoke(object[] a) => Types.Where(x => x.id == Convert.ToInt32(a[0])).Select(x => x.name).FirstOrDefault(); }

    [SqliteFunction(Name = "tsql_typelen", Arguments = 1, FuncType = FunctionType.Scalar)]
    sealed class TypeLenFn : TypeFn
    {
        public override object Invoke(object[] a)
        {
            var t = Of(a[0]); var n = Args(a[0]);
            if (t.name.EndsWith("char") || t.name.EndsWith("binary")) return n.Length == 0 ? (long)(30 * t.len) : n[0] > 8000 ? -1L : (long)(n[0] * t.len);
            return (long)t.len;
        }
    }

    [SqliteFunction(Name = "tsql_typeprec", Arguments = 2, FuncType = FunctionType.Scalar)]
    sealed class TypePrecFn : TypeFn
    {
        public override object Invoke(object[] a)
        {
            var t = Of(a[0]); var n = Args(a[0]); bool scale = Convert.ToInt32(a[1]) == 1;
            if (t.name == "decimal" || t.name == "numeric") return scale ? (n.Length > 1 ? n[1] : 0L) : (n.Length > 0 ? n[0] : 18L);
            // Types not named below report precision 0, and only money has a nonzero scale outside
            // decimal and numeric. SQL Server's sys.columns gives real precision 24, date
            // precision 10, and datetime scale 3.
            if (scale) return t.name == "money" ? 4L : 0L;
            switch (t.name) { case "bigint": return 19L; case "int": return 10L; case "smallint": return 5L; case "tinyint": return 3L; case "bit": return 1L; case "float": return 53L; case "money": return 19L; case "datetime": return 23L; default: return 0L; }
        }
    }

    // STRING_AGG(value, separator) WITHIN GROUP (ORDER BY key [DESC], ...): tsql_string_agg(value, separator, key, desc, ...)
    [SqliteFunction(Name = "tsql_string_agg", Arguments = -1, FuncType = FunctionType.Aggregate)]
    sealed class StringAggFn : Fn
    {
        public override void Step(object[] a, int step, ref object ctx)
        {
            var list = (System.Collections.Generic.List<object[]>)(ctx ?? (ctx = new System.Collections.Generic.List<object[]>()));
            if (!Null(a[0])) list.Add((object[])a.Clone());
        }
        public override object Final(object ctx)
        {
            var list = (System.Collections.Generic.List<object[]>)ctx;
            if (list == null || list.Count == 0) return null;
            var sorted = list.ToList();
            sorted.Sort((x, y) =>
            {
                for (int k = 2; k + 1 < x.Length; k += 2)
                {
                    int c = System.Collections.Comparer.DefaultInvariant.Compare(Null(x[k]) ? null : x[k], Null(y[k]) ? null : y[k]);
                    if (c != 0) return Convert.ToInt64(x[k + 1]) != 0 ? -c : c;
                }
                return list.IndexOf(x) - list.IndexOf(y);
            });
            return string.Join(Convert.ToString(list[0][1], Inv), sorted.Select(x => Convert.ToString(x[0], Inv)));
        }
    }

    [SqliteFunction(Name = "tsql_udf", Arguments = -1, FuncType = FunctionType.Scalar)]
    sealed class UdfFn : Fn { public override object Invoke(object[] a) => Session.Current.CallFunction(Convert.ToString(a[0], Inv), a.Skip(1).ToArray()); }
}
