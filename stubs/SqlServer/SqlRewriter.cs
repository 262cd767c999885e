// A stand-in for SQL Server, for running and testing the suite here (not part of the product).
// SqlRewriter turns the SQL that the suite sends (T-SQL and Jet forms) into SQL that SQLite takes,
// changing only what SQLite cannot read: TOP n, IsNull, SCOPE_IDENTITY(), + and & joining text, #date# and
// culture-formatted dates, True/False, Yes/No comparisons with 1, DELETE *, UPDATE ... JOIN ... SET,
// parenthesised UNION members, N'...' strings. Work is done on tokens outside string literals.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    enum K { Ws, Comment, Str, DStr, Brk, Hash, Num, Word, Op, Group }

    class Node
    {
        public K Kind;
        public string Text;
        public List<Node> Kids;
        public Node(K kind, string text) { Kind = kind; Text = text; }
        public static Node Grp(List<Node> kids) { return new Node(K.Group, null) { Kids = kids }; }
        public bool IsWord(string w) { return Kind == K.Word && string.Equals(Text, w, StringComparison.OrdinalIgnoreCase); }
        public bool IsOp(string o) { return Kind == K.Op && Text == o; }
        public override string ToString()
        {
            if (Kind != K.Group) return Text;
            var sb = new StringBuilder("(");
            foreach (var k in Kids) sb.Append(k.ToString());
            return sb.Append(')').ToString();
        }
    }

    static class SqlRewriter
    {
        // Names of Yes/No (bit) columns, lower case; kept by Database from the schema.
        public static HashSet<string> BitColumns = new HashSet<string>();

        static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
            "select","from","where","and","or","not","on","set","when","then","else","by","in","like","is","as",
            "values","case","return","top","distinct","all","having","between","union","join","into","end" };
        static readonly HashSet<string> ClauseWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
            "where","group","order","inner","left","right","full","cross","join","on","union","having","limit" };

        // ---------- tokens ----------
        public static List<Node> Tokenize(string sql)
        {
            var list = new List<Node>();
            int i = 0, n = sql.Length;
            while (i < n)
            {
                char c = sql[i];
                int s = i;
                if (char.IsWhiteSpace(c)) { while (i < n && char.IsWhiteSpace(sql[i])) i++; list.Add(new Node(K.Ws, sql.Substring(s, i - s))); }
                else if (c == '-' && i + 1 < n && sql[i + 1] == '-') { while (i < n && sql[i] != '\n') i++; list.Add(new Node(K.Comment, sql.Substring(s, i - s))); }
                else if (c == '/' && i + 1 < n && sql[i + 1] == '*') { int e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal); i = e < 0 ? n : e + 2; list.Add(new Node(K.Comment, sql.Substring(s, i - s))); }
                else if (c == '\'' || c == '"' || c == '[')
                {
                    char close = c == '[' ? ']' : c;
                    i++;
                    while (i < n) { if (sql[i] == close) { if (i + 1 < n && sql[i + 1] == close) i += 2; else { i++; break; } } else i++; }
                    list.Add(new Node(c == '\'' ? K.Str : c == '"' ? K.DStr : K.Brk, sql.Substring(s, i - s)));
                }
                else if (c == '#')
                {
                    int e = sql.IndexOf('#', i + 1);
                    // A # followed by another # within 40 characters is read as a Jet date
                    // literal, so a SQL Server temporary-table name such as #t is not kept as a
                    // name when a second # follows closely.
                    if (e > 0 && e - i < 40) { i = e + 1; list.Add(new Node(K.Hash, sql.Substring(s, i - s))); }
                    else { i++; list.Add(new Node(K.Op, "#")); }
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(sql[i + 1])))
                {
                    while (i < n && (char.IsLetterOrDigit(sql[i]) || sql[i] == '.')) i++;
                    list.Add(new Node(K.Num, sql.Substring(s, i - s)));
                }
                else if (char.IsLetter(c) || c == '_' || c == '@')
                {
                    while (i < n && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@' || sql[i] == '$')) i++;
                    list.Add(new Node(K.Word, sql.Substring(s, i - s)));
                }
                else
                {
                    string two = i + 1 < n ? sql.Substring(i, 2) : null;
                    if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "||") { i += 2; list.Add(new Node(K.Op, two)); }
                    else { i++; list.Add(new Node(K.Op, c.ToString())); }
                }
            }
            return list;
        }

        public static List<Node> Tree(List<Node> toks)
        {
            int pos = 0;
            return Tree(toks, ref pos);
        }

        static List<Node> Tree(List<Node> toks, ref int pos)
        {
            var list = new List<Node>();
            while (pos < toks.Count)
            {
                var t = toks[pos++];
                if (t.IsOp("(")) list.Add(Node.Grp(Tree(toks, ref pos)));
                else if (t.IsOp(")")) return list;
                else list.Add(t);
            }
            return list;
        }

        public static string Text(IEnumerable<Node> nodes) { var sb = new StringBuilder(); foreach (var x in nodes) sb.Append(x.ToString()); return sb.ToString(); }

        // Splits a script or batch into statements at ';' outside literals, comments and parentheses.
        public static List<string> SplitStatements(string sql)
        {
            var result = new List<string>();
            var cur = new StringBuilder();
            int depth = 0;
            foreach (var t in Tokenize(sql))
            {
                if (t.IsOp("(")) depth++;
                if (t.IsOp(")")) depth--;
                if (depth <= 0 && (t.IsOp(";") || (t.IsWord("GO") && IsLineAlone(cur))))
                {
                    if (cur.ToString().Trim().Length > 0) result.Add(cur.ToString());
                    cur.Clear();
                    depth = 0;
                }
                else cur.Append(t.Text);
            }
            if (cur.ToString().Trim().Length > 0 && Tokenize(cur.ToString()).Any(x => x.Kind != K.Ws && x.Kind != K.Comment)) result.Add(cur.ToString());
            return result;
        }

        static bool IsLineAlone(StringBuilder cur)
        {
            string s = cur.ToString();
            int nl = s.LastIndexOf('\n');
            return nl >= 0 ? s.Substring(nl).Trim().Length == 0 : s.Trim().Length == 0;
        }

        // ---------- rewrite ----------
        public static string Rewrite(string sql)
        {
            var tree = Tree(Tokenize(sql));
            tree = RewriteList(tree);
            tree = UpdateJoin(tree);
            return Text(tree);
        }

        static int Next(List<Node> l, int i) { i++; while (i < l.Count && (l[i].Kind == K.Ws || l[i].Kind == K.Comment)) i++; return i; }
        static int Prev(List<Node> l, int i) { i--; while (i >= 0 && (l[i].Kind == K.Ws || l[i].Kind == K.Comment)) i--; return i; }
        static bool IsSelectGroup(Node g) { if (g.Kind != K.Group) return false; int f = Next(g.Kids, -1); return f < g.Kids.Count && g.Kids[f].IsWord("select"); }

        static bool IsOperand(Node x)
        {
            return x.Kind == K.Str || x.Kind == K.DStr || x.Kind == K.Brk || x.Kind == K.Num || x.Kind == K.Group || x.Kind == K.Hash
                || (x.Kind == K.Word && !Keywords.Contains(x.Text));
        }

        // The first T of a T.column among the first n nodes, looking into parentheses too.
        static Node Qualifier(List<Node> l, int n)
        {
            for (int j = 0; j < n; j++)
            {
                if (l[j].Kind == K.Group) { var g = Qualifier(l[j].Kids, l[j].Kids.Count); if (g != null) return g; }
                else if ((l[j].Kind == K.Word || l[j].Kind == K.Brk) && !Keywords.Contains(l[j].Text) && Next(l, j) < n && l[Next(l, j)].IsOp(".")) return l[j];
            }
            return null;
        }

        static List<Node> RewriteList(List<Node> l)
        {
            // inner groups first
            foreach (var g in l.Where(x => x.Kind == K.Group)) g.Kids = RewriteList(g.Kids);

            // literals: dates, N'..', True/False
            for (int i = 0; i < l.Count; i++)
            {
                var x = l[i];
                if (x.Kind == K.Str || x.Kind == K.Hash)
                {
                    // Every quoted string that reads as a date is rewritten to ISO form, even one
                    // meant for a text column or a LIKE pattern, where SQL Server would keep the
                    // text as written.
                    string iso = IsoDate(x.Text.Substring(1, x.Text.Length - 2));
                    if (iso != null) l[i] = new Node(K.Str, "'" + iso + "'");
                    else if (x.Kind == K.Hash) l[i] = new Node(K.Str, "'" + x.Text.Substring(1, x.Text.Length - 2) + "'");
                    if (i > 0 && l[i - 1].Kind == K.Word && (l[i - 1].Text == "N" || l[i - 1].Text == "n")) { l.RemoveAt(i - 1); i--; }
                }
                else if (x.Kind == K.Word && (x.IsWord("true") || x.IsWord("false")))
                {
                    int p = Prev(l, i);
                    // True and False become -1 and 0, but SQL Server has no such keywords and
                    // would take them as column names.
                    if (p < 0 || !l[p].IsOp(".")) l[i] = new Node(K.Num, x.IsWord("true") ? "-1" : "0");
                }
            }

            // SCOPE_IDENTITY() -> last_insert_rowid(), which SQLite keeps per connection and restores after a trigger
            for (int i = 0; i < l.Count; i++)
                if (l[i].IsWord("scope_identity")) l[i] = new Node(K.Word, "last_insert_rowid");

            // IsNull(x) -> (x IS NULL); IsNull(a, b) -> ifnull(a, b)
            for (int i = 0; i < l.Count; i++)
            {
                if (!l[i].IsWord("isnull")) continue;
                int g = Next(l, i);
                if (g >= l.Count || l[g].Kind != K.Group) continue;
                var args = SplitCommas(l[g].Kids);
                // A one-argument IsNull is accepted and read as the Jet test x IS NULL, although
                // SQL Server's ISNULL takes exactly two arguments.
                if (args.Count == 1)
                {
                    var kids = new List<Node>(args[0]) { new Node(K.Ws, " "), new Node(K.Word, "IS"), new Node(K.Ws, " "), new Node(K.Word, "NULL") };
                    l.RemoveRange(i, g - i + 1);
                    l.Insert(i, Node.Grp(kids));
                }
                else l[i] = new Node(K.Word, "ifnull");
            }

            // + joining text -> ||  (a + with a number literal on either side stays arithmetic)
            for (int i = 0; i < l.Count; i++)
            {
                if (!l[i].IsOp("+")) continue;
                int p = Prev(l, i), q = Next(l, i);
                if (p < 0 || !IsOperand(l[p])) continue;
                // Whether + joins text is decided from the tokens alone: it stays arithmetic only
                // when a number literal stands beside it. SQL Server decides by the operands' data
                // types, so two numeric columns added together are joined as text here.
                if (l[p].Kind == K.Num || (q < l.Count && l[q].Kind == K.Num)) continue;
                l[i] = new Node(K.Op, "||");
            }

            // & (Jet) -> ifnull(a,'') || ifnull(b,'')
            for (int i = 0; i < l.Count; i++)
            {
                if (!l[i].IsOp("&")) continue;
                int ls = OperandStart(l, Prev(l, i));
                int le = Prev(l, i);
                if (ls < 0) continue;
                var left = WrapIfNull(l.GetRange(ls, le - ls + 1));
                l.RemoveRange(ls, le - ls + 1); l.Insert(ls, left[1]); l.Insert(ls, left[0]);
                i = ls + 2; while (!l[i].IsOp("&")) i++;
                l[i] = new Node(K.Op, "||");
                int rs = Next(l, i), re = OperandEnd(l, rs);
                if (rs >= l.Count || re < rs) continue;
                var right = WrapIfNull(l.GetRange(rs, re - rs + 1));
                l.RemoveRange(rs, re - rs + 1); l.Insert(rs, right[1]); l.Insert(rs, right[0]);
            }

            // Yes/No column = 1  ->  <> 0  (stored as -1 like Access; 1 and -1 both mean Yes)
            for (int i = 0; i < l.Count; i++)
            {
                if (!(l[i].IsOp("=") || l[i].IsOp("<>") || l[i].IsOp("!="))) continue;
                int p = Prev(l, i), q = Next(l, i);
                if (p < 0 || q >= l.Count || l[q].Kind != K.Num || l[q].Text != "1") continue;
                if (!(l[p].Kind == K.Word || l[p].Kind == K.Brk)) continue;
                string name = l[p].Text.Trim('[', ']').ToLowerInvariant();
                if (!BitColumns.Contains(name) || InSetClause(l, p)) continue;
                l[i] = new Node(K.Op, l[i].IsOp("=") ? "<>" : "=");
                l[q] = new Node(K.Num, "0");
            }

            // SELECT T.x ... FROM (SELECT ...) with no alias: Access lets the outer query name the derived
            // table's columns by their source table T, so the derived table gets T as its alias.
            for (int i = 0; i < l.Count; i++)
            {
                if (!IsSelectGroup(l[i])) continue;
                int p = Prev(l, i), q = Next(l, i);
                if (p < 0 || !(l[p].IsWord("from") || l[p].IsWord("join"))) continue;
                if (q < l.Count && (l[q].Kind == K.Brk || (l[q].Kind == K.Word && !ClauseWords.Contains(l[q].Text)))) continue;
                var t = Qualifier(l, p);
                if (t == null) continue;
                // SQL Server rejects a derived table without an alias, but here one is supplied
                // from the first T.column qualifier found before it.
                l.Insert(i + 1, new Node(K.Ws, " "));
                l.Insert(i + 2, new Node(K.Brk, t.Kind == K.Brk ? t.Text : "[" + t.Text + "]"));
            }

            // DELETE * FROM -> DELETE FROM
            int d = Next(l, -1);
            // DELETE * FROM, which SQL Server rejects, is accepted here and run as DELETE FROM.
            if (d < l.Count && l[d].IsWord("delete")) { int st = Next(l, d); if (st < l.Count && l[st].IsOp("*")) l.RemoveAt(st); }

            // (SELECT ...) UNION (SELECT ...) -> members without parentheses
            for (int i = 0; i < l.Count; i++)
            {
                if (!IsSelectGroup(l[i])) continue;
                int p = Prev(l, i), q = Next(l, i);
                bool nearUnion = (p >= 0 && IsSetOp(l, p)) || (q < l.Count && l[q].IsWord("union")) || (q < l.Count && l[q].IsWord("except")) || (q < l.Count && l[q].IsWord("intersect"));
                if (!nearUnion) continue;
                var kids = l[i].Kids; l.RemoveAt(i); l.InsertRange(i, kids); i += kids.Count - 1;
            }

            // SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n
            for (int i = 0; i < l.Count; i++)
            {
                if (!l[i].IsWord("top")) continue;
                int p = Prev(l, i);
                if (p < 0 || !(l[p].IsWord("select") || l[p].IsWord("distinct") || l[p].IsWord("all"))) continue;
                int q = Next(l, i);
                if (q >= l.Count) continue;
                string n = l[q].Kind == K.Num ? l[q].Text : l[q].Kind == K.Group ? Text(l[q].Kids).Trim() : null;
                if (n == null) continue;
                int end = q;
                int r = Next(l, q);
                // TOP n PERCENT becomes LIMIT n, a count of rows rather than a percentage as in
                // SQL Server, and TOP 100 PERCENT is dropped altogether.
                if (r < l.Count && l[r].IsWord("percent")) { end = r; if (n == "100") n = null; }
                l.RemoveRange(i, end - i + 1);
                if (n == null) continue;
                // the LIMIT goes at the end of this SELECT: before a UNION at this level, else at the end
                int at = l.Count;
                for (int j = i; j < l.Count; j++) if (l[j].IsWord("union") || l[j].IsWord("except") || l[j].IsWord("intersect")) { at = j; break; }
                while (at > i && (l[at - 1].Kind == K.Ws || l[at - 1].IsOp(";"))) at--;
                l.Insert(at, new Node(K.Word, " LIMIT " + n));
            }
            return l;
        }

        // true when index p stands in the SET list of an UPDATE (an assignment, not a comparison)
        static bool InSetClause(List<Node> l, int p)
        {
            for (int j = p - 1; j >= 0; j--)
            {
                if (l[j].Kind != K.Word) continue;
                if (l[j].IsWord("set")) return true;
                if (l[j].IsWord("where") || l[j].IsWord("on") || l[j].IsWord("having") || l[j].IsWord("when") || l[j].IsWord("select")) return false;
            }
            return false;
        }

        static bool IsSetOp(List<Node> l, int p)
        {
            if (l[p].IsWord("union") || l[p].IsWord("except") || l[p].IsWord("intersect")) return true;
            if (l[p].IsWord("all")) { int pp = Prev(l, p); return pp >= 0 && l[pp].IsWord("union"); }
            return false;
        }

        static Node[] WrapIfNull(List<Node> operand)
        {
            var kids = new List<Node>(operand) { new Node(K.Op, ","), new Node(K.Str, "''") };
            return new[] { new Node(K.Word, "ifnull"), Node.Grp(kids) };
        }

        // Start index of the operand that ends at index e (a.b, [x].[y], f(...), literal, group).
        static int OperandStart(List<Node> l, int e)
        {
            if (e < 0 || !IsOperand(l[e])) return -1;
            int s = e;
            if (l[s].Kind == K.Group && s > 0 && l[s - 1].Kind == K.Word) s--;
            while (s >= 2 && l[s - 1].IsOp(".") && (l[s - 2].Kind == K.Word || l[s - 2].Kind == K.Brk)) s -= 2;
            return s;
        }

        static int OperandEnd(List<Node> l, int s)
        {
            if (s >= l.Count || !IsOperand(l[s])) return s - 1;
            int e = s;
            if (l[e].Kind == K.Word && e + 1 < l.Count && l[e + 1].Kind == K.Group) return e + 1;
            while (e + 2 < l.Count && l[e + 1].IsOp(".") && (l[e + 2].Kind == K.Word || l[e + 2].Kind == K.Brk)) e += 2;
            return e;
        }

        public static List<List<Node>> SplitCommas(List<Node> l)
        {
            var res = new List<List<Node>> { new List<Node>() };
            foreach (var x in l) { if (x.IsOp(",")) res.Add(new List<Node>()); else res[res.Count - 1].Add(x); }
            return res;
        }

        // UPDATE a INNER JOIN b ON cond SET x = ... [WHERE w]  ->  UPDATE a SET x = ... FROM b WHERE cond [AND (w)]
        static List<Node> UpdateJoin(List<Node> l)
        {
            int u = Next(l, -1);
            if (u >= l.Count || !l[u].IsWord("update")) return l;
            int join = -1, on = -1, set = -1, where = -1, kindStart = -1;
            for (int i = u + 1; i < l.Count; i++)
            {
                if (set < 0 && join < 0 && (l[i].IsWord("inner") || l[i].IsWord("left"))) kindStart = i;
                if (set < 0 && join < 0 && l[i].IsWord("join")) join = i;
                else if (set < 0 && join >= 0 && on < 0 && l[i].IsWord("on")) on = i;
                else if (set < 0 && l[i].IsWord("set")) set = i;
                else if (set >= 0 && where < 0 && l[i].IsWord("where")) where = i;
            }
            if (join < 0 || on < 0 || set < 0) return l;
            if (kindStart < 0) kindStart = join;
            var target = l.GetRange(u + 1, kindStart - u - 1);
            var joined = l.GetRange(join + 1, on - join - 1);
            var cond = l.GetRange(on + 1, set - on - 1);
            int setEnd = where < 0 ? l.Count : where;
            var assigns = SplitCommas(l.GetRange(set + 1, setEnd - set - 1));
            var sb = new StringBuilder("UPDATE" + Text(target) + " SET ");
            for (int a = 0; a < assigns.Count; a++)
            {
                var asg = assigns[a];
                int eq = asg.FindIndex(x => x.IsOp("="));
                // SQLite takes no table name before the column being set
                int dot = asg.FindLastIndex(eq, x => x.IsOp("."));
                if (dot >= 0) asg = asg.Skip(dot + 1).ToList();
                sb.Append(a > 0 ? "," : "").Append(Text(asg));
            }
            sb.Append(" FROM ").Append(Text(joined)).Append(" WHERE (").Append(Text(cond)).Append(')');
            if (where >= 0) sb.Append(" AND (").Append(Text(l.GetRange(where + 1, l.Count - where - 1)).TrimEnd().TrimEnd(';')).Append(')');
            return Tree(Tokenize(sb.ToString()));
        }

        // ---------- dates ----------
        static readonly Regex UsDate = new Regex(@"^\s*(\d{1,2})/(\d{1,2})/(\d{4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2}))?\s*([AaPp][Mm])?)?\s*$");
        static readonly Regex IsoDateRx = new Regex(@"^\s*(\d{4})-(\d{1,2})-(\d{1,2})(?:[ T](\d{1,2}):(\d{2})(?::(\d{2})(\.\d+)?)?)?\s*$");

        // A date written as FormatDate writes it (M/d/yyyy h:mm:ss tt or MM/dd/yyyy HH:mm:ss) or ISO,
        // as 'yyyy-MM-dd HH:mm:ss'; null when the text is not a date.
        public static string IsoDate(string s)
        {
            int y, mo, d, h = 0, mi = 0, se = 0; string frac = "";
            var m = UsDate.Match(s);
            if (m.Success)
            {
                mo = int.Parse(m.Groups[1].Value); d = int.Parse(m.Groups[2].Value); y = int.Parse(m.Groups[3].Value);
                if (m.Groups[4].Success) { h = int.Parse(m.Groups[4].Value); mi = int.Parse(m.Groups[5].Value); }
                if (m.Groups[6].Success) se = int.Parse(m.Groups[6].Value);
                if (m.Groups[7].Success) { bool pm = char.ToUpperInvariant(m.Groups[7].Value[0]) == 'P'; if (h == 12) h = 0; if (pm) h += 12; }
            }
            else
            {
                m = IsoDateRx.Match(s);
                if (!m.Success) return null;
                y = int.Parse(m.Groups[1].Value); mo = int.Parse(m.Groups[2].Value); d = int.Parse(m.Groups[3].Value);
                if (m.Groups[4].Success) { h = int.Parse(m.Groups[4].Value); mi = int.Parse(m.Groups[5].Value); }
                if (m.Groups[6].Success) se = int.Parse(m.Groups[6].Value);
                if (m.Groups[7].Success) frac = m.Groups[7].Value;
            }
            if (mo < 1 || mo > 12 || d < 1 || d > 31 || h > 23 || mi > 59 || se > 59) return null;
            return string.Format(CultureInfo.InvariantCulture, "{0:0000}-{1:00}-{2:00} {3:00}:{4:00}:{5:00}{6}", y, mo, d, h, mi, se, frac);
        }

        public static string IsoDate(DateTime t)
        {
            return t.ToString(t.Millisecond == 0 ? "yyyy-MM-dd HH:mm:ss" : "yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
        }
    }
}
