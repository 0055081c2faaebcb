// SQL Server stand-in: the T-SQL statements of Microsoft SQL Server that SQLite lacks or spells otherwise
// (SELECT @v =, DECLARE/SET, EXEC, CREATE PROCEDURE/FUNCTION/TABLE/DATABASE, USE, RAISERROR) and the SELECT result typing.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    public sealed class Arg { public string Name; public object Value; public bool Output; public string OutVar; }

    public sealed partial class Session
    {
        void Select(List<Tok> t, IOutput o)
        {
            var seq = Tree(t);
            var applied = Materialize(seq);
            try { Select(seq, o); }
            finally { foreach (var table in applied) Run(Conn(), $"DROP TABLE IF EXISTS temp.\"{table}\""); }
        }

        static int applyCount;

        // A function's rows as its SELECT returns them, and the SQL Server type of a column as the temp table declares it.
        sealed class Capture : IOutput
        {
            public List<Column> cols = new List<Column>();
            public List<object[]> rows = new List<object[]>();
            public void Rows(IList<Column> columns, IList<object[]> r) { cols = columns.ToList(); rows = r.ToList(); }
            public void Count(long count, bool select) { }
            public void Message(string text) { }
            public void Database(string now, string old) { }
        }

        static string Decl(Column c)
        {
            switch (c.Type)
            {
                case ColType.Decimal: return "decimal(38," + c.Scale + ")";
                case ColType.NVarChar: return "nvarchar(4000)";
                case ColType.NVarCharMax: return "nvarchar(max)";
                case ColType.VarBinary: return "varbinary(8000)";
                case ColType.VarBinaryMax: return "varbinary(max)";
                case ColType.Guid: return "uniqueidentifier";
                default: return c.Type.ToString().ToLowerInvariant();
            }
        }

        // Inline table-valued functions (CROSS/OUTER APPLY dbo.f(a, b) or FROM dbo.f(...)): SQLite has no lateral joins, so the
        // function's rows for each distinct argument tuple go into a temp table that the query joins on the arguments.
        List<string> Materialize(List<Node> seq)
        {
            var made = new List<string>();
            for (int k = 0; k < seq.Count; k++)
            {
                bool apply = k + 1 < seq.Count && (seq[k].Is("cross") || seq[k].Is("outer")) && seq[k + 1].Is("apply");
                bool from = seq[k].Is("from") || seq[k].Is("join");
                if (!apply && !from) continue;
                int f = k + (apply ? 2 : 1);
                if (f + 2 < seq.Count && seq[f].T.Is("dbo") && seq[f + 1].Is(".")) f += 2;
                if (f + 1 >= seq.Count || !seq[f + 1].Paren || Routine(ObjName(seq[f].T.Text))?.type != "IF") continue;
                var args = Args(seq[f + 1].Kids).Where(a => a.Count > 0).ToList();
                int end = f + 2;
                Node alias = null;
                if (end < seq.Count && seq[end].Is("as")) end++;
                if (end < seq.Count && seq[end].T.IsName && !seq[end].Group && !Keywords.Contains(seq[end].T.Text)) alias = seq[end++];
                string table = "__apply" + System.Threading.Interlocked.Increment(ref applyCount);
                var tuples = !apply ? new List<object[]> { args.Select(a => Scalar("SELECT " + Text(Rewrite(a)))).ToArray() }
                    : args.Count == 0 ? new List<object[]> { new object[0] }
                    : Query("SELECT DISTINCT " + Text(Rewrite(Join(args))) + " " + Text(Rewrite(seq.GetRange(seq.FindIndex(n => n.Is("from")), k - seq.FindIndex(n => n.Is("from"))))), null).rows;
                var fn = Routine(ObjName(seq[f].T.Text)).Value;
                var body = Lexer.Lex(fn.body).SkipWhile(x => x.Is("return")).ToList();
                if (body.Count > 1 && body[0].Is("(") && body[body.Count - 1].Is(")")) body = body.Skip(1).Take(body.Count - 2).ToList();
                bool created = false;
                foreach (var tuple in tuples)
                {
                    var saved = vars;
                    vars = Bind(fn.parms, tuple.Select(v => new Arg { Value = v }).ToList(), seq[f].T.Text);
                    var res = new Capture();
                    Select(body, res); // typed as a SELECT of its own (CONVERT/CAST, aggregates)
                    vars = saved;
                    if (!created)
                    {
                        Run(Conn(), $"CREATE TEMP TABLE \"{table}\" ({string.Join(", ", Enumerable.Range(0, apply ? tuple.Length : 0).Select(i => "p" + i).Concat(res.cols.Select(c => "\"" + c.Name + "\" " + Decl(c))))})");
                        made.Add(table); created = true;
                    }
                    foreach (var row in res.rows)
                    {
                        var values = (apply ? tuple : new object[0]).Concat(row).ToList();
                        using (var cmd = Command($"INSERT INTO temp.\"{table}\" VALUES ({string.Join(", ", values.Select((_, i) => "@__v" + i))})"))
                        {
                            for (int i = 0; i < values.Count; i++) cmd.Parameters.Add(new SqliteParameter("@__v" + i, ToSqlite(values[i])));
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                if (!created) Run(Conn(), $"CREATE TEMP TABLE \"{table}\" ({string.Join(", ", Enumerable.Range(0, Math.Max(args.Count, 1)).Select(i => "p" + i))})");
                if (!created) made.Add(table);
                alias = alias ?? new Node(new Tok(K.Name, seq[f].T.Text));
                var repl = new List<Node>();
                if (apply) repl.Add(Word(seq[k].Is("outer") ? "LEFT JOIN" : "JOIN")); else repl.Add(seq[k]);
                repl.Add(new Node(new Tok(K.Name, table))); repl.Add(alias);
                if (apply)
                {
                    repl.Add(Word("ON 1 = 1"));
                    for (int i = 0; i < args.Count; i++) { repl.Add(Word("AND")); repl.Add(alias); repl.Add(Op(".")); repl.Add(Word("p" + i)); repl.Add(Word("IS")); repl.Add(ParenOf(args[i])); }
                }
                seq.RemoveRange(k, end - k);
                seq.InsertRange(k, repl);
            }
            return made;
        }

        void Select(List<Node> seq, IOutput o)
        {
            int first = seq.FindIndex(n => n.Is("select"));
            int start = first + 1;
            while (start < seq.Count && (seq[start].Is("distinct") || seq[start].Is("all"))) start++;
            if (start < seq.Count && seq[start].Is("top")) start += 2;
            int end = start;
            while (end < seq.Count && !(seq[end].Is("from") || seq[end].Is("into") || seq[end].Is("where") || seq[end].Is("union") || seq[end].Is("order")
                || seq[end].Is("group") && !seq[end - 1].Is("within"))) end++;
            var items = Args(seq.GetRange(start, end - start));

            // SELECT ... INTO table FROM ...
            if (end < seq.Count && seq[end].Is("into") && first == 0)
            {
                var target = seq[end + 1];
                bool temp = target.T.Text.StartsWith("#");
                seq.RemoveRange(end, 2);
                // No row count goes to the output here, while SQL Server reports the number of
                // rows that SELECT INTO copied unless NOCOUNT is on.
                NonQuery($"CREATE {(temp ? "TEMP " : "")}TABLE {Text(new List<Node> { target })} AS " + Text(Rewrite(seq)));
                return;
            }
            // SELECT @a = expr, @b = expr FROM ...: assign from the last row
            if (first == 0 && items[0].Count > 2 && items[0][0].T.Kind == K.Var && items[0][1].Is("="))
            {
                var names = items.Select(i => i[0].T.Text).ToList();
                var exprs = items.Select(i => i.Skip(2).ToList()).ToList();
                seq.RemoveRange(start, end - start);
                seq.InsertRange(start, Join(exprs));
                var res = Query(Text(Rewrite(seq)), null);
                if (res.rows.Count > 0)
                    for (int k = 0; k < names.Count; k++) vars[names[k]] = res.rows[res.rows.Count - 1][k];
                rowcount = res.rows.Count;
                return;
            }
            List<Column> hints = null;
            if (first == 0 || seq[0].Is("with"))
            {
                // name = expr -> expr AS name; SQL Server leaves an expression without alias unnamed
                items = items.Select(i => i.Count > 2 && i[0].T.IsName && i[1].Is("=") ? i.Skip(2).Concat(new[] { Word("AS"), i[0] }).ToList() : i).ToList();
                seq.RemoveRange(start, end - start);
                seq.InsertRange(start, Join(items));
                hints = items.TakeWhile(i => !i.Any(n => n.Is("*"))).Select(i =>
                {
                    var h = Hint(i);
                    // a bare column (t.col) or an alias after an operand or AS
                    Node last = i[i.Count - 1], prev = i.Count > 1 ? i[i.Count - 2] : null;
                    bool named = i.All(n => !n.Group && (n.T.IsName || n.Is("."))) || prev != null && !last.Group
                        && (last.T.IsName && !Keywords.Contains(last.T.Text) || last.T.Kind == K.Str && prev.Is("as"))
                        && (prev.Is("as") || prev.Group || prev.T.Kind != K.Op);
                    if (h == null && !named) h = new Column("", ColType.Int) { Known = false };
                    if (h != null) h.Name = named ? null : "";
                    return h;
                }).ToList();
                AggregateHints(seq, start, items, hints);
            }
            var r = Query(Text(Rewrite(seq)), hints);
            rowcount = r.rows.Count;
            if (r.cols.Count > 0) o.Rows(r.cols, r.rows);
            o.Count(nocount ? -1 : r.rows.Count, true);
        }

        // SUM/MIN/MAX/AVG(column) of a decimal or money column is decimal/money in SQL Server, and so is the aggregate of a
        // product whose first factor is such a column (decimal * smallint is decimal); SQLite declares no type for an
        // aggregate, so the column's declared type is read from the same query with the bare (first) column in the aggregate's place.
        void AggregateHints(List<Node> seq, int start, List<List<Node>> items, List<Column> hints)
        {
            var agg = items.Take(hints.Count).Select(i => i.Count >= 2 && i[1].Paren && new[] { "sum", "min", "max", "avg" }.Contains(i[0].T.Text.ToLowerInvariant())
                && i[1].Kids.Count > 0 && !i[1].Kids[0].Is("*") && i[1].Kids.All(n => !n.Group && (n.T.IsName || n.Is(".") || n.Is("*")))).ToList();
            if (!agg.Contains(true)) return;
            var probe = new List<Node>(seq);
            probe.RemoveRange(start, Join(items).Count);
            probe.InsertRange(start, Join(items.Select((i, k) => k < agg.Count && agg[k] ? i[1].Kids.TakeWhile(n => !n.Is("*")).ToList() : i).ToList()));
            // a compound SELECT declares no column types: its first member is probed
            int member = probe.FindIndex(start, n => n.Is("union") || n.Is("except") || n.Is("intersect"));
            if (member > 0) probe.RemoveRange(member, probe.Count - member);
            try
            {
                using (var cmd = Command("SELECT * FROM (" + Text(Rewrite(probe)) + ") LIMIT 0"))
                using (var rd = cmd.ExecuteReader())
                    for (int k = 0; k < agg.Count; k++)
                    {
                        var c = agg[k] ? TypeOf(null, DeclType(rd, k), new object[0]) : null;
                        if (c != null && (c.Type == ColType.Decimal || c.Type == ColType.Money)) hints[k] = new Column(hints[k]?.Name, c.Type, c.Scale);
                    }
            }
            catch (SqliteException) { }
        }

        // The column type a select item has in SQL Server where SQLite cannot tell (no declared column behind it).
        static Column Hint(List<Node> item)
        {
            if (item.Count == 0 || item[0].Is("*") || item.Count > 1 && item[item.Count - 1].Is("*")) return null;
            var f = item[0].T;
            // only a call standing alone: f(...) [[AS] alias]
            if (item.Count < 2 || !item[1].Paren || item.Count > 4 || item.Count == 4 && !item[2].Is("as") || item.Count == 3 && !item[2].T.IsName && item[2].T.Kind != K.Str) return null;
            switch (f.Text.ToLowerInvariant())
            {
                case "cast": case "try_cast":
                {
                    var kids = item[1].Kids; int k = kids.FindLastIndex(x => x.Is("as"));
                    return TypeOf(null, TypeText(kids.Skip(k + 1).ToList()), new object[0]);
                }
                case "convert": case "try_convert": return TypeOf(null, TypeText(Args(item[1].Kids)[0]), new object[0]);
                case "scope_identity": return new Column(null, ColType.Decimal);
                case "count": return new Column(null, ColType.Int);
                case "count_big": return new Column(null, ColType.BigInt);
                case "getdate": case "getutcdate": case "sysdatetime": case "dateadd": return new Column(null, ColType.DateTime);
                case "newid": return new Column(null, ColType.Guid);
                default: return null;
            }
        }

        void Dml(List<Tok> t, IOutput o)
        {
            var seq = Tree(t);
            string w = t[0].Text.ToLowerInvariant();
            if (w == "insert" && !seq[1].Is("into")) seq.Insert(1, Word("INTO"));
            if (w == "delete" && !seq[1].Is("from")) seq.Insert(1, Word("FROM"));
            if (w == "update") // SET t.col = ... -> SET col = ...
                for (int k = seq.FindIndex(n => n.Is("set")) + 1; k > 0 && k + 3 < seq.Count && !seq[k].Is("where") && !seq[k].Is("from"); k++)
                    if ((seq[k - 1].Is("set") || seq[k - 1].Is(",")) && seq[k].T.IsName && seq[k + 1].Is(".") && seq[k + 3].Is("=")) seq.RemoveRange(k, 2);
            // OUTPUT INSERTED.x -> RETURNING x
            int outAt = seq.FindIndex(n => n.Is("output"));
            List<Node> returning = null;
            if (outAt > 0)
            {
                int outEnd = seq.FindIndex(outAt, n => n.Is("values") || n.Is("select") || n.Is("where") || n.Is("default"));
                if (outEnd < 0) outEnd = seq.Count;
                // INSERTED and DELETED are both dropped, so OUTPUT DELETED.col on an UPDATE gives
                // the new value from SQLite's RETURNING. SQL Server gives the value as it was
                // before the update.
                returning = seq.GetRange(outAt + 1, outEnd - outAt - 1).Where(n => !n.Is("inserted") && !n.Is("deleted") && !n.Is(".")).ToList();
                seq.RemoveRange(outAt, outEnd - outAt);
                var res = Query(Text(Rewrite(seq)) + " RETURNING " + Text(Rewrite(returning)), null);
                o.Rows(res.cols, res.rows);
                rowcount = res.rows.Count;
                o.Count(nocount ? -1 : rowcount, true);
                return;
            }
            rowcount = NonQuery(Text(Rewrite(seq)));
            if (!nocount) o.Count(rowcount, false);
        }

        void Declare(List<Tok> t)
        {
            foreach (var d in Args(Tree(t.Skip(1).ToList())))
            {
                if (d.Count == 0) continue;
                int eq = d.FindIndex(n => n.Is("="));
                vars[d[0].T.Text] = eq > 0 ? Scalar("SELECT " + Text(Rewrite(d.Skip(eq + 1).ToList()))) : null;
            }
        }

        void Set(List<Tok> t)
        {
            if (t[1].Kind != K.Var)
            {
                if (t[1].Is("nocount")) nocount = t[2].Is("on");
                return; // DATEFORMAT, ANSI_*, XACT_ABORT, TRANSACTION ISOLATION LEVEL ...: SQLite has one behaviour
            }
            string name = t[1].Text, op = t[2].Text;
            var expr = t.Skip(3).ToList();
            if (op.Length == 2) { expr.Insert(0, new Tok(K.Op, op.Substring(0, 1))); expr.Insert(0, t[1]); }
            vars[name] = Eval(expr);
        }

        // EXEC proc args | EXEC (@sql) | EXEC @ret = proc args; a batch may start with a bare procedure name (start 0).
        void Exec(List<Tok> t, int start, IOutput o)
        {
            var seq = Tree(t.Skip(start).ToList());
            // EXEC (expression) runs the text with the caller's variables still bound. Dynamic SQL
            // in SQL Server runs in its own scope and cannot see the caller's variables.
            if (seq[0].Paren) { RunBatch(Convert.ToString(Scalar("SELECT " + Text(Rewrite(seq[0].Kids))), Invariant), o); return; }
            string retVar = null;
            if (seq[0].T.Kind == K.Var && seq.Count > 1 && seq[1].Is("=")) { retVar = seq[0].T.Text; seq.RemoveRange(0, 2); }
            // EXEC @v runs the variable's value as SQL text here. In SQL Server, EXEC @v executes
            // the module whose name the variable holds.
            if (seq[0].T.Kind == K.Var) { RunBatch(Convert.ToString(vars[seq[0].T.Text], Invariant), o); return; }
            int k = 1;
            var nameParts = new List<string> { seq[0].T.Text };
            while (k + 1 < seq.Count && seq[k].Is(".")) { nameParts.Add(seq[k + 1].T.Text); k += 2; }
            var args = new List<Arg>();
            foreach (var a in Args(seq.Skip(k).ToList()))
            {
                if (a.Count == 0) continue;
                var arg = new Arg();
                var expr = a;
                if (a.Count > 2 && a[0].T.Kind == K.Var && a[1].Is("=")) { arg.Name = a[0].T.Text; expr = a.Skip(2).ToList(); }
                if (expr.Count > 1 && (expr[expr.Count - 1].Is("output") || expr[expr.Count - 1].Is("out")))
                {
                    arg.Output = true; arg.OutVar = expr[0].T.Text; expr = expr.Take(expr.Count - 1).ToList();
                }
                arg.Value = expr.Count == 1 && expr[0].Is("default") ? null : Scalar("SELECT " + Text(Rewrite(expr)));
                args.Add(arg);
            }
            var ret = Call(string.Join(".", nameParts), args, o);
            foreach (var a in args) if (a.Output) vars[a.OutVar] = a.Value;
            if (retVar != null) vars[retVar] = ret;
        }

        // Runs sp_executesql or a stored procedure of the current database with its parameters bound.
        object Call(string name, List<Arg> args, IOutput o)
        {
            string proc = ObjName(name);
            var saved = vars;
            bool savedNocount = nocount; // SET options made inside a procedure end with it
            try
            {
                if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    vars = new Dictionary<string, object>();
                    foreach (var a in args.Skip(2)) vars[a.Name] = a.Value;
                    var decl = args.Count > 1 ? Convert.ToString(args[1].Value, Invariant) : "";
                    foreach (var d in Args(Tree(Lexer.Lex(decl ?? "")))) if (d.Count > 0 && !vars.ContainsKey(d[0].T.Text)) vars[d[0].T.Text] = null;
                    RunBatch(Convert.ToString(args[0].Value, Invariant), o);
                    foreach (var a in args.Skip(2)) if (a.Output) a.Value = vars[a.Name];
                    return 0;
                }
                if (proc.Equals("sp_addrolemember", StringComparison.OrdinalIgnoreCase) || proc.Equals("sp_droprolemember", StringComparison.OrdinalIgnoreCase))
                    return 0; // roles mean nothing here: every login may do everything
                var def = Routine(proc);
                if (def == null) throw new SqlError($"Could not find stored procedure '{name}'.", 2812);
                vars = Bind(def.Value.parms, args, proc);
                try { foreach (var s in Parser.Parse(Lexer.Lex(def.Value.body))) Exec(s, o); }
                catch (ReturnSignal r) { return r.Value; }
                finally
                {
                    // OUTPUT parameters go back to the caller's arguments (named, or by position)
                    var ps = Params(def.Value.parms);
                    for (int k = 0; k < ps.Count; k++)
                    {
                        var a = args.FirstOrDefault(x => x.Name == ps[k].name) ?? (k < args.Count && args[k].Name == null ? args[k] : null);
                        if (ps[k].output && a != null && vars.TryGetValue(ps[k].name, out var v)) a.Value = v;
                    }
                }
                return 0;
            }
            finally { vars = saved; nocount = savedNocount; }
        }

        Dictionary<string, object> Bind(string parms, List<Arg> args, string proc)
        {
            var ps = Params(parms);
            var v = new Dictionary<string, object>();
            for (int k = 0; k < ps.Count; k++)
            {
                var a = args.FirstOrDefault(x => x.Name == ps[k].name) ?? (k < args.Count && args[k].Name == null ? args[k] : null);
                if (a != null) v[ps[k].name] = a.Value;
                else if (ps[k].def != null) v[ps[k].name] = Scalar("SELECT " + Text(Rewrite(ps[k].def)));
                else if (ps[k].output) v[ps[k].name] = null;
                else throw new SqlError($"Procedure or function '{proc}' expects parameter '{ps[k].name}', which was not supplied.", 201);
            }
            return v;
        }

        static List<(string name, List<Node> def, bool output)> Params(string parms) =>
            Args(Tree(Lexer.Lex(parms))).Where(p => p.Count > 0 && p[0].T.Kind == K.Var).Select(p =>
            {
                int eq = p.FindIndex(n => n.Is("="));
                bool output = p.Any(n => n.Is("output") || n.Is("out"));
                var def = eq > 0 ? p.Skip(eq + 1).Where(n => !n.Is("output") && !n.Is("out") && !n.Is("readonly")).ToList() : null;
                return (p[0].T.Text, def, output);
            }).ToList();

        public static string ObjName(string name)
        {
            var n = name.Replace("[", "").Replace("]", "");
            int dot = n.LastIndexOf('.');
            return dot >= 0 ? n.Substring(dot + 1) : n;
        }

        (string type, string parms, string body)? Routine(string name)
        {
            using (var cmd = Command("SELECT type, params, body FROM __procs WHERE name = @__name"))
            {
                cmd.Parameters.Add(new SqliteParameter("@__name", name));
                using (var rd = cmd.ExecuteReader())
                    return rd.Read() ? (rd.GetString(0), rd.GetString(1), rd.GetString(2)) : ((string, string, string)?)null;
            }
        }

        bool IsUserFunction(string name) => Routine(ObjName(name))?.type == "FN";

        void Use(string db)
        {
            if (!File.Exists(DbFile(db)) && !db.Equals("master", StringComparison.OrdinalIgnoreCase))
                throw new SqlError($"Database '{db}' does not exist. Make sure that the name is entered correctly.", 911);
            Conn(db);
            Database = db;
        }

        void RaisError(List<Tok> t, IOutput o)
        {
            var seq = Tree(t.Skip(1).ToList());
            // A numeric first argument is not looked up as a message id: its number becomes the
            // message text, and the error number is 50000. SQL Server would raise that message's
            // own text and number.
            var a = Args(seq[0].Paren ? seq[0].Kids : seq).Select(x => Scalar("SELECT " + Text(Rewrite(x)))).ToList();
            string msg = Convert.ToString(a[0], Invariant);
            int argi = 3;
            // Each placeholder is replaced by the plain text of its argument. Width, flags and the
            // hexadecimal forms %x and %X are not applied as SQL Server's RAISERROR applies them.
            msg = System.Text.RegularExpressions.Regex.Replace(msg, @"%[-+ 0#]*\d*[dsiuxX]", m => argi < a.Count ? Convert.ToString(a[argi++], Invariant) : m.Value);
            int severity = a.Count > 1 ? Convert.ToInt32(a[1]) : 16;
            // The thrown error leaves the batch, since RunBatch catches only ReturnSignal. In SQL
            // Server, RAISERROR with severity 11 to 18 outside a TRY block reports the error, and
            // the batch goes on.
            if (severity > 10) throw new SqlError(msg, 50000, (byte)severity);
            o.Message(msg);
        }

        // Attaches another database (three-part names) to the current connection; returns the schema name to use.
        string Attach(string db)
        {
            if (db.Equals(Database, StringComparison.OrdinalIgnoreCase)) return "main";
            string alias = db.ToLowerInvariant();
            if (Scalar($"SELECT count(*) FROM pragma_database_list WHERE name = '{alias}'") is long n && n == 0)
            {
                if (!File.Exists(DbFile(db))) throw new SqlError($"Database '{db}' does not exist.", 911);
                Run(Conn(), $"ATTACH DATABASE '{DbFile(db).Replace("'", "''")}' AS \"{alias}\"");
            }
            return alias;
        }

        void RefreshDatabases()
        {
            Run(Conn(), "DELETE FROM sys_databases");
            var names = Directory.GetFiles(server.DataDir, "*.sqlite").Select(f => Path.GetFileNameWithoutExtension(f)).ToList();
            foreach (var sys in new[] { "master", "tempdb", "model", "msdb" }) if (!names.Contains(sys)) names.Add(sys);
            int id = 0;
            // Only master is moved first, so the ids after it follow the file listing with tempdb,
            // model and msdb appended. SQL Server gives these ids 2, 3 and 4.
            foreach (var n in names.OrderBy(x => x == "master" ? 0 : 1))
                using (var cmd = Command("INSERT INTO sys_databases (name, database_id) VALUES (@__n, @__i)"))
                {
                    cmd.Parameters.Add(new SqliteParameter("@__n", n)); cmd.Parameters.Add(new SqliteParameter("@__i", (long)++id));
                    cmd.ExecuteNonQuery();
                }
        }
    }
}
