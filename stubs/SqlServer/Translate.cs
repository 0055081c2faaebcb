// SQL Server stand-in: rewrites Microsoft SQL Server's T-SQL expressions and queries into SQLite SQL
// ([names], dbo., TOP, ISNULL, CONVERT/CAST, + on strings, table hints, catalog views, OBJECT_ID, STRING_AGG, user functions).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    public sealed class Node
    {
        public Tok T, Close;
        public List<Node> Kids;
        public bool Group => Kids != null;
        public bool Paren => Kids != null && T.Is("(");
        public Node(Tok t) { T = t; }
        public bool Is(string w) => !Group && T.Is(w);
    }

    public sealed partial class Session
    {
        static readonly HashSet<string> Hints = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "nolock", "readuncommitted", "readcommitted", "rowlock", "updlock", "holdlock", "paglock", "tablock", "tablockx", "xlock", "readpast", "serializable", "repeatableread", "nowait", "forceseek", "index" };

        static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "select", "from", "where", "and", "or", "not", "as", "on", "join", "inner", "left", "right", "outer", "cross", "full", "group", "by",
            "order", "having", "union", "all", "distinct", "top", "into", "values", "set", "update", "insert", "delete", "when", "then", "else",
            "end", "is", "in", "like", "between", "exists", "asc", "desc", "with", "limit", "offset", "collate", "escape", "case", "output", "over", "partition"
        };

        static readonly System.Text.RegularExpressions.Regex DateLiteral = new System.Text.RegularExpressions.Regex(@"^\d{4}-\d\d-\d\d([ T]\d\d:\d\d(:\d\d(\.\d{1,7})?)?)?$");

        public static List<Node> Tree(List<Tok> toks)
        {
            int i = 0;
            return Tree(toks, ref i, null);
        }

        static List<Node> Tree(List<Tok> toks, ref int i, string close)
        {
            var r = new List<Node>();
            while (i < toks.Count)
            {
                var t = toks[i++];
                if (close != null && t.Is(close)) { r.Add(new Node(t)); return r; }
                if (t.Is("(") || t.Is("case"))
                {
                    var kids = Tree(toks, ref i, t.Is("(") ? ")" : "end");
                    var g = new Node(t) { Kids = kids };
                    if (kids.Count > 0 && kids[kids.Count - 1].Is(t.Is("(") ? ")" : "end")) { g.Close = kids[kids.Count - 1].T; kids.RemoveAt(kids.Count - 1); }
                    r.Add(g);
                }
                else r.Add(new Node(t));
            }
            return r;
        }

        public static string Text(IEnumerable<Node> nodes)
        {
            var sb = new StringBuilder();
            Node prev = null;
            foreach (var n in nodes)
            {
                if (prev != null && !prev.Is(".") && !n.Is(".") && !(n.Paren && prev.T.Kind == K.Word && !Keywords.Contains(prev.T.Text))) sb.Append(' ');
                if (n.Group) { sb.Append(n.Paren ? "(" : "CASE "); sb.Append(Text(n.Kids)); sb.Append(n.Paren ? ")" : " END"); }
                else sb.Append(Sql(n.T));
                prev = n;
            }
            return sb.ToString();
        }

        static string Sql(Tok t)
        {
            switch (t.Kind)
            {
                case K.Name: return "\"" + t.Text.Replace("\"", "\"\"") + "\"";
                case K.Str: return "'" + t.Text.Replace("'", "''") + "'";
                case K.Var: return t.Text.StartsWith("@@") ? "@__" + t.Text.Substring(2) : t.Text;
                case K.Blob: return "X'" + t.Text + "'";
                default: return t.Text;
            }
        }

        static Node Word(string w) => new Node(new Tok(K.Word, w));
        static Node Str(string s) => new Node(new Tok(K.Str, s));
        static Node Op(string s) => new Node(new Tok(K.Op, s));
        static Node ParenOf(List<Node> kids) => new Node(new Tok(K.Op, "(")) { Kids = kids };

        // Splits a group's contents at top-level commas.
        public static List<List<Node>> Args(List<Node> kids)
        {
            var r = new List<List<Node>> { new List<Node>() };
            foreach (var k in kids) if (k.Is(",")) r.Add(new List<Node>()); else r[r.Count - 1].Add(k);
            return r;
        }

        static List<Node> Join(IEnumerable<List<Node>> args)
        {
            var r = new List<Node>();
            foreach (var a in args) { if (r.Count > 0) r.Add(Op(",")); r.AddRange(a); }
            return r;
        }

        public string Translate(List<Tok> toks) => Text(Rewrite(Tree(toks)));

        public List<Node> Rewrite(List<Node> seq)
        {
            var r = new List<Node>();
            bool schema = false; // the name follows dbo. (user functions are always called so)
            for (int j = 0; j < seq.Count; j++)
            {
                bool afterDbo = schema; schema = false;
                var n = seq[j];
                Node next = j + 1 < seq.Count ? seq[j + 1] : null;
                if (n.Group) { r.Add(new Node(n.T) { Kids = Rewrite(n.Kids), Close = n.Close }); continue; }
                var t = n.T;
                // [db].[dbo].[name], db..name, dbo.name, sys.x, INFORMATION_SCHEMA.x
                if (t.IsName && next != null && next.Is("."))
                {
                    string w = t.Text.ToLowerInvariant();
                    if (w == "dbo" && j + 2 < seq.Count && !seq[j + 2].Is(".")) { j++; schema = true; continue; }
                    if (w == "sys" || w == "information_schema")
                    {
                        var view = w + "_" + seq[j + 2].T.Text.ToLowerInvariant();
                        if (view == "sys_databases") RefreshDatabases();
                        r.Add(new Node(new Tok(K.Name, view))); j += 2; continue;
                    }
                    if (j + 3 < seq.Count && (seq[j + 2].Is(".") || seq[j + 2].T.Is("dbo")))
                    {
                        // A tempdb prefix is dropped, so the name resolves in the current
                        // database, unlike SQL Server, where tempdb is a separate database.
                        if (string.Equals(w, "tempdb")) { j += seq[j + 2].Is(".") ? 2 : 3; continue; }
                        string db = Attach(t.Text);
                        r.Add(new Node(new Tok(K.Name, db))); r.Add(Op("."));
                        j += seq[j + 2].Is(".") ? 2 : 3;
                        continue;
                    }
                }
                if (t.Kind == K.Var && t.Text.StartsWith("@@"))
                {
                    string v = t.Text.Substring(2);
                    if (v == "identity") { r.Add(Word("last_insert_rowid")); r.Add(ParenOf(new List<Node>())); continue; }
                    // @@ERROR is always 0 here, where SQL Server gives the error number of the
                    // previous statement.
                    if (v == "error") { r.Add(new Node(new Tok(K.Num, "0"))); continue; }
                    if (v == "dbts") { r.Add(ParenOf(Tree(Lexer.Lex("SELECT v FROM __dbts")))); continue; }
                }
                // date literals in the one form the stand-in stores datetime values in, so that they compare equal
                if (t.Kind == K.Str && DateLiteral.IsMatch(t.Text)) { r.Add(Str(Fn.Date(Fn.ToDate(t.Text)))); continue; }
                if (t.Is("current_timestamp")) { r.Add(Word("getdate")); r.Add(ParenOf(new List<Node>())); continue; }
                // Any named collation is replaced by NOCASE (the collation name is skipped by
                // j++), so even a case-sensitive SQL Server collation compares case-insensitively
                // here.
                if (t.Is("collate")) { r.Add(n); r.Add(Word("NOCASE")); j++; continue; }
                // table hints
                if (t.Is("with") && next != null && next.Paren && next.Kids.Count > 0 && Hints.Contains(next.Kids[0].T.Text)) { j++; continue; }
                if (t.IsName && next != null && next.Paren && next.Kids.Count == 1 && Hints.Contains(next.Kids[0].T.Text) && !Keywords.Contains(t.Text))
                { r.Add(n); j++; continue; }
                // TOP n -> LIMIT n at the end of this query level
                if (t.Is("top") && next != null)
                {
                    var limit = next.Group ? ParenOf(Rewrite(next.Kids)) : next;
                    j++;
                    // TOP n PERCENT limits to n rows here, not to n percent of the rows as SQL
                    // Server does.
                    if (j + 1 < seq.Count && seq[j + 1].Is("percent")) j++;
                    var rest = Rewrite(seq.Skip(j + 1).ToList());
                    r.AddRange(rest);
                    r.Add(Word("LIMIT")); r.Add(limit);
                    return Plus(r);
                }
                if (t.Kind == K.Word && next != null && next.Paren && Function(t.Text, Args(next.Kids), r, seq, ref j)) continue;
                if (afterDbo && next != null && next.Paren && IsUserFunction(t.Text))
                {
                    var args = Args(Rewrite(next.Kids)).Where(a => a.Count > 0).ToList();
                    args.Insert(0, new List<Node> { Str(t.Text) });
                    r.Add(Word("tsql_udf")); r.Add(ParenOf(Join(args))); j++;
                    continue;
                }
                r.Add(n);
            }
            return Plus(r);
        }

        // T-SQL functions SQLite lacks or spells otherwise; args are the untranslated arguments of the call at seq[j+1].
        bool Function(string name, List<List<Node>> args, List<Node> r, List<Node> seq, ref int j)
        {
            string f = name.ToLowerInvariant();
            List<Node> A(int k) => Rewrite(args[k]);
            void Call(string fn, IEnumerable<List<Node>> a) { r.Add(Word(fn)); r.Add(ParenOf(Join(a))); }
            switch (f)
            {
                case "isnull": Call("ifnull", args.Select(a => Rewrite(a))); break;
                case "convert": case "try_convert":
                {
                    var a = new List<List<Node>> { A(1), new List<Node> { Str(TypeText(args[0])) } };
                    if (args.Count > 2) a.Add(A(2));
                    Call("tsql_convert", a); break;
                }
                case "cast": case "try_cast":
                {
                    var all = args[0];
                    int k = all.FindLastIndex(x => x.Is("as"));
                    Call("tsql_convert", new[] { Rewrite(all.Take(k).ToList()), new List<Node> { Str(TypeText(all.Skip(k + 1).ToList())) } });
                    break;
                }
                case "dateadd": case "datediff": case "datepart": case "datename":
                {
                    var a = new List<List<Node>> { new List<Node> { Str(args[0][0].T.Text.ToLowerInvariant()) } };
                    for (int k = 1; k < args.Count; k++) a.Add(A(k));
                    Call("tsql_" + f, a); break;
                }
                case "scope_identity": Call("last_insert_rowid", new List<Node>[0]); break;
                case "object_id":
                    r.Add(ParenOf(Rewrite(Tree(Lexer.Lex("SELECT id FROM sysobjects WHERE name = tsql_objname(" + Text(A(0)) + ") COLLATE NOCASE")))));
                    break;
                case "left": case "right": case "len": case "charindex": case "isnumeric": case "datalength": case "str":
                    Call("tsql_" + f, args.Select(a => Rewrite(a))); break;
                case "substring": Call("substr", args.Select(a => Rewrite(a))); break;
                case "count_big": Call("count", args.Select(a => Rewrite(a))); break;
                case "getutcdate": case "sysdatetime": case "sysutcdatetime": Call(f.Contains("utc") ? "getutcdate" : "getdate", new List<Node>[0]); break;
                // DB_NAME ignores any argument and gives the current database, where SQL Server's
                // DB_NAME(id) names the database with that id.
                case "db_name": r.Add(Str(Database)); break;
                case "error_message": r.Add(lastError == null ? Word("NULL") : Str(lastError.Message)); break;
                case "error_number": r.Add(lastError == null ? Word("NULL") : new Node(new Tok(K.Num, lastError.Number.ToString()))); break;
                case "string_agg":
                {
                    var a = args.Select(x => Rewrite(x)).ToList();
                    if (j + 4 < seq.Count && seq[j + 2].Is("within") && seq[j + 3].Is("group") && seq[j + 4].Paren)
                    {
                        foreach (var key in Args(seq[j + 4].Kids.SkipWhile(x => x.Is("order") || x.Is("by")).ToList()))
                        {
                            bool desc = key.Count > 0 && key[key.Count - 1].Is("desc");
                            a.Add(Rewrite(key.Where(x => !x.Is("asc") && !x.Is("desc")).ToList()));
                            a.Add(new List<Node> { new Node(new Tok(K.Num, desc ? "1" : "0")) });
                        }
                        j += 3;
                    }
                    Call("tsql_string_agg", a);
                    break;
                }
                default: return false;
            }
            j++;
            return true;
        }

        static string TypeText(List<Node> type) => Text(type).Replace(" ", "").ToLowerInvariant();

        // a + b: numbers add, strings concatenate; decided per value by tsql_add.
        static List<Node> Plus(List<Node> seq)
        {
            if (!seq.Any(x => x.Is("+"))) return seq;
            var r = new List<Node>();
            int k = 0;
            while (k < seq.Count)
            {
                if (!Operand(seq[k]) && !Arith(seq[k])) { r.Add(seq[k++]); continue; }
                int s = k;
                // two operands in a row end the chain (an alias follows), except a function name and its arguments
                while (k < seq.Count && (Arith(seq[k]) || Operand(seq[k]) && (k == s || !Operand(seq[k - 1]) || seq[k].Paren && !seq[k - 1].Group && seq[k - 1].T.Kind == K.Word))) k++;
                r.AddRange(Chain(seq.GetRange(s, k - s)));
            }
            return r;
        }

        static bool Arith(Node n) => !n.Group && n.T.Kind == K.Op && (n.T.Text == "+" || n.T.Text == "-" || n.T.Text == "*" || n.T.Text == "/" || n.T.Text == "%" || n.T.Text == ".");
        static bool Operand(Node n) => n.Group ? true : n.T.Kind == K.Word ? !Keywords.Contains(n.T.Text) : n.T.Kind != K.Op;

        // a + b + c - d + e -> tsql_add(tsql_add(a, b, c) - d, e): one call per run of +, at most 100 arguments
        // (nesting a call per term would overflow SQLite's parser on long concatenations)
        static List<Node> Chain(List<Node> c)
        {
            if (!c.Any(x => x.Is("+"))) return c;
            List<Node> acc = null; string op = null;
            List<List<Node>> sum = null; // the arguments of the open tsql_add
            var term = new List<Node>();
            List<Node> Close() => sum == null ? acc : new List<Node> { Word("tsql_add"), ParenOf(Join(sum)) };
            for (int k = 0; k <= c.Count; k++)
            {
                bool split = k == c.Count || ((c[k].Is("+") || c[k].Is("-")) && term.Count > 0 && !Arith(term[term.Count - 1]));
                if (k < c.Count && !split) { term.Add(c[k]); continue; }
                if (acc == null) acc = term;
                else if (op == "+")
                {
                    if (sum == null || sum.Count >= 100) { acc = Close(); sum = new List<List<Node>> { acc }; }
                    sum.Add(term);
                }
                else { acc = new List<Node>(Close()) { Op("-") }; acc.AddRange(term); sum = null; }
                if (k < c.Count) op = c[k].T.Text;
                term = new List<Node>();
            }
            return Close();
        }
    }
}
