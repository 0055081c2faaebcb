// SQL Server stand-in: one client connection of Microsoft SQL Server. Runs T-SQL batches, RPCs and transactions
// against one SQLite file per database (Mono.Data.Sqlite), keeping variables, stored procedures and functions.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    public sealed partial class Session
    {
        public static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;
        public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";
        static int nextId;
        static readonly bool Trace = Environment.GetEnvironmentVariable("SQLSTANDIN_TRACE") == "1";

        readonly Server server;
        readonly string loginDb;
        readonly int id = System.Threading.Interlocked.Increment(ref nextId);
        Dictionary<string, object> vars = new Dictionary<string, object>();
        bool nocount;
        long rowcount;
        SqliteConnection txConn;
        int txLevel;
        SqlError lastError;

        public string Database { get; private set; }
        public long TransactionId => id;

        public Session(Server server, string database)
        {
            this.server = server;
            lock (server.Lock) Conn(database);
            Database = loginDb = database;
        }

        SqliteConnection Conn() => Conn(Database);

        SqliteConnection Conn(string db)
        {
            if (!server.Dbs.TryGetValue(db, out var c))
            {
                string file = DbFile(db);
                if (!File.Exists(file))
                {
                    if (!db.Equals("master", StringComparison.OrdinalIgnoreCase))
                        throw new SqlError($"Cannot open database \"{db}\" requested by the login. The login failed.", 4060, 11);
                    SqliteConnection.CreateFile(file);
                }
                c = new SqliteConnection("Data Source=" + file + ";Version=3;DateTimeFormat=ISO8601");
                c.Open();
                foreach (var sql in Catalog.Setup) Run(c, sql);
                server.Dbs[db] = c;
            }
            return c;
        }

        // The database's file, found without regard to case (names keep the case CREATE DATABASE gave them).
        string DbFile(string db) =>
            Directory.GetFiles(server.DataDir, "*.sqlite").FirstOrDefault(f => Path.GetFileNameWithoutExtension(f).Equals(db, StringComparison.OrdinalIgnoreCase))
            ?? Path.Combine(server.DataDir, db + ".sqlite");

        static void Run(SqliteConnection c, string sql)
        {
            using (var cmd = c.CreateCommand()) { cmd.CommandText = sql; cmd.ExecuteNonQuery(); }
        }

        // ---- requests ----

        public void Batch(string sql, IOutput o)
        {
            Current = this;
            // GO is split off here, as sqlcmd and SSMS do on the client side; SQL Server itself
            // does not know GO and reports a syntax error for it.
            foreach (var part in Regex.Split(sql, @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                if (part.Trim().Length > 0) { vars = new Dictionary<string, object>(); RunBatch(part, o); } // variables live for one batch
        }

        void RunBatch(string sql, IOutput o)
        {
            var stmts = Parser.Parse(Lexer.Lex(sql));
            try
            {
                // Any SqlError thrown by a statement leaves this loop and ends the whole batch
                // here. SQL Server goes on with the next statement after many statement-level
                // errors, such as a constraint violation.
                for (int k = 0; k < stmts.Count; k++)
                {
                    // A batch may start with a bare procedure name.
                    if (k == 0 && stmts[k] is Simple s && s.T[0].IsName && !IsKeyword(s.T[0].Text)) { Exec(s.T, 0, o); continue; }
                    Exec(stmts[k], o);
                }
            }
            catch (ReturnSignal) { }
        }

        static bool IsKeyword(string w) => Keywords.Contains(w) || Parser.Starters.Contains(w);

        /// <summary>Runs an RPC; returns the procedure's RETURN value.</summary>
        public int Rpc(string proc, List<RpcParam> ps, IOutput o)
        {
            Current = this;
            var args = ps.Select(p => new Arg { Name = p.Name.Length > 0 ? p.Name.ToLowerInvariant() : null, Value = p.Value, Output = p.Output }).ToList();
            var status = Call(proc, args, o);
            for (int k = 0; k < ps.Count; k++) if (ps[k].Output) ps[k].Value = args[k].Value;
            return Convert.ToInt32(status ?? 0);
        }

        public void Begin()
        {
            if (txLevel++ > 0) return;
            txConn = Conn();
            Run(txConn, "SAVEPOINT s" + id);
        }

        public void Commit()
        {
            if (txLevel == 0) throw new SqlError("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902);
            if (--txLevel > 0) return;
            try { Run(txConn, "RELEASE s" + id); } catch (SqliteException) { }
            txConn = null;
        }

        public void Rollback()
        {
            if (txLevel == 0) throw new SqlError("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903);
            txLevel = 0;
            try { Run(txConn, "ROLLBACK TO s" + id); Run(txConn, "RELEASE s" + id); } catch (SqliteException) { }
            txConn = null;
        }

        public void Reset()
        {
            lock (server.Lock) { if (txLevel > 0) Rollback(); }
            Database = loginDb; vars.Clear(); nocount = false;
        }

        public void Close() => Reset();

        // ---- statements ----

        sealed class ReturnSignal : Exception { public object Value; }
        sealed class BreakSignal : Exception { public bool Continue; }

        void Exec(Stmt st, IOutput o)
        {
            switch (st)
            {
                case Block b: foreach (var s in b.Body) Exec(s, o); break;
                case IfStmt f:
                    if (Cond(f.Cond)) Exec(f.Then, o);
                    else if (f.Else != null) Exec(f.Else, o);
                    break;
                case WhileStmt w:
                    while (Cond(w.Cond))
                    {
                        try { Exec(w.Body, o); }
                        catch (BreakSignal b) { if (!b.Continue) break; }
                    }
                    break;
                case TryStmt t:
                    try { Exec(t.Try, o); }
                    catch (Exception e) when (!(e is ReturnSignal || e is BreakSignal))
                    {
                        lastError = e as SqlError ?? new SqlError(e.Message);
                        Exec(t.Catch, o);
                    }
                    break;
                case Simple s: ExecSimple(s.T, o); break;
            }
        }

        // (SELECT ...) UNION (SELECT ...) ORDER BY ...: SQLite takes the members of a compound SELECT without parentheses.
        static List<Tok> Unparen(List<Tok> t)
        {
            var r = new List<Tok>(); var drop = new Stack<bool>();
            for (int k = 0; k < t.Count; k++)
            {
                if (t[k].Is("(")) { bool member = drop.Count == 0 && k + 1 < t.Count && t[k + 1].Is("select"); drop.Push(member); if (member) continue; }
                else if (t[k].Is(")") && drop.Count > 0 && drop.Pop()) continue;
                r.Add(t[k]);
            }
            return r;
        }

        bool Cond(List<Tok> cond) => Convert.ToInt64(Scalar("SELECT CASE WHEN " + Translate(cond) + " THEN 1 ELSE 0 END") ?? 0L) != 0;

        void ExecSimple(List<Tok> t, IOutput o)
        {
            string w0 = t[0].Text.ToLowerInvariant(), w1 = t.Count > 1 ? t[1].Text.ToLowerInvariant() : "";
            switch (w0)
            {
                case "select": case "with": Select(t, o); return;
                case "(": Select(Unparen(t), o); return;
                case "insert": case "update": case "delete": case "merge": Dml(t, o); return;
                case "declare": Declare(t); return;
                case "set": Set(t); return;
                case "exec": case "execute": Exec(t, 1, o); return;
                case "use": { var old = Database; Use(t[1].Text); o.Database(Database, old); return; }
                case "print": o.Message(Convert.ToString(Eval(t.Skip(1).ToList()), Invariant)); return;
                case "return": throw new ReturnSignal { Value = t.Count > 1 ? Eval(t.Skip(1).ToList()) : 0 };
                case "break": throw new BreakSignal();
                case "continue": throw new BreakSignal { Continue = true };
                case "raiserror": RaisError(t, o); return;
                case "throw":
                    // A bare THROW here rethrows the last error any CATCH caught, even after that
                    // CATCH block has ended. SQL Server accepts a bare THROW only inside a CATCH
                    // block.
                    if (t.Count == 1) throw lastError ?? new SqlError("THROW without a caught error");
                    var a = Args(Tree(t.Skip(1).ToList())).Select(x => Scalar("SELECT " + Text(Rewrite(x)))).ToList();
                    throw new SqlError(Convert.ToString(a[1], Invariant), Convert.ToInt32(a[0]));
                case "begin": Begin(); return;
                case "commit": Commit(); return;
                // Any savepoint name after ROLLBACK is ignored here, and the whole transaction is
                // undone. SQL Server's ROLLBACK TRANSACTION with a savepoint name undoes only the
                // work done after that savepoint.
                case "rollback": Rollback(); return;
                case "grant": case "deny": case "revoke": return; // every login may do everything
                case "truncate": NonQuery("DELETE FROM " + Translate(t.Skip(2).ToList())); return;
                case "create": case "alter": case "drop": Ddl(t, w0, w1, o); return;
            }
            throw new SqlError($"Incorrect syntax near '{t[0].Text}'.", 102, 15);
        }

        // ---- SQLite access ----

        SqliteCommand Command(string sql)
        {
            var cmd = Conn().CreateCommand();
            cmd.CommandText = sql;
            if (Trace) Console.Error.WriteLine("[sqlite] " + sql);
            foreach (var v in vars) cmd.Parameters.Add(new SqliteParameter(v.Key, ToSqlite(v.Value)));
            cmd.Parameters.Add(new SqliteParameter("@__rowcount", rowcount));
            cmd.Parameters.Add(new SqliteParameter("@__trancount", (long)txLevel));
            cmd.Parameters.Add(new SqliteParameter("@__spid", (long)id));
            // @@VERSION and @@SERVERNAME are fixed strings in this stub. SQL Server reports its
            // real version text and instance name.
            cmd.Parameters.Add(new SqliteParameter("@__version", "Microsoft SQL Server stand-in 16.0"));
            cmd.Parameters.Add(new SqliteParameter("@__servername", "127.0.0.1"));
            return cmd;
        }

        public static object ToSqlite(object v)
        {
            switch (v)
            {
                case null: return DBNull.Value;
                case DateTime d: return d.ToString(DateFormat, Invariant);
                case Guid g: return g.ToString("D").ToUpperInvariant();
                case bool b: return b ? 1L : 0L;
                case decimal m: return (double)m;
                case byte _: case short _: case int _: return Convert.ToInt64(v);
                case float f: return (double)f;
                default: return v;
            }
        }

        long NonQuery(string sql)
        {
            using (var cmd = Command(sql))
                try { return cmd.ExecuteNonQuery(); }
                catch (SqliteException e) { throw Error(e); }
        }

        object Scalar(string sql)
        {
            var r = Query(sql, null);
            return r.rows.Count > 0 && r.cols.Count > 0 ? r.rows[0][0] : null;
        }

        object Eval(List<Tok> expr) => Scalar("SELECT " + Translate(expr));

        (List<Column> cols, List<object[]> rows) Query(string sql, List<Column> hints)
        {
            using (var cmd = Command(sql))
            {
                try
                {
                    using (var rd = cmd.ExecuteReader())
                    {
                        var rows = new List<object[]>();
                        var decl = new string[rd.FieldCount];
                        while (rd.Read())
                        {
                            var row = new object[rd.FieldCount];
                            for (int k = 0; k < row.Length; k++) { row[k] = rd.IsDBNull(k) ? null : Value(rd, k); decl[k] = decl[k] ?? DeclType(rd, k); }
                            rows.Add(row);
                        }
                        var cols = new List<Column>();
                        for (int k = 0; k < rd.FieldCount; k++)
                        {
                            // a hint gives the type (if Known) and an empty name for an unnamed expression
                            var h = hints != null && k < hints.Count ? hints[k] : null;
                            string name = h?.Name ?? rd.GetName(k);
                            var c = h != null && h.Known ? new Column(name, h.Type, h.Scale) : TypeOf(name, decl[k] ?? DeclType(rd, k), rows.Select(r => r[k]));
                            foreach (var r in rows) r[k] = Coerce(c, r[k]);
                            cols.Add(c);
                        }
                        return (cols, rows);
                    }
                }
                catch (SqliteException e) { throw Error(e); }
            }
        }

        // Mono.Data.Sqlite converts by declared type (datetime, uniqueidentifier, ...); a value it cannot convert comes as stored.
        static object Value(SqliteDataReader rd, int k)
        {
            try { return rd.GetValue(k); }
            catch (FormatException)
            {
                try { return rd.GetString(k); }
                catch (InvalidCastException) { return rd.GetDouble(k); }
            }
        }

        static string DeclType(SqliteDataReader rd, int k) { try { return rd.GetDataTypeName(k); } catch (Exception) { return null; } }

        Exception Error(SqliteException e)
        {
            var m = Regex.Match(e.Message, @"no such (table|column|function): (\S+)");
            if (m.Success && m.Groups[1].Value == "table") return new SqlError($"Invalid object name '{m.Groups[2].Value}'.", 208);
            if (m.Success && m.Groups[1].Value == "column") return new SqlError($"Invalid column name '{m.Groups[2].Value}'.", 207);
            if (e.Message.Contains("UNIQUE constraint failed") || e.Message.Contains("PRIMARY KEY")) return new SqlError("Violation of PRIMARY KEY or UNIQUE KEY constraint. " + e.Message, 2627, 14);
            m = Regex.Match(e.Message, @"(table|index|view) (\S+) already exists");
            if (m.Success) return new SqlError($"There is already an object named '{m.Groups[2].Value}' in the database.", 2714);
            if (e.Message.Contains("NOT NULL constraint failed")) return new SqlError("Cannot insert the value NULL into column. " + e.Message, 515);
            return new SqlError(e.Message.Replace(Environment.NewLine, " "));
        }

        // ---- result typing ----

        public static Column TypeOf(string name, string decl, IEnumerable<object> values)
        {
            var d = (decl ?? "").ToLowerInvariant();
            var m = Regex.Match(d, @"\((\d+)\s*(?:,\s*(\d+))?\)");
            long len = m.Success ? long.Parse(m.Groups[1].Value) : 0;
            byte scale = m.Success && m.Groups[2].Success ? byte.Parse(m.Groups[2].Value) : (byte)0;
            if (d.Contains("uniqueidentifier") || d == "guid") return new Column(name, ColType.Guid);
            if (d.Contains("date") || d.Contains("time") && !d.Contains("timestamp")) return new Column(name, ColType.DateTime);
            if (d.Contains("bigint")) return new Column(name, ColType.BigInt);
            if (d.Contains("smallint")) return new Column(name, ColType.SmallInt);
            if (d.Contains("tinyint")) return new Column(name, ColType.TinyInt);
            if (d.Contains("int")) return new Column(name, ColType.Int);
            if (d.Contains("bit") || d == "boolean") return new Column(name, ColType.Bit);
            if (d.Contains("money")) return new Column(name, ColType.Money);
            if (d.Contains("decimal") || d.Contains("numeric")) return new Column(name, ColType.Decimal, scale);
            if (d.Contains("float") || d.Contains("double")) return new Column(name, ColType.Float);
            if (d == "real") return new Column(name, ColType.Real);
            if (d.Contains("binary") || d.Contains("image") || d.Contains("blob") || d.Contains("timestamp") || d.Contains("rowversion"))
                return new Column(name, len > 0 && len <= 8000 && !d.Contains("image") ? ColType.VarBinary : ColType.VarBinaryMax);
            if (d.Contains("char") || d.Contains("text") || d.Contains("xml"))
                return new Column(name, len > 0 && len <= 4000 && !d.Contains("text") && !d.Contains("xml") && !values.Any(v => v is string s && s.Length > 4000) ? ColType.NVarChar : ColType.NVarCharMax);
            // no declared type (an expression): go by the values
            var vs = values.Where(v => v != null).ToList();
            if (vs.Count == 0) return new Column(name, ColType.Int);
            if (vs.All(v => v is long || v is int)) return new Column(name, vs.All(v => Convert.ToInt64(v) >= int.MinValue && Convert.ToInt64(v) <= int.MaxValue) ? ColType.Int : ColType.BigInt);
            if (vs.All(v => v is double || v is long)) return new Column(name, ColType.Float);
            if (vs.All(v => v is byte[])) return new Column(name, ColType.VarBinaryMax);
            if (vs.All(v => v is DateTime || v is string s && IsDate(s))) return new Column(name, ColType.DateTime);
            if (vs.All(v => v is Guid)) return new Column(name, ColType.Guid);
            return new Column(name, vs.Any(v => Convert.ToString(v, Invariant).Length > 4000) ? ColType.NVarCharMax : ColType.NVarChar);
        }

        static readonly Regex DateText = new Regex(@"^\d{4}-\d\d-\d\d[ T]\d\d:\d\d(:\d\d(\.\d+)?)?$");
        public static bool IsDate(string s) => DateText.IsMatch(s);

        internal static object Coerce(Column c, object v)
        {
            if (v == null) return null;
            try
            {
                switch (c.Type)
                {
                    case ColType.DateTime: return v is DateTime ? v : v is string s ? DateTime.Parse(s, Invariant) : DateTime.FromOADate(Convert.ToDouble(v) - 2);
                    case ColType.Guid: return v is Guid ? v : v is byte[] b ? new Guid(b) : new Guid(Convert.ToString(v, Invariant));
                    case ColType.Bit: return v is string bs ? bs != "0" && !bs.Equals("false", StringComparison.OrdinalIgnoreCase) : Convert.ToBoolean(v);
                    case ColType.Decimal: case ColType.Money: return v is string ds ? decimal.Parse(ds, NumberStyles.Float, Invariant) : Convert.ToDecimal(v);
                    case ColType.Int: case ColType.BigInt: case ColType.SmallInt: case ColType.TinyInt:
                        return v is string ns ? (object)long.Parse(ns, Invariant) : v is double dd ? (long)dd : v;
                    case ColType.Float: case ColType.Real: return v is string fs ? double.Parse(fs, Invariant) : Convert.ToDouble(v);
                    case ColType.VarBinary: case ColType.VarBinaryMax: // a rowversion is kept as a number
                        return v is long rv ? BitConverter.GetBytes(rv).Reverse().ToArray() : v;
                    case ColType.NVarChar: case ColType.NVarCharMax:
                        return v is DateTime dt ? dt.ToString(DateFormat, Invariant) : v is Guid g ? g.ToString().ToUpperInvariant() : v is byte[] ? v : Convert.ToString(v, Invariant);
                    default: return v;
                }
            }
            catch (FormatException) { throw new SqlError($"Conversion failed when converting the value '{v}' to data type {c.Type}.", 245); }
        }
    }
}
