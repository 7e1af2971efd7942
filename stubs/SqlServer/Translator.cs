// Stand-in for Microsoft SQL Server: rewrites the T-SQL forms the project sends into SQLite's dialect.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    static class Translator
    {
        /// <summary>Cuts a batch into statements at semicolons outside literals and brackets, leaving out -- comments.</summary>
        public static List<string> Split(string sql)
        {
            var list = new List<string>();
            var sb = new StringBuilder();
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
                {
                    while (i < sql.Length && sql[i] != '\n') i++;
                    sb.Append('\n');
                    continue;
                }
                if (c == '\'' || c == '"' || c == '[')
                {
                    char end = c == '[' ? ']' : c;
                    int j = i + 1;
                    while (j < sql.Length)
                    {
                        if (sql[j] == end)
                        {
                            if (j + 1 < sql.Length && sql[j + 1] == end) { j += 2; continue; }
                            break;
                        }
                        j++;
                    }
                    sb.Append(sql, i, Math.Min(j, sql.Length - 1) - i + 1);
                    i = j;
                    continue;
                }
                if (c == ';') { list.Add(sb.ToString()); sb.Clear(); continue; }
                sb.Append(c);
            }
            list.Add(sb.ToString());
            list.RemoveAll(s => s.Trim().Length == 0);
            return list;
        }

        /// <summary>Cuts a script into batches at lines holding only GO.</summary>
        public static List<string> SplitScript(string script)
        {
            var list = new List<string>();
            foreach (var part in Regex.Split(script, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                if (part.Trim().Length > 0) list.Add(part);
            return list;
        }

        static readonly Regex DateLiteral = new Regex(@"^(\d{4})(\d{2})(\d{2})(?: (\d{2}):(\d{2}):(\d{2})(\.\d+)?)?$");

        /// <summary>Rewrites one statement. Literals are kept apart so that rewriting never touches them.</summary>
        public static string Translate(string stmt)
        {
            // Replace literals by placeholders, rewriting 'yyyyMMdd HH:mm:ss' dates and dropping N prefixes.
            var literals = new List<string>();
            var sb = new StringBuilder();
            for (int i = 0; i < stmt.Length; i++)
            {
                char c = stmt[i];
                if (c == '\'')
                {
                    int j = i + 1;
                    var lit = new StringBuilder();
                    while (j < stmt.Length)
                    {
                        if (stmt[j] == '\'')
                        {
                            if (j + 1 < stmt.Length && stmt[j + 1] == '\'') { lit.Append('\''); j += 2; continue; }
                            break;
                        }
                        lit.Append(stmt[j]);
                        j++;
                    }
                    if (sb.Length > 0 && (sb[sb.Length - 1] == 'N' || sb[sb.Length - 1] == 'n') && (sb.Length == 1 || !IsIdent(sb[sb.Length - 2])))
                        sb.Length--;
                    literals.Add("'" + DateText(lit.ToString()).Replace("'", "''") + "'");
                    sb.Append("\u0001").Append(literals.Count - 1).Append("\u0002");
                    i = j;
                    continue;
                }
                sb.Append(c);
            }
            // Later only a + beside a literal placeholder becomes ||. Joining two text columns or
            // parameters with + stays an addition in SQLite, while SQL Server joins the text.
            string s = sb.ToString();

            // T-SQL joins strings with +: a + next to a string literal joins text.
            s = Regex.Replace(s, "\\+(?=\\s*\u0001)|(?<=\u0002\\s*)\\+", "||");
            s = Regex.Replace(s, @"@@IDENTITY|SCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"^\s*BEGIN\s+TRAN(SACTION)?\b\s*\w*\s*$", "BEGIN", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"^\s*(COMMIT|ROLLBACK)\s+TRAN(SACTION)?\b\s*\w*\s*$", "$1", RegexOptions.IgnoreCase);
            s = ConvertToCast(s);
            s = TopToLimit(s);
            if (Regex.IsMatch(s, @"^\s*(CREATE\s+TABLE|ALTER\s+TABLE)\b", RegexOptions.IgnoreCase))
                s = Ddl(s);

            return Regex.Replace(s, "\u0001(\\d+)\u0002", m => literals[int.Parse(m.Groups[1].Value)]);
        }

        static bool IsIdent(char c) { return char.IsLetterOrDigit(c) || c == '_' || c == '@' || c == '#'; }

        /// <summary>SQL Server reads 'yyyyMMdd[ HH:mm:ss]' as a date; SQLite stores dates as sortable ISO text.</summary>
        static string DateText(string lit)
        {
            var m = DateLiteral.Match(lit);
            if (!m.Success) return lit;
            int y = int.Parse(m.Groups[1].Value), mo = int.Parse(m.Groups[2].Value), d = int.Parse(m.Groups[3].Value);
            // Any literal of this shape is rewritten, even one meant for a text column, where SQL
            // Server keeps the digits as typed.
            if (y < 1753 || mo < 1 || mo > 12 || d < 1 || d > DateTime.DaysInMonth(y, mo)) return lit;
            var text = string.Format("{0:0000}-{1:00}-{2:00} {3}", y, mo, d, m.Groups[4].Success ? m.Groups[4].Value + ":" + m.Groups[5].Value + ":" + m.Groups[6].Value : "00:00:00");
            if (m.Groups[7].Success && m.Groups[7].Value.TrimEnd('0').Length > 1) text += m.Groups[7].Value;
            return text;
        }

        /// <summary>Index of the parenthesis closing the one opened just before start, or -1.</summary>
        static int Closing(string s, int start)
        {
            int depth = 1;
            for (int i = start; i < s.Length; i++)
            {
                if (s[i] == '(') depth++;
                else if (s[i] == ')' && --depth == 0) return i;
            }
            return -1;
        }

        /// <summary>CONVERT(type, expr[, style]) becomes CAST(expr AS type).</summary>
        static string ConvertToCast(string s)
        {
            var re = new Regex(@"\bCONVERT\s*\(", RegexOptions.IgnoreCase);
            Match m;
            int from = 0;
            while ((m = re.Match(s, from)).Success)
            {
                int open = m.Index + m.Length;
                int close = Closing(s, open);
                if (close < 0) break;
                var args = TopLevelArgs(s.Substring(open, close - open));
                if (args.Count < 2) { from = close; continue; }
                // A third style argument is dropped, so CONVERT with a style gives the plain CAST
                // result rather than SQL Server's styled text.
                string repl = "CAST(" + args[1].Trim() + " AS " + args[0].Trim() + ")";
                s = s.Substring(0, m.Index) + repl + s.Substring(close + 1);
                from = m.Index + 5;
            }
            return s;
        }

        static List<string> TopLevelArgs(string inner)
        {
            var list = new List<string>();
            int depth = 0, last = 0;
            for (int i = 0; i < inner.Length; i++)
            {
                if (inner[i] == '(') depth++;
                else if (inner[i] == ')') depth--;
                else if (inner[i] == ',' && depth == 0) { list.Add(inner.Substring(last, i - last)); last = i + 1; }
            }
            list.Add(inner.Substring(last));
            return list;
        }

        /// <summary>SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n, at the end of its own query.</summary>
        static string TopToLimit(string s)
        {
            var re = new Regex(@"\bSELECT(\s+DISTINCT)?\s+TOP\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase);
            Match m;
            while ((m = re.Match(s)).Success)
            {
                // The query ends at the parenthesis closing the one it stands in, or at the end.
                int depth = 0, end = s.Length;
                for (int i = m.Index + m.Length; i < s.Length; i++)
                {
                    if (s[i] == '(') depth++;
                    else if (s[i] == ')') { if (depth == 0) { end = i; break; } depth--; }
                }
                string head = "SELECT" + m.Groups[1].Value + " ";
                string body = s.Substring(m.Index + m.Length, end - m.Index - m.Length).TrimEnd();
                s = s.Substring(0, m.Index) + head + body + " LIMIT " + m.Groups[2].Value + s.Substring(end);
            }
            return s;
        }

        static readonly Regex TextType = new Regex(@"\b(N?VARCHAR|N?CHAR|N?TEXT)\b(\s*\(\s*(\d+|MAX)\s*\))?", RegexOptions.IgnoreCase);

        /// <summary>Table definitions: identity keys, case-insensitive text (SQL Server's default collation), several ADDs.</summary>
        static string Ddl(string s)
        {
            // The identity seed and increment are dropped, so keys start at 1 and step by 1
            // whatever was declared, unlike SQL Server.
            s = Regex.Replace(s, @"\b(INT|INTEGER|BIGINT)\s+IDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
            // SQLite's NOCASE folds only ASCII letters, so non-ASCII letters still compare
            // case-sensitively, unlike SQL Server's case-insensitive collation.
            s = TextType.Replace(s, m => m.Value + " COLLATE NOCASE");
            s = Regex.Replace(s, @"^(\s*ALTER\s+TABLE\s+\S+\s+DROP\s+)(?!COLUMN\b|CONSTRAINT\b)", "$1COLUMN ", RegexOptions.IgnoreCase);
            var add = Regex.Match(s, @"^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+(?!CONSTRAINT)", RegexOptions.IgnoreCase);
            if (add.Success)
            {
                var cols = TopLevelArgs(s.Substring(add.Length));
                var parts = new List<string>();
                foreach (var c in cols) parts.Add("ALTER TABLE " + add.Groups[1].Value + " ADD COLUMN " + c.Trim());
                s = string.Join(";\n", parts);
            }
            return s;
        }
    }
}
