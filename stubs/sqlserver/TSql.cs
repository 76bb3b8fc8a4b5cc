// Stand-in for the point-of-sale SQL Server (see Program.cs), database side: one SQLite file per port and
// Initial Catalog, made on first use from the seed files, and the T-SQL that the project sends rewritten
// for SQLite (Mono.Data.Sqlite). Declared SQL Server types stay as SQLite's declared types so that the
// TDS side can send each column with its SQL Server type.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    /// <summary>One statement's answer: a result set (Names set) or a count of rows (-1 when none).</summary>
    class Result
    {
        public string[] Names, Types;
        public List<object[]> Rows = new List<object[]>();
        public long Count = -1;
    }

    class SqlError : Exception
    {
        public SqlError(string message) : base(message) { }
    }

    /// <summary>Text compares like SQL Server's default collation: case-insensitive, trailing blanks ignored.</summary>
    [SqliteFunction(Name = "CI", FuncType = FunctionType.Collation)]
    class CaseInsensitive : SqliteFunction
    {
        public override int Compare(string a, string b) =>
            string.Compare(a.TrimEnd(' '), b.TrimEnd(' '), StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>Dates compare as dates, whichever literal form ('yyyyMMdd', 'yyyy-MM-dd', 'dd-MM-yyyy') they come in.</summary>
    [SqliteFunction(Name = "DT", FuncType = FunctionType.Collation)]
    class DateOrder : SqliteFunction
    {
        public override int Compare(string a, string b) => string.CompareOrdinal(Norm(a), Norm(b));

        static string Norm(string s)
        {
            DateTime d;
            if (s.Length == 23 && s[4] == '-' && s[10] == ' ') return s;
            return Db.TryDate(s, out d) ? d.ToString(Db.Stamp, CultureInfo.InvariantCulture) : s;
        }
    }

    class Db : IDisposable
    {
        public const string Stamp = "yyyy-MM-dd HH:mm:ss.fff";
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        static readonly string[] DateForms = { Stamp, "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
            "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyyMMdd", "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm", "yyyy/MM/dd",
            "yyyy/MM/dd HH:mm:ss.FFFFFFF", "d/M/yyyy", "d/M/yyyy H:mm:ss.FFFFFFF", "d-M-yyyy", "d-M-yyyy H:mm:ss.FFFFFFF" };
        static string dir;
        static string[] seeds;
        static readonly object gate = new object();

        readonly SqliteConnection cn;
        int trancount;

        public static bool TryDate(string s, out DateTime d) =>
            DateTime.TryParseExact(s.Trim(), DateForms, CultureInfo.InvariantCulture, DateTimeStyles.None, out d);

        public static void Init(string dataDir, string[] seedFiles)
        {
            dir = dataDir;
            seeds = Array.ConvertAll(seedFiles, Path.GetFullPath);
            SqliteFunction.RegisterFunction(typeof(CaseInsensitive));
            SqliteFunction.RegisterFunction(typeof(DateOrder));
        }

        /// <summary>The database of one catalog on one port (1433, 53800 and 1400 never share a file).</summary>
        public static Db Open(int port, string catalog)
        {
            var name = (catalog == "" ? "master" : catalog).ToLowerInvariant();
            var path = Path.Combine(dir, port + "_" + Regex.Replace(name, "[^a-z0-9._-]", "_") + ".db");
            lock (gate)
                if (!File.Exists(path))
                {
                    var tmp = path + ".new";
                    File.Delete(tmp);
                    using (var db = new Db(tmp))
                        foreach (var f in seeds)
                            if (File.Exists(f))
                                foreach (var s in Split(File.ReadAllText(f)))
                                    try { db.RunOne(s, null, new List<Result>()); }
                                    catch (Exception e) { Console.Error.WriteLine(f + ": " + Message(e) + " in: " + s); }
                    File.Move(tmp, path);
                    Console.WriteLine("created " + path);
                }
            return new Db(path);
        }

        Db(string path)
        {
            cn = new SqliteConnection("Data Source=" + path + ";Journal Mode=WAL");   // readers go on beside a writer
            cn.Open();
            Query("PRAGMA busy_timeout=30000", null);
        }

        public void Dispose() => cn.Dispose();

        /// <summary>A pooled connection handed out again: its open transaction ends, as on SQL Server.</summary>
        public void Reset()
        {
            if (trancount == 0) return;
            trancount = 0;
            try { Query("ROLLBACK", null); }
            catch (SqliteException) { }   // SQLite had ended it already
        }

        public static string Message(Exception e)
        {
            var lines = e.Message.Split('\n');
            return lines[lines.Length - 1].Trim();
        }

        /// <summary>Runs a batch statement by statement; the first error stops it and is thrown.</summary>
        public void Run(string batch, Dictionary<string, object> prms, List<Result> results)
        {
            foreach (var s in Split(batch)) RunOne(s, prms, results);
        }

        void RunOne(string stmt, Dictionary<string, object> prms, List<Result> results)
        {
            // Only IF [NOT] EXISTS (...) followed by a single statement is handled; other IF
            // conditions, ELSE and BEGIN...END blocks, which SQL Server accepts, go on to SQLite
            // unchanged.
            var x = Regex.Match(stmt, @"^IF\s+(NOT\s+)?EXISTS\s*\(", I);
            if (x.Success)
            {
                int end = Close(stmt, x.Length - 1);
                var test = Query("SELECT EXISTS(" + Translate(stmt.Substring(x.Length, end - x.Length)) + ")", prms);
                if (Convert.ToInt64(test.Rows[0][0]) != 0 != x.Groups[1].Success) RunOne(stmt.Substring(end + 1).Trim(), prms, results);
                else results.Add(new Result());
                return;
            }
            var s = Translate(stmt);
            if ((x = Regex.Match(s, @"^(BEGIN\s+TRAN(SACTION)?|COMMIT|ROLLBACK)\b", I)).Success)
            {
                var word = x.Value.Substring(0, 3).ToUpperInvariant();
                if (word == "BEG") { if (trancount == 0) Query("BEGIN IMMEDIATE", null); trancount++; }   // writes wait for it, as for SQL Server's locks
                else if (trancount == 0) throw new SqlError("The " + x.Value.ToUpperInvariant() + " TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                else if (word == "COM" && trancount > 1) trancount--;
                else { trancount = 0; Query(word == "COM" ? "COMMIT" : "ROLLBACK", null); }
                results.Add(new Result());
            }
            else results.Add(s == "" ? new Result() : Query(s, prms));
        }

        Result Query(string sql, Dictionary<string, object> prms)
        {
            using (var cmd = new SqliteCommand(sql, cn))
            {
                // Every @name outside quoted literals must be a supplied parameter, so a variable
                // made by DECLARE in the batch, or @@ROWCOUNT, gives the undeclared-variable error
                // here, though SQL Server accepts both.
                foreach (Match p in Regex.Matches(Regex.Replace(sql, "'([^']|'')*'", ""), @"@\w+"))
                    if (prms == null || !prms.ContainsKey(p.Value)) throw new SqlError("Must declare the scalar variable \"" + p.Value + "\".");
                    else if (!cmd.Parameters.Contains(p.Value)) cmd.Parameters.Add(new SqliteParameter(p.Value, ToSqlite(prms[p.Value])));
                using (var r = cmd.ExecuteReader())
                {
                    var res = new Result();
                    if (r.FieldCount == 0)
                    {
                        if (Regex.IsMatch(sql, @"^(INSERT|UPDATE|DELETE)\b", I)) res.Count = r.RecordsAffected;
                        return res;
                    }
                    res.Names = new string[r.FieldCount];
                    res.Types = new string[r.FieldCount];
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        res.Names[i] = r.GetName(i);
                        res.Types[i] = r.GetDataTypeName(i) ?? "";
                    }
                    while (r.Read())
                    {
                        var row = new object[r.FieldCount];
                        for (int i = 0; i < row.Length; i++)
                            try { row[i] = r.GetValue(i); }
                            catch (Exception) { row[i] = r.IsDBNull(i) ? DBNull.Value : (object)r.GetString(i); }
                        res.Rows.Add(row);
                    }
                    res.Count = res.Rows.Count;
                    return res;
                }
            }
        }

        static object ToSqlite(object v)
        {
            if (v is DateTime) return ((DateTime)v).ToString(Stamp, CultureInfo.InvariantCulture);
            // Decimal parameters become doubles, so digits beyond a double's precision are lost,
            // which SQL Server's decimal keeps.
            if (v is decimal || v is float) return Convert.ToDouble(v);
            if (v is bool) return (bool)v ? 1L : 0L;
            if (v is Guid) return v.ToString().ToUpperInvariant();
            if (v is byte || v is short || v is int) return Convert.ToInt64(v);
            return v ?? DBNull.Value;
        }

        /// <summary>Statements of a batch or seed file: split at semicolons outside quotes, comments dropped.</summary>
        static List<string> Split(string sql)
        {
            var list = new List<string>();
            var sb = new StringBuilder();
            // Statements are told apart only by semicolons: two statements with just a line break
            // between them stay one here, while SQL Server runs them as two.
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'' || c == '"' || c == '[')
                {
                    int j = Skip(sql, i);
                    sb.Append(sql, i, j - i + 1);
                    i = j;
                }
                else if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
                    while (i + 1 < sql.Length && sql[i + 1] != '\n') i++;
                else if (c == '/' && i + 1 < sql.Length && sql[i + 1] == '*')
                {
                    int j = sql.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = j < 0 ? sql.Length : j + 1;
                    sb.Append(' ');
                }
                else if (c == ';')
                {
                    if (sb.ToString().Trim() != "") list.Add(sb.ToString().Trim());
                    sb.Clear();
                }
                else sb.Append(c);
            }
            if (sb.ToString().Trim() != "") list.Add(sb.ToString().Trim());
            return list;
        }

        /// <summary>Index of the end of the quoted text or [name] that starts at i ('' doubles a quote).</summary>
        static int Skip(string s, int i)
        {
            char end = s[i] == '[' ? ']' : s[i];
            for (int j = i + 1; j < s.Length; j++)
                if (s[j] == end)
                {
                    if (j + 1 < s.Length && s[j + 1] == end) j++;
                    else return j;
                }
            return s.Length - 1;
        }

        /// <summary>Index of the parenthesis that closes the one at i.</summary>
        static int Close(string s, int i)
        {
            for (int depth = 0; i < s.Length; i++)
            {
                if (s[i] == '\'' || s[i] == '"' || s[i] == '[') i = Skip(s, i);
                else if (s[i] == '(') depth++;
                else if (s[i] == ')' && --depth == 0) return i;
            }
            throw new SqlError("Incorrect syntax: missing ')'.");
        }

        /// <summary>One T-SQL statement in SQLite's words. String literals are set aside meanwhile.</summary>
        static string Translate(string stmt)
        {
            var lits = new List<string>();
            var sb = new StringBuilder();
            for (int i = 0; i < stmt.Length; i++)
                if (stmt[i] == '\'')
                {
                    int j = Skip(stmt, i);
                    if (sb.Length > 0 && char.ToUpperInvariant(sb[sb.Length - 1]) == 'N' && (sb.Length == 1 || !char.IsLetterOrDigit(sb[sb.Length - 2]) && sb[sb.Length - 2] != '_'))
                        sb.Length--;
                    sb.Append('\u0001').Append(lits.Count).Append('\u0002');
                    lits.Add(stmt.Substring(i, j - i + 1));
                    i = j;
                }
                else sb.Append(stmt[i]);
            var m = Rewrite(sb.ToString().Trim());
            return Regex.Replace(m, "\u0001(\\d+)\u0002", x => lits[int.Parse(x.Groups[1].Value)]);
        }

        static string Rewrite(string m)
        {
            // SET NOCOUNT is dropped, so INSERT, UPDATE and DELETE still report their counts,
            // unlike SQL Server after SET NOCOUNT ON; SET TRANSACTION ISOLATION LEVEL likewise has
            // no effect here.
            if (Regex.IsMatch(m, @"^SET\s+(TRANSACTION|NOCOUNT)\b", I)) return "";
            m = Regex.Replace(m, @"(\[dbo\]|\bdbo)\s*\.\s*", "", I);
            m = Regex.Replace(m, @"\[([^\]]*)\]", "\"$1\"");
            m = Regex.Replace(m, @"\(\s*max\s*\)", "", I);
            m = Regex.Replace(m, @"\bISNULL\s*\(", "IFNULL(", I);
            m = Regex.Replace(m, @"\bLEN\s*\(", "LENGTH(", I);
            m = Regex.Replace(m, @"\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", "last_insert_rowid()", I);
            m = Regex.Replace(m, @"\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", I);
            m = Regex.Replace(m, @"\bNEWID\s*\(\s*\)", "(upper(hex(randomblob(4))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(6))))", I);
            // Only TABLE_NAME, COLUMN_NAME and DATA_TYPE exist here, and DATA_TYPE is the declared
            // type as stored (with any length), while SQL Server's view has many more columns and
            // gives the bare type name.
            m = Regex.Replace(m, @"\bINFORMATION_SCHEMA\s*\.\s*COLUMNS\b", "(SELECT t.name COLLATE NOCASE AS TABLE_NAME, c.name COLLATE NOCASE AS COLUMN_NAME, c.type AS DATA_TYPE FROM sqlite_master t JOIN pragma_table_info(t.name) c WHERE t.type = 'table')", I);
            m = Regex.Replace(m, @"\bINFORMATION_SCHEMA\s*\.\s*TABLES\b", "(SELECT name COLLATE NOCASE AS TABLE_NAME, 'BASE TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type = 'table')", I);
            var top = Regex.Match(m, @"^SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s", I);
            // Only a numeric TOP at the very start is turned into LIMIT; TOP in a subquery, TOP
            // (@n), PERCENT or WITH TIES are left for SQLite as they are.
            if (top.Success) m = "SELECT " + top.Groups[1].Value + m.Substring(top.Length) + " LIMIT " + top.Groups[2].Value;
            m = Regex.Replace(m, @"^INSERT\s+(?!INTO\b)", "INSERT INTO ", I);
            m = Regex.Replace(m, @"^CREATE\s+(UNIQUE\s+)?(NON)?CLUSTERED\s+INDEX\b", "CREATE $1INDEX", I);
            if (Regex.IsMatch(m, @"^CREATE\s+TABLE\b", I)) return CreateTable(m);
            var add = Regex.Match(m, @"^ALTER\s+TABLE\s+(\S+)\s+ADD\s+(?!COLUMN\b|CONSTRAINT\b)", I);
            if (add.Success) return "ALTER TABLE " + add.Groups[1].Value + " ADD COLUMN " + Column(m.Substring(add.Length), true);
            return m;
        }

        static string CreateTable(string m)
        {
            int open = m.IndexOf('('), close = Close(m, open);
            var items = new List<string>();
            int depth = 0, from = open + 1;
            for (int i = from; i < close; i++)
            {
                if (m[i] == '"') i = Skip(m, i);
                else if (m[i] == '(') depth++;
                else if (m[i] == ')') depth--;
                else if (m[i] == ',' && depth == 0) { items.Add(m.Substring(from, i - from)); from = i + 1; }
            }
            items.Add(m.Substring(from, close - from));
            string identity = null;
            for (int i = 0; i < items.Count; i++)
                if (Regex.IsMatch(items[i], @"^\s*(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK)\b", I))
                    items[i] = Regex.Replace(items[i], @"\b(NON)?CLUSTERED\b|\bWITH\s*\([^()]*\)|\bON\s+""PRIMARY""", "", I);
                else
                {
                    items[i] = Column(items[i], false);
                    if (items[i].EndsWith(" AUTOINCREMENT")) identity = items[i].Substring(0, items[i].IndexOf(" INTEGER ")).Trim('"', ' ');
                }
            if (identity != null)   // SQLite's identity is its INTEGER PRIMARY KEY: another key becomes UNIQUE
                for (int i = 0; i < items.Count; i++)
                    if (Regex.IsMatch(items[i], @"PRIMARY\s+KEY\s*\(\s*""?" + Regex.Escape(identity) + @"""?\s*(ASC|DESC)?\s*\)", I)) items.RemoveAt(i--);
                    else if (!items[i].EndsWith(" AUTOINCREMENT")) items[i] = Regex.Replace(items[i], @"\bPRIMARY\s+KEY\b", "UNIQUE", I);
            return m.Substring(0, open + 1) + string.Join(",", items) + ")";
        }

        /// <summary>One column of CREATE TABLE or ALTER TABLE ADD. The SQL Server type stays the declared type;
        /// text gets the case-insensitive collation, dates are kept as text ('yyyy-MM-dd HH:mm:ss.fff') with
        /// the date collation, decimals as REAL; IDENTITY becomes SQLite's INTEGER PRIMARY KEY AUTOINCREMENT.</summary>
        static string Column(string d, bool alter)
        {
            var x = Regex.Match(d, @"^\s*(""[^""]+""|[\w@#]+)\s+""?(\w+)""?\s*(\(\s*\d+\s*(,\s*\d+\s*)?\))?(.*)$", RegexOptions.Singleline);
            if (!x.Success) return d;
            string name = x.Groups[1].Value, type = x.Groups[2].Value.ToLowerInvariant(), rest = x.Groups[5].Value;
            // A column's own COLLATE is removed, so a column declared case-sensitive on SQL Server
            // still compares case-insensitively here.
            rest = Regex.Replace(rest, @"\b(NON)?CLUSTERED\b|\bROWGUIDCOL\b|\bCOLLATE\s+\w+", "", I);
            // IDENTITY's seed and step are ignored: values start at 1 and rise by 1 whatever
            // IDENTITY(seed, step) says, and the declared type becomes INTEGER.
            if (Regex.IsMatch(rest, @"\bIDENTITY\b", I)) return name + " INTEGER PRIMARY KEY AUTOINCREMENT";
            if (alter) rest = Regex.Replace(rest, @"\bDEFAULT\W*(strftime|upper)\(.*$", "", I);   // SQLite adds no column with a computed default
            var decl = type + x.Groups[3].Value;
            if (Regex.IsMatch(type, "date|time")) decl = type + " text COLLATE DT";
            else if (Regex.IsMatch(type, "char|text")) decl += " COLLATE CI";
            else if (Regex.IsMatch(type, "uniqueidentifier|xml|sysname")) decl = type + " text COLLATE CI";
            else if (Regex.IsMatch(type, "^(decimal|numeric|money|smallmoney)$")) decl = type + " real" + x.Groups[3].Value;   // 10/100 is 0.1 here too
            return (name + " " + decl + " " + rest.Trim()).Trim();
        }
    }
}
