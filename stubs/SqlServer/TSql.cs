// SQL Server stand-in: reads the T-SQL that Microsoft SQL Server would run (tokens, statements, IF/WHILE/BEGIN..END blocks)
// and rewrites expressions into SQLite's dialect.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    public enum K { Word, Name, Str, Num, Var, Op, Blob }

    public sealed class Tok
    {
        public K Kind; public string Text;
        public Tok(K k, string t) { Kind = k; Text = t; }
        public bool Is(string w) => (Kind == K.Word || Kind == K.Op) && string.Equals(Text, w, StringComparison.OrdinalIgnoreCase);
        public bool IsName => Kind == K.Word || Kind == K.Name;
        public override string ToString() => Text;
    }

    public static class Lexer
    {
        public static List<Tok> Lex(string s)
        {
            var r = new List<Tok>();
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
                if (c == '/' && i + 1 < n && s[i + 1] == '*')
                {
                    int depth = 0;
                    do
                    {
                        if (s[i] == '/' && i + 1 < n && s[i + 1] == '*') { depth++; i += 2; }
                        else if (s[i] == '*' && i + 1 < n && s[i + 1] == '/') { depth--; i += 2; }
                        else i++;
                    } while (depth > 0 && i < n);
                    continue;
                }
                int st = i;
                // An N prefix only switches to string reading here, so N'abc' gives the same Str
                // token as 'abc', whereas SQL Server types an N-prefixed literal as Unicode
                // nvarchar.
                if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; c = '\''; }
                // Double quotes always give a Name token in this stub; SQL Server reads
                // double-quoted text as an identifier only with QUOTED_IDENTIFIER ON, and as a
                // string literal with it OFF.
                if (c == '\'' || c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : c;
                    var sb = new StringBuilder();
                    for (i++; i < n; i++)
                    {
                        if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i++; } else break; }
                        else sb.Append(s[i]);
                    }
                    // A string or bracketed name with no closing mark takes the rest of the text
                    // and raises no error, where SQL Server rejects an unclosed quotation mark.
                    i++;
                    r.Add(new Tok(c == '\'' ? K.Str : K.Name, sb.ToString()));
                    continue;
                }
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                    r.Add(new Tok(K.Blob, s.Substring(st + 2, i - st - 2))); continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
                {
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                    { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                    r.Add(new Tok(K.Num, s.Substring(st, i - st))); continue;
                }
                if (c == '@' || char.IsLetter(c) || c == '_' || c == '#')
                {
                    i++;
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                    var w = s.Substring(st, i - st);
                    r.Add(c == '@' ? new Tok(K.Var, w.ToLowerInvariant()) : new Tok(w.StartsWith("#") ? K.Name : K.Word, w));
                    continue;
                }
                string two = i + 1 < n ? s.Substring(i, 2) : "";
                if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "+=" || two == "-=" || two == "*=" || two == "/=" || two == "||")
                { r.Add(new Tok(K.Op, two)); i += 2; continue; }
                r.Add(new Tok(K.Op, c.ToString())); i++;
            }
            return r;
        }
    }

    // Statements of a batch: simple ones keep their tokens; IF/WHILE/BEGIN..END/TRY..CATCH hold their parts.
    public abstract class Stmt { }
    public sealed class Simple : Stmt { public List<Tok> T; public Simple(List<Tok> t) { T = t; } public override string ToString() => string.Join(" ", T); }
    public sealed class Block : Stmt { public List<Stmt> Body = new List<Stmt>(); }
    public sealed class IfStmt : Stmt { public List<Tok> Cond; public Stmt Then, Else; }
    public sealed class WhileStmt : Stmt { public List<Tok> Cond; public Stmt Body; }
    public sealed class TryStmt : Stmt { public Block Try, Catch; }

    public sealed class Parser
    {
        internal static readonly HashSet<string> Starters = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "select", "insert", "update", "delete", "begin", "end", "if", "else", "while", "set", "declare", "exec", "execute",
            "return", "print", "create", "drop", "alter", "truncate", "use", "raiserror", "throw", "break", "continue", "commit", "rollback", "with", "merge", "grant", "deny", "revoke"
        };

        readonly List<Tok> t; int i;
        Parser(List<Tok> toks) { t = toks; }

        public static List<Stmt> Parse(List<Tok> toks)
        {
            var p = new Parser(toks);
            var r = new List<Stmt>();
            while (true) { var s = p.Statement(); if (s == null) break; r.Add(s); }
            return r;
        }

        bool At(string w, int k = 0) => i + k < t.Count && t[i + k].Is(w);

        Stmt Statement()
        {
            while (At(";")) i++;
            if (i >= t.Count) return null;
            if (At("begin") && !At("tran", 1) && !At("transaction", 1))
            {
                i++;
                if (At("try"))
                {
                    i++;
                    var ts = new TryStmt { Try = BlockUntil("end"), Catch = new Block() };
                    i++; if (At("try")) i++;
                    // A TRY block with no BEGIN CATCH after it is kept here with an empty Catch,
                    // whereas SQL Server requires a CATCH block to follow END TRY directly and
                    // reports a syntax error otherwise.
                    if (At("begin") && At("catch", 1)) { i += 2; ts.Catch = BlockUntil("end"); i++; if (At("catch")) i++; }
                    return ts;
                }
                var b = BlockUntil("end"); i++;
                return b;
            }
            if (At("if") || At("while"))
            {
                bool isIf = At("if"); i++;
                var cond = Until(true);
                var body = Statement();
                if (!isIf) return new WhileStmt { Cond = cond, Body = body };
                var st = new IfStmt { Cond = cond, Then = body };
                while (At(";")) i++;
                if (At("else")) { i++; st.Else = Statement(); }
                return st;
            }
            int start = i;
            if ((At("create") || At("alter")) && IsRoutine(i + 1)) { i = t.Count; return new Simple(t.GetRange(start, i - start)); }
            i++;
            var rest = Until(false, t[start]);
            rest.Insert(0, t[start]);
            return new Simple(rest);
        }

        bool IsRoutine(int k)
        {
            if (k < t.Count && t[k].Is("or")) k += 2;
            return k < t.Count && (t[k].Is("proc") || t[k].Is("procedure") || t[k].Is("function") || t[k].Is("view") || t[k].Is("trigger"));
        }

        Block BlockUntil(string end)
        {
            var b = new Block();
            while (true)
            {
                while (At(";")) i++;
                if (i >= t.Count || At(end)) return b;
                b.Body.Add(Statement());
            }
        }

        // Tokens up to the next statement at depth 0. cond: an IF/WHILE condition (any starter ends it).
        List<Tok> Until(bool cond, Tok first = null)
        {
            var r = new List<Tok>();
            int depth = first != null && first.Is("(") ? 1 : 0; // (SELECT ...) UNION (SELECT ...): the first member's parenthesis is open
            string kind = first?.Text.ToLowerInvariant();
            bool sawValues = false, sawSet = false, sawSelect = false;
            for (; i < t.Count; i++)
            {
                var x = t[i];
                if (x.Is("(") || x.Is("case")) depth++;
                else if (x.Is(")") || (x.Is("end") && depth > 0 && OpenCase(r))) depth--;
                else if (depth == 0)
                {
                    if (x.Is(";")) break;
                    if (x.Kind == K.Word && Starters.Contains(x.Text))
                    {
                        if (cond) break;
                        var prev = r.Count > 0 ? r[r.Count - 1] : first;
                        string w = x.Text.ToLowerInvariant();
                        // words that go on this statement: INSERT ... SELECT/EXEC, UNION SELECT, UPDATE ... SET, CTE ... SELECT,
                        // table hints WITH (...), MERGE's WHEN ... THEN UPDATE/INSERT/DELETE, ON DELETE CASCADE
                        bool cont =
                            w == "select" && (prev.Is("union") || prev.Is("all") || prev.Is("except") || prev.Is("intersect")
                                || kind == "insert" && !sawValues && !sawSelect || kind == "with" && !sawSelect) ||
                            (w == "exec" || w == "execute") && kind == "insert" && !sawValues && !sawSelect ||
                            w == "set" && kind == "update" && !sawSet ||
                            w == "with" && i + 1 < t.Count && t[i + 1].Is("(") ||
                            kind == "merge" && w != "end" ||
                            (kind == "grant" || kind == "deny" || kind == "revoke") && w != "end" && w != "else" && w != "if" ||
                            (w == "delete" || w == "update") && prev.Is("on") && kind != "set"; // not SET NOCOUNT ON + DELETE
                        if (!cont) break;
                        if (w == "select") sawSelect = true;
                        if (w == "set") sawSet = true;
                    }
                    if (x.Is("values")) sawValues = true;
                }
                r.Add(x);
            }
            return r;
        }

        // Whether an END closes a CASE (rather than a BEGIN block): count CASE/END pairs seen.
        static bool OpenCase(List<Tok> r)
        {
            int open = 0;
            foreach (var x in r) { if (x.Is("case")) open++; else if (x.Is("end")) open--; }
            return open > 0;
        }
    }
}
