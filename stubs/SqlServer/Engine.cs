// Stand-in for Microsoft SQL Server: runs translated statements on one SQLite file per catalogue.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    enum ColKind { Int, BigInt, Bit, Float, DateTime, NVarChar, VarBinary }

    class ResultSet
    {
        public string[] Names;
        public ColKind[] Kinds;
        public List<object[]> Rows = new List<object[]>();
    }

    /// <summary>What one statement gave: a result set, or a count of rows changed.</summary>
    class StatementResult
    {
        public ResultSet Set;
        public int Count;
    }

    static class Engine
    {
        public static string DataDir;

        public static string PathOf(string catalogue)
        {
            return Path.Combine(DataDir, (string.IsNullOrEmpty(catalogue) ? "master" : catalogue) + ".db");
        }

        public static SqliteConnection Open(string catalogue)
        {
            var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = PathOf(catalogue), DefaultTimeout = 30 }.ToString());
            c.Open();
            // GETDATE gives text to the second here, unlike SQL Server, whose GETDATE returns a
            // datetime with fractions of a second.
            c.CreateFunction("GETDATE", () => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            c.CreateFunction("CONCAT", (object[] a) =>
            {
                var sb = new StringBuilder();
                foreach (var o in a) if (o != null && o != DBNull.Value) sb.Append(Convert.ToString(o, CultureInfo.InvariantCulture));
                return sb.ToString();
            });
            c.CreateFunction("LEN", (string s) => s == null ? (long?)null : s.TrimEnd(' ').Length);
            // YEAR, MONTH and DAY give null for text that no format in DateFormats reads, where
            // SQL Server raises a conversion error.
            c.CreateFunction("YEAR", (string s) => ToDate(s)?.Year);
            c.CreateFunction("MONTH", (string s) => ToDate(s)?.Month);
            c.CreateFunction("DAY", (string s) => ToDate(s)?.Day);
            using (var cmd = c.CreateCommand()) { cmd.CommandText = "PRAGMA busy_timeout = 30000"; cmd.ExecuteNonQuery(); }
            return c;
        }

        static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm:ss", "yyyyMMdd" };

        public static DateTime? ToDate(string s)
        {
            DateTime d;
            if (s != null && DateTime.TryParseExact(s.Trim(), DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) return d;
            return null;
        }

        public static string DateToText(DateTime d)
        {
            // Fractions are written to the millisecond as given, while SQL Server's datetime
            // rounds them to steps ending in .000, .003 or .007 of a second.
            return d.ToString(d.Millisecond == 0 ? "yyyy-MM-dd HH:mm:ss" : "yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
        }

        /// <summary>Runs a T-SQL batch, statement by statement; an error stops the batch and is thrown.</summary>
        public static IEnumerable<StatementResult> Run(SqliteConnection conn, string batch, IList<SqliteParameter> prms)
        {
            // An error ends the whole batch here, unlike SQL Server, where many errors, such as a
            // broken constraint, end only their own statement and the batch goes on.
            foreach (var stmt in Translator.Split(batch))
                foreach (var sql in Translator.Split(Translator.Translate(stmt)))
                    yield return RunOne(conn, sql, prms);
        }

        static readonly Regex AlterColumn = new Regex(@"^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+ALTER\s+COLUMN\s+\[?(\w+)\]?\s+(.+?)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        static StatementResult RunOne(SqliteConnection conn, string sql, IList<SqliteParameter> prms)
        {
            if (AlterColumn.IsMatch(sql) || DropConstraint.IsMatch(sql) || AddConstraint.IsMatch(sql)) return AlterTable(conn, sql);

            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = sql;
                if (prms != null)
                    foreach (var p in prms)
                        if (sql.IndexOf(p.ParameterName, StringComparison.OrdinalIgnoreCase) >= 0)
                            cmd.Parameters.Add(new SqliteParameter(p.ParameterName, p.Value));
                using (var r = cmd.ExecuteReader())
                {
                    if (r.FieldCount == 0) return new StatementResult { Count = Math.Max(r.RecordsAffected, 0) };
                    var set = new ResultSet { Names = new string[r.FieldCount], Kinds = new ColKind[r.FieldCount] };
                    var decl = new string[r.FieldCount];
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        set.Names[i] = r.GetName(i);
                        try { decl[i] = r.GetDataTypeName(i); } catch (Exception) { decl[i] = null; }
                    }
                    while (r.Read())
                    {
                        var row = new object[r.FieldCount];
                        r.GetValues(row);
                        set.Rows.Add(row);
                    }
                    for (int i = 0; i < r.FieldCount; i++) set.Kinds[i] = KindOf(decl[i], set.Rows, i);
                    return new StatementResult { Set = set, Count = set.Rows.Count };
                }
            }
        }

        /// <summary>The wire type of a column: its declared SQL Server type when its values fit it, else what the values are.</summary>
        static ColKind KindOf(string decl, List<object[]> rows, int col)
        {
            string d = (decl ?? "").ToUpperInvariant();
            ColKind? k = null;
            if (d == "BIGINT") k = ColKind.BigInt;
            else if (d == "INT" || d == "SMALLINT" || d == "TINYINT") k = ColKind.Int;
            else if (d == "BIT") k = ColKind.Bit;
            else if (d == "FLOAT" || d == "DOUBLE" || d == "DECIMAL" || d == "NUMERIC" || d == "MONEY" || d == "SMALLMONEY") k = ColKind.Float;
            else if (d.StartsWith("DATE") || d == "SMALLDATETIME") k = ColKind.DateTime;
            else if (d == "IMAGE" || d == "VARBINARY" || d == "BINARY") k = ColKind.VarBinary;
            else if (d.Contains("CHAR") || d == "NTEXT" || d == "UNIQUEIDENTIFIER") k = ColKind.NVarChar;

            if (k.HasValue)
            {
                bool fits = true;
                foreach (var row in rows)
                {
                    object v = row[col];
                    if (v == null || v is DBNull) continue;
                    if (ConvertTo(k.Value, v) == null) { fits = false; break; }
                    // An int column is widened to BigInt when a stored value passes the int range,
                    // a value SQL Server could not hold in an int column at all.
                    if (k == ColKind.Int && v is long && ((long)v > int.MaxValue || (long)v < int.MinValue)) k = ColKind.BigInt;
                }
                if (fits) return k.Value;
            }

            // No declared type (an expression) or values that do not fit it: type by the values.
            ColKind? seen = null;
            // Unlike SQL Server, which types an expression from its operands, the type here
            // follows the values of this one result, so the same query can give Int for small
            // numbers and BigInt or NVarChar for others.
            foreach (var row in rows)
            {
                object v = row[col];
                ColKind vk;
                if (v == null || v is DBNull) continue;
                if (v is long) vk = ((long)v > int.MaxValue || (long)v < int.MinValue) ? ColKind.BigInt : ColKind.Int;
                else if (v is double) vk = ColKind.Float;
                else if (v is byte[]) vk = ColKind.VarBinary;
                else vk = StoredDate.IsMatch((string)v) ? ColKind.DateTime : ColKind.NVarChar;
                if (seen == null) seen = vk;
                else if (seen != vk)
                {
                    bool numeric = IsNumber(seen.Value) && IsNumber(vk);
                    seen = numeric ? (seen == ColKind.Float || vk == ColKind.Float ? ColKind.Float : ColKind.BigInt) : ColKind.NVarChar;
                }
            }
            return seen ?? (k ?? (d == "INTEGER" ? ColKind.Int : d == "REAL" ? ColKind.Float : ColKind.NVarChar));
        }

        // How dates are stored (GETDATE, parameters, rewritten literals): an expression giving only such text is a date.
        static readonly Regex StoredDate = new Regex(@"^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}(\.\d+)?$");

        static bool IsNumber(ColKind k) { return k == ColKind.Int || k == ColKind.BigInt || k == ColKind.Float; }

        /// <summary>A stored value as the wire type wants it (int, long, bool, double, DateTime, string, byte[]), or null when it does not fit.</summary>
        public static object ConvertTo(ColKind k, object v)
        {
            var inv = CultureInfo.InvariantCulture;
            try
            {
                switch (k)
                {
                    case ColKind.Int:
                    case ColKind.BigInt:
                        if (v is long) return k == ColKind.Int ? (object)(int)(long)v : v;
                        if (v is double) { double dv = (double)v; if (Math.Floor(dv) != dv) return null; return k == ColKind.Int ? (object)(int)dv : (long)dv; }
                        if (v is string) { long l; if (!long.TryParse(((string)v).Trim(), NumberStyles.Integer, inv, out l)) return null; return k == ColKind.Int ? (object)checked((int)l) : l; }
                        return null;
                    case ColKind.Bit:
                        if (v is long) return (long)v != 0;
                        if (v is double) return (double)v != 0;
                        if (v is string)
                        {
                            var s = ((string)v).Trim();
                            if (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase)) return true;
                            if (s == "0" || s.Equals("false", StringComparison.OrdinalIgnoreCase)) return false;
                        }
                        return null;
                    case ColKind.Float:
                        if (v is long) return (double)(long)v;
                        if (v is double) return v;
                        if (v is string) { double d; if (double.TryParse(((string)v).Trim(), NumberStyles.Float, inv, out d)) return d; }
                        return null;
                    case ColKind.DateTime:
                        if (v is string) return ToDate((string)v);
                        return null;
                    case ColKind.NVarChar:
                        if (v is byte[]) return null;
                        if (v is double) return ((double)v).ToString("R", inv);
                        return Convert.ToString(v, inv);
                    case ColKind.VarBinary:
                        if (v is byte[]) return v;
                        return null;
                }
            }
            catch (OverflowException) { }
            return null;
        }

        static readonly Regex DropConstraint = new Regex(@"^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+DROP\s+CONSTRAINT\s+\[?(\w+)\]?\s*$", RegexOptions.IgnoreCase);
        static readonly Regex AddConstraint = new Regex(@"^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+ADD\s+(CONSTRAINT\s+\[?\w+\]?\s+.+?)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>The table changes SQLite has no ALTER for (column type, constraints): the table is rebuilt.</summary>
        static StatementResult AlterTable(SqliteConnection conn, string sql)
        {
            Match m;
            if ((m = AlterColumn.Match(sql)).Success)
            {
                var colRe = new Regex(@"^\s*\[?" + Regex.Escape(m.Groups[2].Value) + @"\]?\s", RegexOptions.IgnoreCase);
                string def = m.Groups[2].Value + " " + m.Groups[3].Value;
                // Values already in the column are copied as they are, even when they do not fit
                // the new type, while SQL Server's ALTER COLUMN fails on them.
                Rebuild(conn, m.Groups[1].Value, defs =>
                {
                    int i = defs.FindIndex(d => colRe.IsMatch(d));
                    if (i < 0) throw new SqliteException("Invalid column name '" + m.Groups[2].Value + "'.", 1);
                    defs[i] = def;
                });
            }
            else if ((m = DropConstraint.Match(sql)).Success)
            {
                var re = new Regex(@"^\s*CONSTRAINT\s+\[?" + Regex.Escape(m.Groups[2].Value) + @"\]?\s", RegexOptions.IgnoreCase);
                Rebuild(conn, m.Groups[1].Value, defs =>
                {
                    if (defs.RemoveAll(d => re.IsMatch(d)) == 0)
                        throw new SqliteException("'" + m.Groups[2].Value + "' is not a constraint.", 1);
                });
            }
            else
            {
                m = AddConstraint.Match(sql);
                // CLUSTERED and NONCLUSTERED are dropped, so the kind of index behind the
                // constraint is whatever SQLite makes, while SQL Server builds the index as asked.
                string clause = Regex.Replace(m.Groups[2].Value, @"\b(NON)?CLUSTERED\b", "", RegexOptions.IgnoreCase);
                Rebuild(conn, m.Groups[1].Value, defs =>
                {
                    if (Regex.IsMatch(clause, @"\bPRIMARY\s+KEY\b", RegexOptions.IgnoreCase) && defs.Exists(d => Regex.IsMatch(d, @"\bPRIMARY\s+KEY\b", RegexOptions.IgnoreCase)))
                        throw new SqliteException("Table '" + m.Groups[1].Value + "' already has a primary key defined on it.", 1);
                    defs.Add(clause);
                });
            }
            return new StatementResult { Count = 0 };
        }

        static void Rebuild(SqliteConnection conn, string table, Action<List<string>> change)
        {
            string sql, name;
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "SELECT sql, name FROM sqlite_master WHERE type='table' AND name=@t COLLATE NOCASE";
                cmd.Parameters.AddWithValue("@t", table);
                using (var r = cmd.ExecuteReader())
                {
                    if (!r.Read()) throw new SqliteException("Cannot find the object \"" + table + "\" because it does not exist or you do not have permissions.", 1);
                    sql = r.GetString(0);
                    name = r.GetString(1);
                }
            }
            int open = sql.IndexOf('('), close = sql.LastIndexOf(')');
            var defs = new List<string>();
            int depth = 0, last = open + 1;
            for (int i = open + 1; i < close; i++)
            {
                if (sql[i] == '(') depth++;
                else if (sql[i] == ')') depth--;
                else if (sql[i] == ',' && depth == 0) { defs.Add(sql.Substring(last, i - last).Trim()); last = i + 1; }
            }
            defs.Add(sql.Substring(last, close - last).Trim());
            change(defs);
            string tmp = name + "__rebuild";
            var cols = new List<string>();
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "PRAGMA table_info([" + name + "])";
                using (var r = cmd.ExecuteReader()) while (r.Read()) cols.Add("[" + r.GetString(1) + "]");
            }
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "PRAGMA legacy_alter_table = ON; SAVEPOINT rebuild;" +
                    "CREATE TABLE [" + tmp + "] (" + string.Join(", ", defs) + ");";
                cmd.ExecuteNonQuery();
                try
                {
                    var kept = new List<string>();
                    cmd.CommandText = "PRAGMA table_info([" + tmp + "])";
                    using (var r = cmd.ExecuteReader()) while (r.Read()) if (cols.Exists(c => string.Equals(c, "[" + r.GetString(1) + "]", StringComparison.OrdinalIgnoreCase))) kept.Add("[" + r.GetString(1) + "]");
                    string list = string.Join(", ", kept);
                    // DROP TABLE also removes the indexes and triggers made apart from the table's
                    // definition, and they are not made again, while SQL Server's constraint
                    // changes leave them in place.
                    cmd.CommandText = "INSERT INTO [" + tmp + "] (" + list + ") SELECT " + list + " FROM [" + name + "]; DROP TABLE [" + name + "]; ALTER TABLE [" + tmp + "] RENAME TO [" + name + "]; RELEASE rebuild; PRAGMA legacy_alter_table = OFF;";
                    cmd.ExecuteNonQuery();
                }
                catch (Exception)
                {
                    cmd.CommandText = "ROLLBACK TO rebuild; RELEASE rebuild; PRAGMA legacy_alter_table = OFF;";
                    cmd.ExecuteNonQuery();
                    throw;
                }
            }
        }
    }
}
