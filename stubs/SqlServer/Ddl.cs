// SQL Server stand-in: Microsoft SQL Server's DDL as the project sends it (CREATE/DROP DATABASE, TABLE with IDENTITY,
// INDEX, VIEW, PROCEDURE, FUNCTION, TRIGGER; ALTER TABLE ADD), turned into SQLite DDL or stored routines.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    public sealed partial class Session
    {
        [ThreadStatic] internal static Session Current;
        static Session() => Fn.RegisterAll();

        void Ddl(List<Tok> t, string w0, string w1, IOutput o)
        {
            int k = 1;
            if (t[k].Is("or")) k += 2;
            var seq = Tree(t);
            string what = t[k].Text.ToLowerInvariant();
            bool drop = w0 == "drop";
            int nameAt = k + 1;
            if (drop && t.Count > nameAt + 1 && t[nameAt].Is("if") && t[nameAt + 1].Is("exists")) nameAt += 2;
            string name = nameAt < t.Count ? NameAt(t, nameAt, out int after) : null;
            switch (what)
            {
                case "proc": case "procedure": case "function":
                    // Dropping a routine that does not exist deletes no row and raises no error,
                    // whereas SQL Server fails with error 3701 unless IF EXISTS is given.
                    if (drop) { NonQuery($"DELETE FROM __procs WHERE name = '{ObjName(name).Replace("'", "''")}'"); return; }
                    StoreRoutine(t, what == "function", nameAt);
                    return;
                case "view":
                    if (drop) { NonQuery($"DROP VIEW IF EXISTS \"{ObjName(name)}\""); return; }
                    int asAt = t.FindIndex(nameAt, x => x.Is("as"));
                    // Dropping first makes CREATE VIEW replace an existing view silently; SQL
                    // Server refuses a taken name with error 2714.
                    NonQuery($"DROP VIEW IF EXISTS \"{ObjName(name)}\"");
                    NonQuery($"CREATE VIEW \"{ObjName(name)}\" AS " + Translate(t.Skip(asAt + 1).ToList()));
                    return;
                case "database":
                    if (drop)
                    {
                        if (server.Dbs.TryGetValue(name, out var c)) { c.Close(); server.Dbs.Remove(name); }
                        // File.Delete raises nothing for an absent file, so dropping a missing
                        // database succeeds, unlike SQL Server, which raises error 3701.
                        File.Delete(DbFile(name));
                        return;
                    }
                    if (File.Exists(DbFile(name))) throw new SqlError($"Database '{name}' already exists. Choose a different database name.", 1801);
                    SqliteConnection.CreateFile(DbFile(name));
                    return;
                case "table":
                    if (drop) { NonQuery("DROP TABLE " + (nameAt > k + 1 ? "IF EXISTS " : "") + Translate(t.Skip(nameAt).ToList())); return; }
                    if (w0 == "create") { CreateTable(seq); return; }
                    AlterTable(t, name, nameAt);
                    return;
                case "index": case "unique": case "clustered": case "nonclustered":
                    if (drop)
                    {
                        int on = t.FindIndex(x => x.Is("on"));
                        NonQuery($"DROP INDEX IF EXISTS \"{(on > 0 ? t[on - 1].Text : ObjName(name))}\"");
                        return;
                    }
                    CreateIndex(seq);
                    return;
                case "trigger":
                    // Dropping first makes CREATE TRIGGER replace a trigger of that name silently,
                    // where SQL Server raises error 2714.
                    foreach (var ev in new[] { "INSERT", "UPDATE", "DELETE" }) NonQuery($"DROP TRIGGER IF EXISTS \"{ObjName(name)}_{ev}\"");
                    if (!drop) CreateTrigger(t, nameAt);
                    return;
                case "schema": case "user": case "login": case "role": case "type": case "statistics": case "synonym":
                    return; // not needed by the stand-in's callers
            }
            throw new SqlError($"Incorrect syntax near '{t[k].Text}'.", 102, 15);
        }

        // CREATE TRIGGER name ON table AFTER|FOR events AS body: one SQLite trigger FOR EACH ROW per event (name_EVENT), in
        // which the pseudo-tables deleted and inserted are the row's OLD and NEW values; the body's statements are DML.
        void CreateTrigger(List<Tok> t, int nameAt)
        {
            string name = ObjName(NameAt(t, nameAt, out int on)), table = NameAt(t, on + 1, out int k);
            int asAt = t.FindIndex(k, x => x.Is("as"));
            var cols = Query($"SELECT name FROM pragma_table_info('{table.Replace("'", "''")}')", null).rows.Select(r => "[" + r[0] + "]").ToList();
            List<Tok> Row(string which) => Lexer.Lex("(SELECT " + string.Join(", ", cols.Select(c => which + "." + c + " AS " + c)) + ")");
            var body = Simples(Parser.Parse(t.Skip(asAt + 1).ToList())).Where(s => !s[0].Is("set"))
                .Select(s => Translate(s.SelectMany(x => x.Is("deleted") ? Row("OLD") : x.Is("inserted") ? Row("NEW") : new List<Tok> { x }).ToList()));
            foreach (var ev in t.GetRange(k, asAt - k).Where(x => x.Is("insert") || x.Is("update") || x.Is("delete")))
                NonQuery($"CREATE TRIGGER \"{name}_{ev.Text.ToUpperInvariant()}\" AFTER {ev.Text.ToUpperInvariant()} ON \"{table}\" FOR EACH ROW BEGIN {string.Join("; ", body)}; END");
        }

        static IEnumerable<List<Tok>> Simples(IEnumerable<Stmt> statements) =>
            statements.SelectMany(s => s is Block b ? Simples(b.Body) : new[] { ((Simple)s).T });

        static string NameAt(List<Tok> t, int k, out int after)
        {
            var parts = new List<string> { t[k].Text };
            k++;
            while (k + 1 < t.Count && t[k].Is(".")) { parts.Add(t[k + 1].Text); k += 2; }
            after = k;
            return parts[parts.Count - 1];
        }

        void StoreRoutine(List<Tok> t, bool function, int nameAt)
        {
            string name = NameAt(t, nameAt, out int k);
            List<Tok> parms, body;
            string type = "P";
            if (function)
            {
                int close = Close(t, k);
                parms = t.GetRange(k + 1, close - k - 1);
                int ret = t.FindIndex(close, x => x.Is("returns"));
                int start = t.FindIndex(ret, x => x.Is("as") || x.Is("begin"));
                if (t[start].Is("as")) start++;
                type = t[ret + 1].Is("table") ? "IF" : "FN";
                body = t.Skip(start).ToList();
            }
            else
            {
                int asAt = -1, depth = 0;
                for (int j = k; j < t.Count; j++)
                {
                    if (t[j].Is("(")) depth++; else if (t[j].Is(")")) depth--;
                    else if (depth == 0 && t[j].Is("as") && !(j + 1 < t.Count && t[j + 1].Is("owner") || t[j - 1].Is("execute"))) { asAt = j; break; }
                }
                parms = t.GetRange(k, asAt - k);
                int with = parms.FindIndex(x => x.Is("with"));
                if (with >= 0) parms = parms.Take(with).ToList();
                if (parms.Count > 0 && parms[0].Is("(") && parms[parms.Count - 1].Is(")")) parms = parms.Skip(1).Take(parms.Count - 2).ToList();
                body = t.Skip(asAt + 1).ToList();
            }
            using (var cmd = Command("INSERT OR REPLACE INTO __procs (name, type, params, body) VALUES (@__n, @__t, @__p, @__b)"))
            {
                cmd.Parameters.Add(new SqliteParameter("@__n", name));
                cmd.Parameters.Add(new SqliteParameter("@__t", type));
                cmd.Parameters.Add(new SqliteParameter("@__p", TSqlText(parms)));
                cmd.Parameters.Add(new SqliteParameter("@__b", TSqlText(body)));
                cmd.ExecuteNonQuery();
            }
        }

        static int Close(List<Tok> t, int open)
        {
            int depth = 0;
            for (int j = open; j < t.Count; j++)
            {
                if (t[j].Is("(")) depth++;
                else if (t[j].Is(")") && --depth == 0) return j;
            }
            return t.Count - 1;
        }

        // Tokens back to T-SQL text that lexes to the same tokens.
        static string TSqlText(List<Tok> t)
        {
            var sb = new StringBuilder();
            foreach (var x in t)
            {
                switch (x.Kind)
                {
                    case K.Name: sb.Append('[').Append(x.Text.Replace("]", "]]")).Append(']'); break;
                    case K.Str: sb.Append("N'").Append(x.Text.Replace("'", "''")).Append('\''); break;
                    case K.Blob: sb.Append("0x").Append(x.Text); break;
                    default: sb.Append(x.Text); break;
                }
                sb.Append(' ');
            }
            return sb.ToString();
        }

        // Scalar user function: body BEGIN ... RETURN expr END, or RETURN expr.
        internal object CallFunction(string name, object[] args)
        {
            var def = Routine(ObjName(name)) ?? throw new SqlError($"Cannot find either column \"dbo\" or the user-defined function \"{name}\".", 4121);
            var saved = vars;
            vars = Bind(def.parms, args.Select(a => new Arg { Value = a is DBNull ? null : a }).ToList(), name);
            try
            {
                foreach (var s in Parser.Parse(Lexer.Lex(def.body))) Exec(s, new NoOutput());
                return null;
            }
            catch (ReturnSignal r) { return ToSqlite(r.Value); }
            finally { vars = saved; }
        }

        sealed class NoOutput : IOutput
        {
            public void Rows(IList<Column> columns, IList<object[]> rows) { }
            public void Count(long count, bool select) { }
            public void Message(string text) { }
            public void Database(string now, string old) { }
        }

        static readonly HashSet<string> TextTypes = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "char", "nchar", "varchar", "nvarchar", "text", "ntext", "uniqueidentifier", "sysname", "xml" };

        void CreateTable(List<Node> seq)
        {
            int p = seq.FindIndex(n => n.Paren);
            var nameNodes = seq.GetRange(2, p - 2);
            bool temp = nameNodes[nameNodes.Count - 1].T.Text.StartsWith("#");
            var defs = Args(seq[p].Kids);
            string identity = null;
            var cols = new List<List<Node>>();
            foreach (var d in defs) if (!IsConstraint(d)) cols.Add(ColumnDef(d, ref identity));
            // With an identity column, that column becomes the primary key and a table-level
            // PRIMARY KEY is dropped, even if SQL Server's key is on other columns.
            foreach (var d in defs.Where(IsConstraint))
                if (!(identity != null && d.Any(n => n.Is("primary"))))
                    cols.Add(d.Where((n, i) => !n.Is("clustered") && !n.Is("nonclustered") && !OnFileGroup(d, i) && !(i > 0 && OnFileGroup(d, i - 1))).ToList());
            var outSeq = new List<Node> { Word("CREATE"), Word(temp ? "TEMP TABLE" : "TABLE") };
            outSeq.AddRange(nameNodes);
            outSeq.Add(ParenOf(Join(cols)));
            NonQuery(Text(Rewrite(StripWith(outSeq))));
            var rv = defs.FirstOrDefault(d => d.Count > 1 && (d[1].Is("timestamp") || d[1].Is("rowversion")));
            if (rv == null || temp) return;
            string table = nameNodes[nameNodes.Count - 1].T.Text, col = rv[0].T.Text;
            // The column gets an integer from the __dbts counter, not SQL Server's 8-byte binary,
            // and an UPDATE that changes it keeps the new value, where SQL Server rejects such an
            // update with error 272.
            foreach (var ev in new[] { "INSERT", "UPDATE" })
                NonQuery($"CREATE TRIGGER \"__rv_{table}_{ev}\" AFTER {ev} ON \"{table}\"{(ev == "UPDATE" ? $" WHEN NEW.\"{col}\" IS OLD.\"{col}\"" : "")} BEGIN UPDATE __dbts SET v = v + 1; " +
                         $"UPDATE \"{table}\" SET \"{col}\" = (SELECT v FROM __dbts) WHERE rowid = NEW.rowid; END");
        }

        static List<Node> StripWith(List<Node> seq)
        {
            var r = new List<Node>();
            for (int j = 0; j < seq.Count; j++)
            {
                if (seq[j].Is("with") && j + 1 < seq.Count && seq[j + 1].Paren) { j++; continue; }
                if (seq[j].Paren) { r.Add(new Node(seq[j].T) { Kids = StripWith(seq[j].Kids), Close = seq[j].Close }); continue; }
                r.Add(seq[j]);
            }
            return r;
        }

        // ON [PRIMARY] (a filegroup), not ON DELETE/UPDATE of a foreign key
        static bool OnFileGroup(List<Node> d, int i) => d[i].Is("on") && i + 1 < d.Count && !d[i + 1].Is("delete") && !d[i + 1].Is("update");

        static bool IsConstraint(List<Node> d) =>
            d.Count > 0 && (d[0].Is("constraint") || d[0].Is("primary") || d[0].Is("unique") || d[0].Is("foreign") || d[0].Is("check") || d[0].Is("index"));

        static List<Node> ColumnDef(List<Node> d, ref string identity)
        {
            var r = new List<Node> { d[0] };
            int idn = d.FindIndex(n => n.Is("identity"));
            int k = 1;
            if (idn > 0)
            {
                identity = d[0].T.Text;
                // Seed and increment are dropped: numbering starts at 1 and steps by 1 whatever
                // IDENTITY(seed, increment) says.
                r.Add(Word("INTEGER PRIMARY KEY AUTOINCREMENT"));
                k = idn + 1 + (idn + 1 < d.Count && d[idn + 1].Paren ? 1 : 0);
            }
            else if (d.Count > 1)
            {
                r.Add(Word(d[1].T.Text.Equals("timestamp", StringComparison.OrdinalIgnoreCase) ? "rowversion" : d[1].T.Text)); // [int] -> int; Mono.Data.Sqlite would read "timestamp" as a date
                k = 2;
                // SQLite does not enforce declared lengths, so a longer string is stored where SQL
                // Server rejects it.
                if (d.Count > 2 && d[2].Paren) { r.Add(d[2].Kids.Any(x => x.Is("max")) ? ParenOf(new List<Node> { new Node(new Tok(K.Num, "2147483647")) }) : d[2]); k = 3; }
                if (TextTypes.Contains(d[1].T.Text) && !d.Any(n => n.Is("collate"))) r.Add(Word("COLLATE NOCASE"));
            }
            for (; k < d.Count; k++)
            {
                if (d[k].Is("clustered") || d[k].Is("nonclustered") || d[k].Is("rowguidcol") || d[k].Is("sparse")) continue;
                if (idn > 0 && d[k].Is("primary")) { k++; continue; }
                r.Add(d[k]);
            }
            return r;
        }

        void CreateIndex(List<Node> seq)
        {
            bool unique = seq.Any(n => n.Is("unique"));
            int ix = seq.FindIndex(n => n.Is("index"));
            int on = seq.FindIndex(ix, n => n.Is("on"));
            int cols = seq.FindIndex(on, n => n.Paren);
            // IF NOT EXISTS makes a second index of the same name a silent no-op; SQL Server
            // raises error 1913.
            var r = new List<Node> { Word(unique ? "CREATE UNIQUE INDEX IF NOT EXISTS" : "CREATE INDEX IF NOT EXISTS"), seq[ix + 1], Word("ON") };
            r.AddRange(seq.GetRange(on + 1, cols - on));
            int where = seq.FindIndex(cols, n => n.Is("where"));
            if (where > 0)
            {
                int end = seq.FindIndex(where, n => n.Is("with") || n.Is("on"));
                r.AddRange(seq.GetRange(where, (end < 0 ? seq.Count : end) - where));
            }
            NonQuery(Text(Rewrite(r)));
        }

        void AlterTable(List<Tok> t, string name, int nameAt)
        {
            NameAt(t, nameAt, out int k);
            if (k >= t.Count) return;
            var table = Translate(t.GetRange(nameAt, k - nameAt));
            if (t[k].Is("add"))
            {
                string identity = null;
                foreach (var d in Args(Tree(t.Skip(k + 1).ToList())))
                    if (d.Count > 0 && !IsConstraint(d)) NonQuery($"ALTER TABLE {table} ADD COLUMN " + Text(Rewrite(ColumnDef(d, ref identity))));
            }
            else if (t[k].Is("drop") && k + 1 < t.Count && t[k + 1].Is("column"))
                foreach (var c in Args(Tree(t.Skip(k + 2).ToList()))) NonQuery($"ALTER TABLE {table} DROP COLUMN " + Text(Rewrite(c)));
            // ALTER COLUMN, ADD/DROP CONSTRAINT, CHECK/NOCHECK: SQLite keeps no such constraints; nothing to do
        }
    }
}
