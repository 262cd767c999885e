// A stand-in for SQL Server, for running and testing the suite here (not part of the product).
// Database: one SQLite file (through Mono.Data.Sqlite) shared by every client connection. Builds the
// file from the T-SQL schema script when it does not exist, runs statements, and types each result
// column from its declared type (int, bigint, float, money/decimal, datetime, bit, text).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    enum ColKind { TinyInt, SmallInt, Int, BigInt, Bit, Float, Money, Decimal, DateTime, Text }

    class Column
    {
        public string Name;
        public ColKind Kind;
        public byte Precision = 18, Scale;
    }

    class Result
    {
        public Column[] Columns;          // null for a statement without a result set
        public List<object[]> Rows = new List<object[]>();
        public long Count = -1;           // rows changed by INSERT/UPDATE/DELETE, rows read by SELECT
        public byte CurCmd;               // TDS current-command code for DONE
    }

    class SqlError : Exception
    {
        public int Number;
        public SqlError(int number, string message) : base(message) { Number = number; }
    }

    class Session : IDisposable
    {
        public static string FilePath;
        static readonly object DbLock = new object();
        public string Catalog = "GARVADOR";
        SqliteConnection conn;
        public bool InTransaction;

        public Session()
        {
            lock (DbLock) conn = Open(FilePath);
            // Only these four INFORMATION_SCHEMA views exist here, rebuilt from sqlite_master
            // before any statement that names them. SQL Server has more, such as VIEWS, ROUTINES
            // and REFERENTIAL_CONSTRAINTS.
            Exec("ATTACH DATABASE ':memory:' AS INFORMATION_SCHEMA");
            Exec("CREATE TABLE INFORMATION_SCHEMA.TABLES (TABLE_CATALOG nvarchar(128) COLLATE NOCASE, TABLE_SCHEMA nvarchar(128) COLLATE NOCASE, TABLE_NAME nvarchar(128) COLLATE NOCASE, TABLE_TYPE varchar(10) COLLATE NOCASE)");
            Exec("CREATE TABLE INFORMATION_SCHEMA.COLUMNS (TABLE_CATALOG nvarchar(128) COLLATE NOCASE, TABLE_SCHEMA nvarchar(128) COLLATE NOCASE, TABLE_NAME nvarchar(128) COLLATE NOCASE, COLUMN_NAME nvarchar(128) COLLATE NOCASE, ORDINAL_POSITION int, COLUMN_DEFAULT nvarchar(4000), IS_NULLABLE varchar(3), DATA_TYPE nvarchar(128), CHARACTER_MAXIMUM_LENGTH int, CHARACTER_OCTET_LENGTH int, NUMERIC_PRECISION tinyint, NUMERIC_PRECISION_RADIX smallint, NUMERIC_SCALE int, DATETIME_PRECISION smallint, CHARACTER_SET_CATALOG nvarchar(128), CHARACTER_SET_SCHEMA nvarchar(128), CHARACTER_SET_NAME nvarchar(128), COLLATION_CATALOG nvarchar(128), COLLATION_SCHEMA nvarchar(128), COLLATION_NAME nvarchar(128), DOMAIN_CATALOG nvarchar(128), DOMAIN_SCHEMA nvarchar(128), DOMAIN_NAME nvarchar(128))");
            Exec("CREATE TABLE INFORMATION_SCHEMA.TABLE_CONSTRAINTS (CONSTRAINT_CATALOG nvarchar(128) COLLATE NOCASE, CONSTRAINT_SCHEMA nvarchar(128) COLLATE NOCASE, CONSTRAINT_NAME nvarchar(128) COLLATE NOCASE, TABLE_CATALOG nvarchar(128) COLLATE NOCASE, TABLE_SCHEMA nvarchar(128) COLLATE NOCASE, TABLE_NAME nvarchar(128) COLLATE NOCASE, CONSTRAINT_TYPE varchar(11) COLLATE NOCASE, IS_DEFERRABLE varchar(2), INITIALLY_DEFERRED varchar(2))");
            Exec("CREATE TABLE INFORMATION_SCHEMA.KEY_COLUMN_USAGE (CONSTRAINT_CATALOG nvarchar(128) COLLATE NOCASE, CONSTRAINT_SCHEMA nvarchar(128) COLLATE NOCASE, CONSTRAINT_NAME nvarchar(128) COLLATE NOCASE, TABLE_CATALOG nvarchar(128) COLLATE NOCASE, TABLE_SCHEMA nvarchar(128) COLLATE NOCASE, TABLE_NAME nvarchar(128) COLLATE NOCASE, COLUMN_NAME nvarchar(128) COLLATE NOCASE, ORDINAL_POSITION int)");
        }

        static Session() { SqliteFunction.RegisterFunction(typeof(StrFunction)); }

        // WAL: readers go on while one connection holds a transaction
        static SqliteConnection Open(string path)
        {
            var c = new SqliteConnection("Data Source=" + path + ";Version=3;Default Timeout=0;Journal Mode=WAL;");
            c.Open();
            return c;
        }

        // CommandTimeout 0: a locked file fails at once here, and Locked() tries again after a short wait
        void Exec(string sql) { using (var cmd = conn.CreateCommand()) { cmd.CommandText = sql; cmd.CommandTimeout = 0; cmd.ExecuteNonQuery(); } }

        public void Dispose()
        {
            lock (DbLock)
            {
                try { conn.Dispose(); } catch { }
                InTransaction = false;
                if (owner == this) owner = null;
                Monitor.PulseAll(DbLock);
            }
        }

        // Statements run one at a time under the shared lock. A client transaction owns the file until
        // it ends: other connections may read meanwhile (WAL), but their writes wait for it.
        static Session owner;

        T Locked<T>(bool write, Func<T> f)
        {
            // A lock wait ends after 30 seconds with error 1222 here, while SQL Server's default
            // LOCK_TIMEOUT of -1 waits without limit.
            var until = DateTime.UtcNow.AddSeconds(30);
            lock (DbLock)
            {
                while (true)
                {
                    if (!write || owner == null || owner == this)
                    {
                        try { return f(); }
                        catch (SqliteException e) when ((e.ErrorCode == SQLiteErrorCode.Busy || e.ErrorCode == SQLiteErrorCode.Locked) && DateTime.UtcNow < until) { }
                        finally
                        {
                            if (owner == this && !InTransaction) owner = null;
                            if (owner == null && InTransaction) owner = this;
                            Monitor.PulseAll(DbLock);
                        }
                    }
                    var left = until - DateTime.UtcNow;
                    if (left <= TimeSpan.Zero) throw new SqlError(1222, "Lock request time out period exceeded.");
                    Monitor.Wait(DbLock, left < TimeSpan.FromMilliseconds(50) ? left : TimeSpan.FromMilliseconds(50));
                }
            }
        }

        // ---------- transactions (TDS transaction-manager requests) ----------
        public void Begin() { Locked(true, () => { Exec("BEGIN IMMEDIATE"); InTransaction = true; return 0; }); }
        public void Commit() { NeedTran(); Locked(true, () => { Exec("COMMIT"); InTransaction = false; return 0; }); }
        public void Save(string name) { NeedTran(); Locked(true, () => { Exec("SAVEPOINT " + Quote(name)); return 0; }); }
        public void Rollback(string name)
        {
            NeedTran();
            Locked(true, () =>
            {
                try
                {
                    if (string.IsNullOrEmpty(name)) { Exec("ROLLBACK"); InTransaction = false; }
                    else Exec("ROLLBACK TO " + Quote(name));
                }
                catch (SqliteException e) when (e.Message.Contains("no transaction is active"))
                {
                    InTransaction = false;
                    throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                }
                return 0;
            });
        }
        void NeedTran() { if (!InTransaction) throw new SqlError(3903, "The ROLLBACK/COMMIT request has no corresponding BEGIN TRANSACTION."); }
        public void Reset() { if (InTransaction) { try { Locked(true, () => { Exec("ROLLBACK"); InTransaction = false; return 0; }); } catch { } } }
        static string Quote(string name) { return "\"" + name.Replace("\"", "\"\"") + "\""; }

        // ---------- statements ----------
        public List<Result> Run(string batch, IList<KeyValuePair<string, object>> parameters)
        {
            var results = new List<Result>();
            foreach (var stmt in SqlRewriter.SplitStatements(batch))
            {
                string first = FirstWord(stmt);
                // These statements are skipped, where SQL Server would apply SET options, switch
                // databases with USE and send PRINT text as a message. GO is a client batch
                // separator that SQL Server rejects as syntax.
                if (first == "SET" || first == "USE" || first == "GO" || first == "PRINT") { results.Add(new Result()); continue; }
                results.Add(Locked(first != "SELECT", () => RunOne(stmt, first, parameters)));
            }
            if (results.Count == 0) results.Add(new Result());
            return results;
        }

        static string FirstWord(string stmt)
        {
            var m = Regex.Match(stmt, @"^(?:\s|--[^\n]*\n|/\*.*?\*/|\()*([A-Za-z]+)", RegexOptions.Singleline);
            return m.Success ? m.Groups[1].Value.ToUpperInvariant() : "";
        }

        Result RunOne(string stmt, string first, IList<KeyValuePair<string, object>> parameters)
        {
            string sql = first == "CREATE" ? Ddl.CreateTable(stmt) : SqlRewriter.Rewrite(stmt);
            if (sql.IndexOf("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) >= 0) FillInformationSchema();
            var res = new Result();
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sql;
                    cmd.CommandTimeout = 0;
                    if (parameters != null)
                        foreach (var p in parameters)
                            if (sql.IndexOf(p.Key, StringComparison.OrdinalIgnoreCase) >= 0) cmd.Parameters.Add(new SqliteParameter(p.Key, ToSqlite(p.Value)));
                    using (var r = cmd.ExecuteReader())
                    {
                        if (r.FieldCount > 0 && (first == "SELECT" || first == "WITH" || first == "PRAGMA" || first == "VALUES" || first == "EXEC"))
                        {
                            ReadRows(r, res);
                            res.Count = res.Rows.Count;
                            res.CurCmd = 0xC1;
                        }
                        else
                        {
                            while (r.Read()) { }
                            r.Close();
                            if (first == "INSERT" || first == "UPDATE" || first == "DELETE")
                            {
                                res.Count = Math.Max(0, r.RecordsAffected);
                                res.CurCmd = (byte)(first == "INSERT" ? 0xC3 : first == "UPDATE" ? 0xC5 : 0xC4);
                            }
                        }
                    }
                }
            }
            catch (SqliteException e)
            {
                if (e.ErrorCode == SQLiteErrorCode.Busy || e.ErrorCode == SQLiteErrorCode.Locked) throw;
                // Every other SQLite error becomes number 50000 with the SQL appended. A caller
                // sees none of SQL Server's own numbers, such as 2627 for a duplicate key or 547
                // for a foreign key conflict.
                throw new SqlError(50000, e.Message.Replace("\r\n", " ").Replace('\n', ' ') + " [SQL: " + sql + "]");
            }
            if (first == "CREATE" || first == "ALTER") { Ddl.BitTriggers(conn); Ddl.LoadBitColumns(conn); }
            return res;
        }

        static object ToSqlite(object v)
        {
            if (v == null || v is DBNull) return DBNull.Value;
            // True goes in as -1 here, while SQL Server stores a true bit as 1. A Bit column reads
            // any nonzero value back as true, but an integer column returns the -1.
            if (v is bool) return (bool)v ? -1L : 0L;
            if (v is DateTime) return SqlRewriter.IsoDate((DateTime)v);
            // A decimal goes in as a double, so it keeps only about 15 to 17 significant digits,
            // while SQL Server keeps decimal and money values exact.
            if (v is decimal) return (double)(decimal)v;
            if (v is Guid) return v.ToString();
            return v;
        }

        static void ReadRows(SqliteDataReader r, Result res)
        {
            int n = r.FieldCount;
            var decl = new string[n];
            res.Columns = new Column[n];
            for (int i = 0; i < n; i++)
            {
                string name = Regex.Replace(r.GetName(i), @":\d+$", ""); // SQLite names a repeated column "UserID:1"
                res.Columns[i] = new Column { Name = name };
                string d = null;
                try { d = r.GetDataTypeName(i); } catch { }
                decl[i] = d;
            }
            while (r.Read())
            {
                var row = new object[n];
                for (int i = 0; i < n; i++) row[i] = r.IsDBNull(i) ? null : r.GetValue(i);
                res.Rows.Add(row);
            }
            for (int i = 0; i < n; i++)
            {
                var c = res.Columns[i];
                if (!Ddl.KindOfDeclared(decl[i], c)) Infer(c, res.Rows.Select(x => x[i]));
                foreach (var row in res.Rows) row[i] = Convert(row[i], c);
            }
        }

        // A column without a declared type (an expression) is typed from its values.
        static void Infer(Column c, IEnumerable<object> values)
        {
            bool any = false, allInt = true, allNum = true, allDate = true, fitsInt = true;
            foreach (var v in values)
            {
                if (v == null) continue;
                any = true;
                bool isInt = v is long || v is int || v is short || v is byte;
                bool isNum = isInt || v is double || v is float || v is decimal;
                if (!isInt) allInt = false;
                if (!isNum) allNum = false;
                if (isInt) { long l = System.Convert.ToInt64(v); if (l > int.MaxValue || l < int.MinValue) fitsInt = false; }
                if (!(v is DateTime) && !(v is string && Regex.IsMatch((string)v, @"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$"))) allDate = false;
            }
            c.Kind = !any ? ColKind.Text : allInt ? (fitsInt ? ColKind.Int : ColKind.BigInt) : allNum ? ColKind.Float : allDate ? ColKind.DateTime : ColKind.Text;
        }

        static object Convert(object v, Column c)
        {
            if (v == null) return null;
            var inv = CultureInfo.InvariantCulture;
            try
            {
                switch (c.Kind)
                {
                    case ColKind.TinyInt: case ColKind.SmallInt: case ColKind.Int: case ColKind.BigInt:
                        if (v is string) return (long)Math.Round(double.Parse((string)v, inv));
                        if (v is bool) return (bool)v ? 1L : 0L;
                        // A fractional value read from an integer column is rounded to nearest
                        // with halves to even, so 1.7 and 2.5 both read back as 2. SQL Server
                        // truncates when it stores a float in an int column, giving 1 and 2.
                        return System.Convert.ToInt64(v is double || v is float ? Math.Round(System.Convert.ToDouble(v)) : v, inv);
                    case ColKind.Bit:
                        if (v is string) { double dv; return double.TryParse((string)v, NumberStyles.Float, inv, out dv) ? dv != 0 : string.Equals((string)v, "true", StringComparison.OrdinalIgnoreCase); }
                        return System.Convert.ToDouble(v, inv) != 0;
                    case ColKind.Float: return System.Convert.ToDouble(v, inv);
                    case ColKind.Money: case ColKind.Decimal: return System.Convert.ToDecimal(v, inv);
                    case ColKind.DateTime:
                        if (v is DateTime) return v;
                        string iso = SqlRewriter.IsoDate(System.Convert.ToString(v, inv));
                        if (iso == null) throw new FormatException();
                        return DateTime.Parse(iso, inv);
                    default:
                        if (v is DateTime) return SqlRewriter.IsoDate((DateTime)v);
                        if (v is byte[]) return Encoding.UTF8.GetString((byte[])v);
                        if (v is bool) return (bool)v ? "1" : "0";
                        return System.Convert.ToString(v, inv);
                }
            }
            catch (Exception e) when (!(e is SqlError))
            {
                throw new SqlError(245, "Conversion failed when converting the value '" + v + "' of column " + c.Name + " to " + c.Kind + ".");
            }
        }

        void FillInformationSchema()
        {
            Exec("DELETE FROM INFORMATION_SCHEMA.TABLES");
            Exec("DELETE FROM INFORMATION_SCHEMA.COLUMNS");
            Exec("DELETE FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS");
            Exec("DELETE FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE");
            var tables = new List<KeyValuePair<string, string>>();
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT name, type FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' ORDER BY name";
                using (var r = cmd.ExecuteReader()) while (r.Read()) tables.Add(new KeyValuePair<string, string>(r.GetString(0), r.GetString(1)));
            }
            foreach (var t in tables)
            {
                Insert("INSERT INTO INFORMATION_SCHEMA.TABLES VALUES (@c, 'dbo', @t, @k)", "@c", Catalog, "@t", t.Key, "@k", t.Value == "view" ? "VIEW" : "BASE TABLE");
                var cols = new List<object[]>();
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT cid, name, type, \"notnull\", dflt_value, pk FROM pragma_table_info(@t)";
                    cmd.Parameters.Add(new SqliteParameter("@t", t.Key));
                    using (var r = cmd.ExecuteReader()) while (r.Read()) cols.Add(new object[] { r.GetValue(0), r.GetValue(1), r.GetValue(2), r.GetValue(3), r.GetValue(4), r.GetValue(5) });
                }
                // the primary key, as PK_<table>
                string pk = "PK_" + t.Key;
                var keys = cols.Where(x => System.Convert.ToInt64(x[5]) > 0).OrderBy(x => System.Convert.ToInt64(x[5])).ToList();
                // Only primary keys are listed, always named PK_<table>. SQL Server lists UNIQUE,
                // FOREIGN KEY and CHECK constraints as well and keeps each constraint's own name.
                if (keys.Count > 0) Insert("INSERT INTO INFORMATION_SCHEMA.TABLE_CONSTRAINTS VALUES (@c, 'dbo', @n, @c, 'dbo', @t, 'PRIMARY KEY', 'NO', 'NO')", "@c", Catalog, "@n", pk, "@t", t.Key);
                foreach (var col in keys)
                    Insert("INSERT INTO INFORMATION_SCHEMA.KEY_COLUMN_USAGE VALUES (@c, 'dbo', @n, @c, 'dbo', @t, @col, @o)", "@c", Catalog, "@n", pk, "@t", t.Key, "@col", col[1], "@o", col[5]);
                foreach (var col in cols)
                {
                    string type = System.Convert.ToString(col[2]).Trim();
                    var m = Regex.Match(type, @"^([A-Za-z ]+?)\s*(?:\(\s*(\d+|max)\s*(?:,\s*(\d+))?\s*\))?$", RegexOptions.IgnoreCase);
                    string baseType = (m.Success ? m.Groups[1].Value : type).ToLowerInvariant();
                    if (baseType == "integer") baseType = "int";
                    var c = new Column(); Ddl.KindOfDeclared(type, c);
                    bool text = c.Kind == ColKind.Text;
                    object len = DBNull.Value, prec = DBNull.Value, scale = DBNull.Value;
                    if (text) len = m.Success && m.Groups[2].Success && m.Groups[2].Value.ToLowerInvariant() != "max" ? (object)long.Parse(m.Groups[2].Value) : (baseType.Contains("text") ? 1073741823L : -1L);
                    if (c.Kind == ColKind.Int) { prec = 10L; scale = 0L; }
                    if (c.Kind == ColKind.BigInt) { prec = 19L; scale = 0L; }
                    if (c.Kind == ColKind.Float) prec = 53L;
                    if (c.Kind == ColKind.Money) { prec = 19L; scale = 4L; }
                    if (c.Kind == ColKind.Decimal) { prec = (long)c.Precision; scale = (long)c.Scale; }
                    // NUMERIC_PRECISION_RADIX and the character-set, collation and domain columns
                    // stay null here, while SQL Server fills radix, character set and collation
                    // for the types that have them.
                    Insert("INSERT INTO INFORMATION_SCHEMA.COLUMNS (TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, ORDINAL_POSITION, COLUMN_DEFAULT, IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, CHARACTER_OCTET_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION) VALUES (@c, 'dbo', @t, @n, @o, @d, @nl, @dt, @len, @olen, @p, @s, @dp)",
                        "@c", Catalog, "@t", t.Key, "@n", col[1], "@o", System.Convert.ToInt64(col[0]) + 1, "@d", col[4], "@nl", System.Convert.ToInt64(col[3]) != 0 ? "NO" : "YES",
                        "@dt", baseType, "@len", len, "@olen", len is long && (long)len > 0 ? (object)((long)len * 2) : len, "@p", prec, "@s", scale, "@dp", c.Kind == ColKind.DateTime ? (object)3L : DBNull.Value);
                }
            }
        }

        void Insert(string sql, params object[] nameValues)
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = sql;
                for (int i = 0; i < nameValues.Length; i += 2) cmd.Parameters.Add(new SqliteParameter((string)nameValues[i], nameValues[i + 1] ?? DBNull.Value));
                cmd.ExecuteNonQuery();
            }
        }

        // ---------- building the file from the schema script ----------
        public static void Build(string path, string script)
        {
            string tmp = path + ".building";
            if (File.Exists(tmp)) File.Delete(tmp);
            int errors = 0;
            using (var c = Open(tmp))
            {
                using (var cmd = c.CreateCommand()) { cmd.CommandText = "BEGIN"; cmd.ExecuteNonQuery(); }
                var statements = SqlRewriter.SplitStatements(File.ReadAllText(script));
                // tables first, so that the Yes/No columns are known before the seed rows go in
                foreach (var pass in new[] { true, false })
                {
                    foreach (var stmt in statements)
                    {
                        string first = FirstWord(stmt);
                        if ((first == "CREATE" || first == "ALTER") != pass) continue;
                        if (first == "SET" || first == "USE" || first == "PRINT") continue;
                        string sql = first == "CREATE" ? Ddl.CreateTable(stmt) : SqlRewriter.Rewrite(stmt);
                        try { using (var cmd = c.CreateCommand()) { cmd.CommandText = sql; cmd.ExecuteNonQuery(); } }
                        catch (Exception e) { errors++; Console.Error.WriteLine("schema: " + e.Message.Replace('\n', ' ') + "\n  in: " + sql.Trim()); }
                    }
                    if (pass) { Ddl.BitTriggers(c); Ddl.LoadBitColumns(c); }
                }
                using (var cmd = c.CreateCommand()) { cmd.CommandText = "COMMIT"; cmd.ExecuteNonQuery(); }
            }
            if (errors > 0) Console.Error.WriteLine("schema: " + errors + " statement(s) failed");
            File.Move(tmp, path);
            foreach (var ext in new[] { "-wal", "-shm" }) if (File.Exists(tmp + ext)) File.Move(tmp + ext, path + ext);
        }

        public static void LoadBitColumns()
        {
            using (var c = Open(FilePath)) Ddl.LoadBitColumns(c);
        }
    }

    // T-SQL's STR(number [, length [, decimals]]): right-aligned text, '*' when it does not fit.
    [SqliteFunction(Name = "str", Arguments = -1, FuncType = FunctionType.Scalar)]
    class StrFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (args.Length == 0 || args[0] == null || args[0] is DBNull) return DBNull.Value;
            double v = System.Convert.ToDouble(args[0], CultureInfo.InvariantCulture);
            int len = args.Length > 1 ? System.Convert.ToInt32(args[1]) : 10;
            int dec = args.Length > 2 ? System.Convert.ToInt32(args[2]) : 0;
            string s = Math.Round(v, dec, MidpointRounding.AwayFromZero).ToString("F" + dec, CultureInfo.InvariantCulture);
            return s.Length > len ? new string('*', len) : s.PadLeft(len);
        }
    }
}
