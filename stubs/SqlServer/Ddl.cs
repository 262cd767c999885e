// A stand-in for SQL Server, for running and testing the suite here (not part of the product).
// Ddl: CREATE TABLE in T-SQL (or Jet) form -> SQLite: IDENTITY -> INTEGER PRIMARY KEY AUTOINCREMENT,
// text columns COLLATE NOCASE (SQL Server compares without regard to case), declared types kept so
// results go out typed; Yes/No (bit) columns hold -1/0 as in Access, kept so by triggers.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    static class Ddl
    {
        /// <summary>
        /// SQL Server acts on these index and storage options, but here they are simply dropped
        /// from constraint and column definitions.
        /// </summary>
        static readonly string[] Clutter = { "CLUSTERED", "NONCLUSTERED", "ASC", "TEXTIMAGE_ON" };

        public static string CreateTable(string stmt)
        {
            var l = SqlRewriter.Tree(SqlRewriter.Tokenize(stmt));
            int g = l.FindIndex(x => x.Kind == K.Group);
            if (g < 0 || !l.Take(g).Any(x => x.IsWord("table"))) return SqlRewriter.Rewrite(stmt);
            var defs = SqlRewriter.SplitCommas(l[g].Kids).Select(d => d.Where(x => x.Kind != K.Comment).ToList()).ToList();
            string identity = null;
            var outDefs = new List<string>();
            foreach (var d in defs)
            {
                var words = d.Where(x => x.Kind != K.Ws).ToList();
                if (words.Count == 0) continue;
                if (words[0].IsWord("constraint") || words[0].IsWord("primary") || words[0].IsWord("unique") || words[0].IsWord("foreign") || words[0].IsWord("check"))
                {
                    outDefs.Add(Clean(words));
                    continue;
                }
                string name = words[0].Text;
                if (words.Any(x => x.IsWord("identity")))
                {
                    identity = name.Trim('[', ']', '"');
                    // The IDENTITY seed and increment are dropped along with the declared type, so
                    // numbering here starts at 1 and steps by 1 even where SQL Server would follow
                    // IDENTITY(seed, increment).
                    outDefs.Add(name + " INTEGER PRIMARY KEY AUTOINCREMENT");
                    continue;
                }
                var rest = words.Skip(1).ToList();
                // a (max) size is no number to SQLite
                if (rest.Count > 1 && rest[1].Kind == K.Group && SqlRewriter.Text(rest[1].Kids).Trim().ToLowerInvariant() == "max") rest.RemoveAt(1);
                int col = rest.FindIndex(x => x.IsWord("collate"));
                // An explicit COLLATE clause is removed and every text column then gets NOCASE, so
                // a column declared case-sensitive in SQL Server compares without regard to case
                // here.
                if (col >= 0) rest.RemoveRange(col, Math.Min(2, rest.Count - col));
                string type = rest.Count > 0 ? rest[0].Text : "";
                var c = new Column();
                bool text = rest.Count > 0 && KindOfDeclared(type, c) && c.Kind == ColKind.Text;
                int typeEnd = rest.Count > 1 && rest[1].Kind == K.Group ? 2 : 1;
                var sb = new StringBuilder(name);
                for (int i = 0; i < rest.Count; i++)
                {
                    sb.Append(' ').Append(rest[i].ToString());
                    if (text && i == typeEnd - 1) sb.Append(" COLLATE NOCASE");
                }
                outDefs.Add(Clean(SqlRewriter.Tokenize(sb.ToString()).Where(x => x.Kind != K.Ws).ToList()));
            }
            if (identity != null)
                outDefs.RemoveAll(d => Regex.IsMatch(d, @"PRIMARY\s+KEY\s*\(\s*[\[""]?" + Regex.Escape(identity) + @"[\]""]?\s*\)", RegexOptions.IgnoreCase) && !d.Contains(","));
            return SqlRewriter.Text(l.Take(g)) + "(" + string.Join(", ", outDefs) + ")";
        }

        static string Clean(List<Node> words)
        {
            return string.Join(" ", words.Where(x => !Clutter.Any(c => x.IsWord(c))).Select(x => x.ToString())).Replace(" (", "(");
        }

        // Maps a declared type to a TDS column kind; false when there is none (an expression).
        public static bool KindOfDeclared(string decl, Column c)
        {
            if (string.IsNullOrEmpty(decl)) return false;
            var m = Regex.Match(decl.Trim(), @"^([A-Za-z_ ]+?)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+))?\s*\))?(\s+.*)?$");
            string t = (m.Success ? m.Groups[1].Value : decl).ToLowerInvariant().Trim();
            switch (t)
            {
                case "tinyint": c.Kind = ColKind.TinyInt; return true;
                case "smallint": c.Kind = ColKind.SmallInt; return true;
                case "int": case "integer": case "counter": case "autoincrement": case "long": case "int32": case "mediumint": c.Kind = ColKind.Int; return true;
                case "bigint": c.Kind = ColKind.BigInt; return true;
                case "bit": case "yesno": case "logical": case "boolean": c.Kind = ColKind.Bit; return true;
                case "float": case "real": case "double": case "number": case "single": c.Kind = ColKind.Float; return true;
                case "money": case "smallmoney": case "currency": c.Kind = ColKind.Money; return true;
                case "decimal": case "numeric":
                    c.Kind = ColKind.Decimal;
                    if (m.Groups[2].Success) c.Precision = byte.Parse(m.Groups[2].Value);
                    c.Scale = m.Groups[3].Success ? byte.Parse(m.Groups[3].Value) : (byte)0;
                    return true;
                // A date column is reported as datetime, and a time column (below) as text, unlike
                // SQL Server, which has separate date and time types.
                case "datetime": case "date": case "smalldatetime": case "datetime2": c.Kind = ColKind.DateTime; return true;
                case "char": case "nchar": case "varchar": case "nvarchar": case "text": case "ntext": case "memo": case "longtext":
                case "string": case "uniqueidentifier": case "xml": case "time": case "sysname": case "character":
                    c.Kind = ColKind.Text; return true;
            }
            return false;   // Int64, Object ... from the reader: no declared type
        }

        static List<KeyValuePair<string, List<string>>> BitColumnsByTable(SqliteConnection c, out HashSet<string> other)
        {
            var tables = new List<string>();
            using (var cmd = c.CreateCommand())
            {
                cmd.CommandText = "SELECT name FROM main.sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%'";
                using (var r = cmd.ExecuteReader()) while (r.Read()) tables.Add(r.GetString(0));
            }
            var res = new List<KeyValuePair<string, List<string>>>();
            other = new HashSet<string>();
            foreach (var t in tables)
            {
                var bits = new List<string>();
                using (var cmd = c.CreateCommand())
                {
                    cmd.CommandText = "SELECT name, type FROM pragma_table_info(@t)";
                    cmd.Parameters.Add(new SqliteParameter("@t", t));
                    using (var r = cmd.ExecuteReader())
                        while (r.Read())
                        {
                            var col = new Column();
                            if (KindOfDeclared(r.GetString(1), col) && col.Kind == ColKind.Bit) bits.Add(r.GetString(0));
                            else other.Add(r.GetString(0).ToLowerInvariant());
                        }
                }
                res.Add(new KeyValuePair<string, List<string>>(t, bits));
            }
            return res;
        }

        // Yes/No names used only for bit columns (a name that is a number elsewhere is left alone).
        public static void LoadBitColumns(SqliteConnection c)
        {
            HashSet<string> other;
            var set = new HashSet<string>();
            foreach (var t in BitColumnsByTable(c, out other)) foreach (var b in t.Value) set.Add(b.ToLowerInvariant());
            set.ExceptWith(other);
            SqlRewriter.BitColumns = set;
        }

        // After every insert or update, a Yes/No value other than 0 is stored as -1 (True in VB and Access).
        public static void BitTriggers(SqliteConnection c)
        {
            HashSet<string> other;
            foreach (var t in BitColumnsByTable(c, out other))
            {
                string q = "[" + t.Key + "]";
                foreach (var ev in new[] { "INSERT", "UPDATE" })
                {
                    string trig = "[yesno_" + ev.ToLowerInvariant() + "_" + t.Key + "]";
                    Run(c, "DROP TRIGGER IF EXISTS " + trig);
                    if (t.Value.Count == 0) continue;
                    string sets = string.Join(", ", t.Value.Select(b => "[" + b + "] = CASE WHEN [" + b + "] <> 0 THEN -1 ELSE [" + b + "] END"));
                    string cond = string.Join(" OR ", t.Value.Select(b => "([" + b + "] <> 0 AND [" + b + "] <> -1)"));
                    // SQL Server stores any nonzero bit as 1, but this trigger rewrites it to -1,
                    // so reads give -1 where SQL Server would give 1.
                    Run(c, "CREATE TRIGGER " + trig + " AFTER " + ev + " ON " + q + " BEGIN UPDATE " + q + " SET " + sets + " WHERE rowid = NEW.rowid AND (" + cond + "); END");
                }
            }
        }

        static void Run(SqliteConnection c, string sql) { using (var cmd = c.CreateCommand()) { cmd.CommandText = sql; cmd.ExecuteNonQuery(); } }
    }
}
