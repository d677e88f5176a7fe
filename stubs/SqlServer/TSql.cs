// Stands in for SQL Server's T-SQL parser: splits a batch into statements and rewrites the T-SQL forms the
// project's SQL uses (dbo./[ ] names, N'..', + on strings, LEN/RIGHT/LEFT/ISNULL, TOP, @@IDENTITY/SCOPE_IDENTITY,
// sys.* and INFORMATION_SCHEMA views, IDENTITY columns, index options, UPDATE .. FROM) into SQLite's dialect.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    internal enum TK { Word, Quoted, Str, Num, Param, Op }

    internal sealed class Tok
    {
        public TK Kind;
        public string Text; // Word: as written; Quoted: the name; Str: the value; Param: lower case

        public Tok(TK kind, string text)
        {
            Kind = kind;
            Text = text;
        }

        public bool Is(string word) => Kind == TK.Word && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
        public bool IsOp(string op) => Kind == TK.Op && Text == op;
        public bool IsName => Kind == TK.Word || Kind == TK.Quoted;
        public string Upper => Kind == TK.Word ? Text.ToUpperInvariant() : "";

        public override string ToString()
        {
            switch (Kind)
            {
                case TK.Quoted: return "\"" + Text.Replace("\"", "\"\"") + "\"";
                case TK.Str: return "'" + Text.Replace("'", "''") + "'";
                default: return Text;
            }
        }
    }

    internal static class TSql
    {
        private static readonly HashSet<string> StatementWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "EXEC", "EXECUTE", "SET", "IF", "BEGIN", "COMMIT", "ROLLBACK", "USE", "TRUNCATE", "DECLARE", "PRINT" };

        private static readonly HashSet<string> NoSplitAfter = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "UNION", "ALL", "EXCEPT", "INTERSECT", "ON", "FOR", "AFTER", "OF", "AS", "ELSE", "THEN", "EXISTS", "INSTEAD", "NOT", "WITH" };

        private static readonly HashSet<string> ExpressionEnds = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "SET", "THEN", "ELSE", "WHEN", "END", "AS", "ON", "IS", "LIKE", "IN", "BETWEEN",
          "ORDER", "GROUP", "BY", "HAVING", "UNION", "VALUES", "INTO", "CASE", "JOIN", "EXISTS", "DISTINCT", "TOP", "ASC", "DESC", "LIMIT" };

        private static readonly HashSet<string> TableHints = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST", "TABLOCK", "TABLOCKX", "PAGLOCK", "READUNCOMMITTED", "READCOMMITTED", "SERIALIZABLE", "XLOCK" };

        // ---- lexer ----

        public static List<Tok> Lex(string sql)
        {
            var tokens = new List<Tok>();
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                if (char.IsWhiteSpace(c))
                {
                    i++;
                }
                else if (c == '-' && At(sql, i + 1) == '-')
                {
                    while (i < sql.Length && sql[i] != '\n') { i++; }
                }
                else if (c == '/' && At(sql, i + 1) == '*')
                {
                    int end = sql.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = end < 0 ? sql.Length : end + 2;
                }
                else if (c == '\'' || ((c == 'N' || c == 'n') && At(sql, i + 1) == '\''))
                {
                    // The N prefix is dropped, so N'..' and '..' become the same kind of string
                    // token. SQL Server types them as nvarchar and varchar.
                    if (c != '\'') { i++; }
                    tokens.Add(new Tok(TK.Str, ReadQuoted(sql, ref i, '\'', '\'')));
                }
                else if (c == '[')
                {
                    tokens.Add(new Tok(TK.Quoted, ReadQuoted(sql, ref i, '[', ']')));
                }
                else if (c == '"')
                {
                    tokens.Add(new Tok(TK.Quoted, ReadQuoted(sql, ref i, '"', '"')));
                }
                else if (char.IsDigit(c) || (c == '.' && char.IsDigit(At(sql, i + 1))))
                {
                    int start = i;
                    while (i < sql.Length && (char.IsDigit(sql[i]) || sql[i] == '.' || ((sql[i] == 'e' || sql[i] == 'E') && i + 1 < sql.Length && (char.IsDigit(sql[i + 1]) || sql[i + 1] == '-' || sql[i + 1] == '+'))))
                    {
                        i += (sql[i] == 'e' || sql[i] == 'E') ? 2 : 1;
                    }
                    tokens.Add(new Tok(TK.Num, sql.Substring(start, i - start)));
                }
                else if (c == '@' || char.IsLetter(c) || c == '_' || c == '#')
                {
                    int start = i++;
                    while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@' || sql[i] == '$' || sql[i] == '#')) { i++; }
                    string word = sql.Substring(start, i - start);
                    tokens.Add(c == '@' ? new Tok(TK.Param, word.ToLowerInvariant()) : new Tok(TK.Word, word));
                }
                else
                {
                    string two = i + 1 < sql.Length ? sql.Substring(i, 2) : "";
                    if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "||")
                    {
                        tokens.Add(new Tok(TK.Op, two));
                        i += 2;
                    }
                    else
                    {
                        tokens.Add(new Tok(TK.Op, c.ToString()));
                        i++;
                    }
                }
            }
            return tokens;
        }

        private static char At(string s, int i) => i < s.Length ? s[i] : '\0';

        private static string ReadQuoted(string sql, ref int i, char open, char close)
        {
            var sb = new StringBuilder();
            i++;
            while (i < sql.Length)
            {
                if (sql[i] == close)
                {
                    if (At(sql, i + 1) == close)
                    {
                        sb.Append(close);
                        i += 2;
                        continue;
                    }
                    i++;
                    return sb.ToString();
                }
                sb.Append(sql[i++]);
            }
            throw new SqlError(105, "Unclosed quotation mark after the character string '" + sb + "'.", 15);
        }

        // ---- statements ----

        /// <summary>Splits a batch at ';' and where a new statement begins without one.</summary>
        public static List<List<Tok>> Split(List<Tok> t)
        {
            var result = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0, block = 0, bodyStart = -1;
            for (int i = 0; i < t.Count; i++)
            {
                Tok k = t[i];
                if (depth == 0 && block == 0)
                {
                    if (k.IsOp(";"))
                    {
                        Add(result, ref cur);
                        bodyStart = -1;
                        continue;
                    }
                    if (cur.Count > 0 && StatementWords.Contains(k.Upper) && (cur[0].Is("SET") || !NoSplitAfter.Contains(t[i - 1].Upper)))
                    {
                        bool isIf = cur[0].Is("IF");
                        if (isIf && bodyStart < 0)
                        {
                            bodyStart = cur.Count;
                        }
                        else
                        {
                            string first = isIf ? cur[bodyStart].Upper : cur[0].Upper;
                            if (Splits(first, k, i + 1 < t.Count ? t[i + 1] : null) && !(isIf && cur[cur.Count - 1].Is("ELSE")))
                            {
                                Add(result, ref cur);
                                bodyStart = -1;
                            }
                        }
                    }
                }
                if (k.IsOp("("))
                {
                    depth++;
                }
                else if (k.IsOp(")"))
                {
                    depth--;
                }
                else if (k.Is("CASE") || (k.Is("BEGIN") && !(i + 1 < t.Count && (t[i + 1].Is("TRAN") || t[i + 1].Is("TRANSACTION")))))
                {
                    block++;
                }
                else if (k.Is("END") && block > 0)
                {
                    block--;
                }
                cur.Add(k);
            }
            Add(result, ref cur);
            return result;
        }

        private static bool Splits(string first, Tok k, Tok next)
        {
            switch (k.Upper)
            {
                case "SELECT": return first != "INSERT" && first != "CREATE" && first != "ALTER" && first != "WITH";
                case "SET": return first != "UPDATE" && first != "ALTER";
                case "DROP": return first != "ALTER";
                case "BEGIN": return true;
                default: return true;
            }
        }

        private static void Add(List<List<Tok>> result, ref List<Tok> cur)
        {
            if (cur.Count > 0)
            {
                result.Add(cur);
                cur = new List<Tok>();
            }
        }

        /// <summary>Index of the token closing the group opened at <paramref name="open"/>.</summary>
        public static int Close(List<Tok> t, int open)
        {
            int depth = 0;
            for (int i = open; i < t.Count; i++)
            {
                if (t[i].IsOp("(")) { depth++; }
                else if (t[i].IsOp(")") && --depth == 0) { return i; }
            }
            throw new SqlError(102, "Incorrect syntax near '('.", 15);
        }

        /// <summary>Index of the first depth-0 word <paramref name="word"/> at or after <paramref name="from"/>, or -1.</summary>
        public static int Find(List<Tok> t, int from, params string[] words)
        {
            int depth = 0;
            for (int i = from; i < t.Count; i++)
            {
                if (t[i].IsOp("(")) { depth++; }
                else if (t[i].IsOp(")")) { depth--; }
                else if (depth == 0 && words.Any(w => t[i].Is(w))) { return i; }
            }
            return -1;
        }

        public static string Render(IEnumerable<Tok> t) => string.Join(" ", t.Select(k => k.ToString()));

        /// <summary>The last part of a (multi-part, bracketed) object name.</summary>
        public static string ObjectName(string name)
        {
            if (name == null)
            {
                return null;
            }
            List<Tok> t = Lex(name);
            Tok last = t.LastOrDefault(k => k.IsName);
            return last == null ? name : last.Text;
        }

        // ---- rewriting ----

        /// <summary>Rewrites one statement's tokens into SQLite's dialect.</summary>
        public static List<Tok> Translate(List<Tok> src, SqlEngine ctx, IDictionary<string, object> parameters)
        {
            var t = new List<Tok>(src.Count);
            for (int i = 0; i < src.Count; i++)
            {
                Tok k = src[i];
                Tok n1 = i + 1 < src.Count ? src[i + 1] : null;
                Tok n2 = i + 2 < src.Count ? src[i + 2] : null;
                Tok n3 = i + 3 < src.Count ? src[i + 3] : null;
                Tok n4 = i + 4 < src.Count ? src[i + 4] : null;
                bool dot1 = n1 != null && n1.IsOp(".");
                if (k.IsName && dot1 && n2 != null && n2.Is("sys") && n3 != null && n3.IsOp(".") && n4 != null && n4.IsName)
                {
                    t.AddRange(SysView(n4.Text, k.Text, ctx));
                    i += 4;
                }
                else if (k.Is("sys") && dot1 && n2 != null && n2.IsName)
                {
                    t.AddRange(SysView(n2.Text, ctx.DatabaseName, ctx));
                    i += 2;
                }
                else if (k.Is("INFORMATION_SCHEMA") && dot1 && n2 != null && n2.IsName)
                {
                    t.Add(new Tok(TK.Word, "information_schema_" + n2.Text.ToLowerInvariant()));
                    i += 2;
                }
                else if (k.IsName && dot1 && n2 != null && (n2.IsOp(".") || (n2.Is("dbo") && n3 != null && n3.IsOp("."))))
                {
                    i += n2.IsOp(".") ? 2 : 3; // db..name, db.dbo.name: the session's database
                }
                else if ((k.Is("dbo") || (k.Kind == TK.Quoted && k.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase))) && dot1)
                {
                    i += 1;
                }
                else if (k.Kind == TK.Param && k.Text.StartsWith("@@"))
                {
                    switch (k.Text)
                    {
                        // @@IDENTITY and SCOPE_IDENTITY both map to last_insert_rowid. This loses
                        // SQL Server's difference between them for rows inserted by triggers. With
                        // no insert yet on the connection, SQLite gives 0 where SQL Server gives
                        // NULL.
                        case "@@identity": t.AddRange(Lex("last_insert_rowid()")); break;
                        // SQLite's changes() counts only rows changed by INSERT, UPDATE or DELETE.
                        // SQL Server's @@ROWCOUNT also counts the rows a SELECT returned.
                        case "@@rowcount": t.AddRange(Lex("changes()")); break;
                        // The value is only 1 or 0. SQL Server raises @@TRANCOUNT by one for each
                        // nested BEGIN TRAN.
                        case "@@trancount": t.Add(new Tok(TK.Num, ctx.InTransaction ? "1" : "0")); break;
                        // The value is fixed at 51 for every session. SQL Server gives each
                        // session its own id.
                        case "@@spid": t.Add(new Tok(TK.Num, "51")); break;
                        case "@@version": t.Add(new Tok(TK.Str, "Microsoft SQL Server 2012 (stand-in on SQLite)")); break;
                        // Every other @@ function, such as @@ERROR or @@SERVERNAME, is refused
                        // here as an undeclared variable. SQL Server provides those functions.
                        default: throw new SqlError(137, "Must declare the scalar variable \"" + k.Text + "\".", 15);
                    }
                }
                else if (k.Kind == TK.Word && n1 != null && n1.IsOp("("))
                {
                    switch (k.Upper)
                    {
                        case "SCOPE_IDENTITY": t.Add(new Tok(TK.Word, "last_insert_rowid")); break;
                        case "LEN": t.Add(new Tok(TK.Word, "tsql_len")); break;
                        case "LEFT": t.Add(new Tok(TK.Word, "tsql_left")); break;
                        case "RIGHT": t.Add(new Tok(TK.Word, "tsql_right")); break;
                        case "ISNULL": t.Add(new Tok(TK.Word, "ifnull")); break;
                        // SQLite's length counts characters for text. DATALENGTH counts bytes, so
                        // an nvarchar value of 3 characters gives 3 here and 6 in SQL Server.
                        case "DATALENGTH": t.Add(new Tok(TK.Word, "length")); break;
                        // The style argument of CONVERT is dropped. The CAST uses SQLite type
                        // affinity, so a length such as varchar(5) does not truncate the value as
                        // SQL Server does.
                        case "CONVERT":
                            int end = Close(src, i + 1);
                            int typeEnd = TopLevelComma(src, i + 2, end);
                            int styleAt = TopLevelComma(src, typeEnd + 1, end);
                            t.AddRange(Lex("CAST("));
                            t.AddRange(Translate(src.GetRange(typeEnd + 1, styleAt - typeEnd - 1), ctx, parameters));
                            t.Add(new Tok(TK.Word, "AS"));
                            t.AddRange(Translate(src.GetRange(i + 2, typeEnd - i - 2), ctx, parameters));
                            t.Add(new Tok(TK.Op, ")"));
                            i = end;
                            break;
                        case "COUNT_BIG": t.Add(new Tok(TK.Word, "count")); break;
                        // The result is the table's SQLite root page number, not a SQL Server
                        // object id. The second, object-type argument is ignored.
                        case "OBJECT_ID":
                            int close = Close(src, i + 1);
                            int comma = src.FindIndex(i + 2, close - i - 2, x => x.IsOp(","));
                            t.AddRange(Lex("(SELECT rootpage FROM main.sqlite_master WHERE type IN ('table','view') AND name = tsql_objname("));
                            t.AddRange(Translate(src.GetRange(i + 2, (comma < 0 ? close : comma) - i - 2), ctx, parameters));
                            t.AddRange(Lex(") COLLATE NOCASE)"));
                            i = close;
                            break;
                        default: t.Add(k); break;
                    }
                }
                else if (k.IsOp("(") && n1 != null && n1.Is("max") && n2 != null && n2.IsOp(")"))
                {
                    i += 2; // nvarchar(max)
                }
                else if (k.Is("WITH") && n1 != null && n1.IsOp("(") && n2 != null && TableHints.Contains(n2.Text))
                {
                    // Table hints such as NOLOCK are removed and have no effect on locking here.
                    i = Close(src, i + 1);
                }
                else
                {
                    t.Add(k);
                }
            }
            Concatenation(t, parameters);
            Top(t);
            OrderBy(t);
            if (t.Count > 0 && t[0].Is("UPDATE"))
            {
                t = UpdateFrom(t);
            }
            return t;
        }

        /// <summary>SQL Server binds an unqualified ORDER BY name to the select-list column of that name; SQLite calls it ambiguous.</summary>
        private static void OrderBy(List<Tok> t)
        {
            int from = t.Count > 0 && t[0].Is("SELECT") ? Find(t, 1, "FROM") : -1;
            int order = from < 0 ? -1 : Find(t, from, "ORDER");
            for (int i = order < 0 ? t.Count : order + 2; i < t.Count; i++)
            {
                if (t[i].Kind != TK.Word || t[i - 1].IsOp(".") || (i + 1 < t.Count && t[i + 1].IsOp(".")))
                {
                    continue;
                }
                for (int j = 3; j < from; j++)
                {
                    if (t[j].IsName && t[j - 1].IsOp(".") && (t[j + 1].IsOp(",") || j + 1 == from)
                        && string.Equals(t[j].Text, t[i].Text, StringComparison.OrdinalIgnoreCase))
                    {
                        t.InsertRange(i, new[] { t[j - 2], t[j - 1] });
                        i += 2;
                        break;
                    }
                }
            }
        }

        private static int TopLevelComma(List<Tok> t, int from, int end)
        {
            int depth = 0;
            for (int i = from; i < end; i++)
            {
                if (t[i].IsOp("(")) { depth++; }
                else if (t[i].IsOp(")")) { depth--; }
                else if (depth == 0 && t[i].IsOp(",")) { return i; }
            }
            return end;
        }

        private static IEnumerable<Tok> SysView(string view, string database, SqlEngine ctx)
        {
            ctx.SysViewsUsed = true;
            switch (view.ToLowerInvariant())
            {
                case "database_files":
                    return Lex("(SELECT * FROM sys_database_files WHERE db = ").Append(new Tok(TK.Str, database)).Append(new Tok(TK.Op, ")"));
                case "databases":
                case "tables":
                case "objects":
                case "indexes":
                case "columns":
                    return new[] { new Tok(TK.Word, "sys_" + view.ToLowerInvariant()) };
                // Only the sys views listed above exist here. Any other view gives error 208,
                // while SQL Server has many more.
                default:
                    throw new SqlError(208, "Invalid object name 'sys." + view + "'.");
            }
        }

        /// <summary>'+' between operands of which one is a string literal or a string parameter becomes '||'.</summary>
        private static void Concatenation(List<Tok> t, IDictionary<string, object> parameters)
        {
            for (int i = 0; i < t.Count; i++)
            {
                if (!t[i].IsOp("+"))
                {
                    continue;
                }
                int start = Extent(t, i, -1), end = Extent(t, i, 1);
                bool text = false;
                int depth = 0;
                for (int j = start; j <= end; j++)
                {
                    if (t[j].IsOp("(")) { depth++; }
                    else if (t[j].IsOp(")")) { depth--; }
                    else if (depth == 0 && (t[j].Kind == TK.Str || (t[j].Kind == TK.Param && parameters.TryGetValue(t[j].Text, out object v) && v is string)))
                    {
                        text = true;
                    }
                }
                // '+' becomes '||' only when a string literal or string parameter is in the
                // expression. Two text columns joined by '+' stay numeric addition in SQLite,
                // where SQL Server would join the strings.
                if (text)
                {
                    depth = 0;
                    for (int j = start; j <= end; j++)
                    {
                        if (t[j].IsOp("(")) { depth++; }
                        else if (t[j].IsOp(")")) { depth--; }
                        else if (depth == 0 && t[j].IsOp("+")) { t[j] = new Tok(TK.Op, "||"); }
                    }
                }
            }
        }

        private static int Extent(List<Tok> t, int from, int step)
        {
            int depth = 0, i = from + step;
            for (; i >= 0 && i < t.Count; i += step)
            {
                Tok k = t[i];
                if (k.IsOp(step > 0 ? "(" : ")"))
                {
                    depth++;
                }
                else if (k.IsOp(step > 0 ? ")" : "("))
                {
                    if (depth == 0) { break; }
                    depth--;
                }
                else if (depth == 0 && ((k.Kind == TK.Op && "+-*/%||".Contains(k.Text) == false && k.Text != ".") || ExpressionEnds.Contains(k.Upper)))
                {
                    break;
                }
            }
            return i - step;
        }

        /// <summary>SELECT [DISTINCT] TOP n / TOP (n) becomes LIMIT n at the end of that SELECT.</summary>
        private static void Top(List<Tok> t)
        {
            for (int i = t.Count - 1; i >= 0; i--)
            {
                if (!t[i].Is("SELECT"))
                {
                    continue;
                }
                int j = i + 1 < t.Count && t[i + 1].Is("DISTINCT") ? i + 2 : i + 1;
                // Only a TOP directly after SELECT or SELECT DISTINCT becomes LIMIT. TOP in
                // UPDATE, DELETE or INSERT, and TOP .. PERCENT or WITH TIES, are not rewritten
                // here.
                if (j >= t.Count || !t[j].Is("TOP"))
                {
                    continue;
                }
                List<Tok> n = j + 1 < t.Count && t[j + 1].IsOp("(") ? t.GetRange(j + 2, Close(t, j + 1) - j - 2) : t.GetRange(j + 1, 1);
                t.RemoveRange(j, n.Count == 1 && !t[j + 1].IsOp("(") ? 2 : n.Count + 3);
                int depth = 0, end = j;
                for (; end < t.Count; end++)
                {
                    if (t[end].IsOp("(")) { depth++; }
                    else if (t[end].IsOp(")") && depth-- == 0) { break; }
                }
                t.Insert(end, new Tok(TK.Word, "LIMIT"));
                t.InsertRange(end + 1, n);
            }
        }

        /// <summary>UPDATE x SET .. FROM x [alias] [, y | JOIN y ON c] [WHERE w]: the target leaves the FROM list.</summary>
        private static List<Tok> UpdateFrom(List<Tok> t)
        {
            int set = Find(t, 1, "SET");
            int from = set < 0 ? -1 : Find(t, set, "FROM");
            if (from < 0)
            {
                return t;
            }
            int where = Find(t, from, "WHERE");
            int fromEnd = where < 0 ? t.Count : where;
            string target = t[1].Text;
            if (!t[from + 1].IsName)
            {
                return t;
            }
            string table = t[from + 1].Text;
            int p = from + 2;
            if (p < fromEnd && t[p].Is("AS")) { p++; }
            string alias = null;
            if (p < fromEnd && t[p].IsName && !new[] { "JOIN", "INNER", "LEFT", "ON", "WHERE" }.Any(w => t[p].Is(w)))
            {
                alias = t[p++].Text;
            }
            if (!target.Equals(table, StringComparison.OrdinalIgnoreCase) && !target.Equals(alias, StringComparison.OrdinalIgnoreCase))
            {
                return t;
            }

            var result = new List<Tok> { t[0], new Tok(TK.Quoted, table) };
            if (alias != null)
            {
                result.Add(new Tok(TK.Word, "AS"));
                result.Add(new Tok(TK.Quoted, alias));
            }
            result.AddRange(t.GetRange(set, from - set));
            List<Tok> condition = null;
            if (p < fromEnd && t[p].IsOp(","))
            {
                result.Add(new Tok(TK.Word, "FROM"));
                result.AddRange(t.GetRange(p + 1, fromEnd - p - 1));
            }
            else if (p < fromEnd)
            {
                if (t[p].Is("INNER")) { p++; }
                int on = Find(t, p, "ON");
                int next = Find(t, on + 1, "JOIN", "INNER", "LEFT");
                int condEnd = next < 0 || next > fromEnd ? fromEnd : next;
                result.Add(new Tok(TK.Word, "FROM"));
                result.AddRange(t.GetRange(p + 1, on - p - 1));
                result.AddRange(t.GetRange(condEnd, fromEnd - condEnd));
                condition = t.GetRange(on + 1, condEnd - on - 1);
            }
            if (condition != null || where >= 0)
            {
                result.Add(new Tok(TK.Word, "WHERE"));
                if (condition != null)
                {
                    result.Add(new Tok(TK.Op, "("));
                    result.AddRange(condition);
                    result.Add(new Tok(TK.Op, ")"));
                    if (where >= 0) { result.Add(new Tok(TK.Word, "AND")); }
                }
                if (where >= 0)
                {
                    result.Add(new Tok(TK.Op, "("));
                    result.AddRange(t.GetRange(where + 1, t.Count - where - 1));
                    result.Add(new Tok(TK.Op, ")"));
                }
            }
            return result;
        }

        /// <summary>CREATE TABLE: IDENTITY becomes INTEGER PRIMARY KEY AUTOINCREMENT, text columns compare without case
        /// (as the default collation does), storage and index options are dropped.</summary>
        public static List<Tok> CreateTable(List<Tok> t)
        {
            int open = t.FindIndex(k => k.IsOp("("));
            int close = Close(t, open);
            var defs = new List<List<Tok>>();
            var cur = new List<Tok>();
            for (int i = open + 1; i < close; i++)
            {
                if (t[i].IsOp("("))
                {
                    int c = Close(t, i);
                    cur.AddRange(t.GetRange(i, c - i + 1));
                    i = c;
                }
                else if (t[i].IsOp(","))
                {
                    defs.Add(cur);
                    cur = new List<Tok>();
                }
                else
                {
                    cur.Add(t[i]);
                }
            }
            defs.Add(cur);

            List<Tok> identity = defs.FirstOrDefault(d => d.Count > 1 && !IsTableConstraint(d) && d.Any(k => k.Is("IDENTITY")));
            var result = t.GetRange(0, open + 1);
            foreach (List<Tok> def in defs)
            {
                List<Tok> d = CleanOptions(def);
                // The IDENTITY seed and increment are ignored. AUTOINCREMENT starts at 1 and steps
                // by 1, so IDENTITY(100,5) here numbers rows 1, 2, 3.
                if (def == identity)
                {
                    d = new List<Tok> { def[0] };
                    d.AddRange(Lex("INTEGER PRIMARY KEY AUTOINCREMENT"));
                }
                else if (identity != null && d.Any(k => k.Is("PRIMARY")))
                {
                    int pk = d.FindIndex(k => k.Is("PRIMARY"));
                    int keyOpen = d.FindIndex(pk, k => k.IsOp("("));
                    List<Tok> keys = keyOpen < 0 ? new List<Tok>() : d.GetRange(keyOpen + 1, Close(d, keyOpen) - keyOpen - 1).Where(k => k.IsName && !k.Is("ASC") && !k.Is("DESC")).ToList();
                    if (IsTableConstraint(d) && keys.Count == 1 && keys[0].Text.Equals(identity[0].Text, StringComparison.OrdinalIgnoreCase))
                    {
                        continue; // the identity column is the key already
                    }
                    d[pk] = new Tok(TK.Word, "UNIQUE");
                    d.RemoveAt(pk + 1);
                }
                if (!IsTableConstraint(d) && d.Count > 1 && def != identity)
                {
                    d[1] = new Tok(TK.Word, d[1].Text);
                    int coll = d.FindIndex(k => k.Is("COLLATE"));
                    if (coll >= 0)
                    {
                        // Every named collation becomes NOCASE here, so a case-sensitive SQL
                        // Server collation compares without case.
                        d[coll + 1] = new Tok(TK.Word, "NOCASE");
                    }
                    else if (new[] { "char", "text", "uniqueidentifier", "xml", "sysname" }.Any(s => d[1].Text.ToLowerInvariant().Contains(s)))
                    {
                        int at = d.Count > 2 && d[2].IsOp("(") ? Close(d, 2) + 1 : 2;
                        // SQLite's NOCASE folds only ASCII letters. SQL Server's case-insensitive
                        // collations also fold accented and other non-ASCII letters.
                        d.InsertRange(at, Lex("COLLATE NOCASE"));
                    }
                }
                if (result.Count > open + 1)
                {
                    result.Add(new Tok(TK.Op, ","));
                }
                result.AddRange(d);
            }
            result.Add(new Tok(TK.Op, ")"));
            return result;
        }

        private static bool IsTableConstraint(List<Tok> d) => d.Count > 0 && new[] { "CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK" }.Any(w => d[0].Is(w));

        /// <summary>Drops CLUSTERED/NONCLUSTERED, ROWGUIDCOL, WITH (..), ON [filegroup] from a definition.</summary>
        private static List<Tok> CleanOptions(List<Tok> d)
        {
            var r = new List<Tok>();
            for (int i = 0; i < d.Count; i++)
            {
                if (d[i].Is("CLUSTERED") || d[i].Is("NONCLUSTERED") || d[i].Is("ROWGUIDCOL"))
                {
                    continue;
                }
                if (d[i].Is("WITH") && i + 1 < d.Count && d[i + 1].IsOp("("))
                {
                    i = Close(d, i + 1);
                    continue;
                }
                if (d[i].Is("ON") && i + 1 < d.Count && d[i + 1].IsName && !d[i + 1].Is("DELETE") && !d[i + 1].Is("UPDATE"))
                {
                    i++;
                    continue;
                }
                r.Add(d[i]);
            }
            return r;
        }

        /// <summary>CREATE [UNIQUE] [NON]CLUSTERED INDEX n ON t (cols) [INCLUDE (..)] [WHERE ..] [WITH (..)] [ON fg].</summary>
        public static List<Tok> CreateIndex(List<Tok> t)
        {
            int open = t.FindIndex(k => k.IsOp("("));
            int close = Close(t, open);
            var result = t.GetRange(0, close + 1).Where(k => !k.Is("CLUSTERED") && !k.Is("NONCLUSTERED")).ToList();
            for (int i = close + 1; i < t.Count; i++)
            {
                if ((t[i].Is("INCLUDE") || t[i].Is("WITH")) && i + 1 < t.Count && t[i + 1].IsOp("("))
                {
                    i = Close(t, i + 1);
                }
                else if (t[i].Is("ON"))
                {
                    i++;
                }
                else
                {
                    result.Add(t[i]);
                }
            }
            return result;
        }

        public static string Literal(object value)
        {
            switch (value)
            {
                case null: return "NULL";
                case string s: return "'" + s.Replace("'", "''") + "'";
                case double d: return d.ToString("R", CultureInfo.InvariantCulture);
                default: return Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }
    }
}
