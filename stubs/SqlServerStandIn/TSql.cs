// Stand-in for Microsoft SQL Server: rewrites the T-SQL forms that the project's SQL uses into
// PostgreSQL, one statement at a time. It knows only those forms; it is not a T-SQL implementation.
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

enum K { Space, Comment, Str, Num, Ident, Quoted, Param, Op }

sealed record Tok(K Kind, string Text)
{
    public bool Is(string word) => Kind == K.Ident && Text.Equals(word, StringComparison.OrdinalIgnoreCase);
    public bool Sig => Kind != K.Space && Kind != K.Comment;
}

sealed class Statement
{
    public string Sql;
    public int Command = 0xC1;
    public bool DefinesTable;
    public List<string> Parameters = new();
    public Dictionary<string, string> Spellings = new(StringComparer.OrdinalIgnoreCase);

    // The name a result column comes back under: as the query spells it, else as the schema does.
    public string ColumnName(string pg)
    {
        // PostgreSQL names an unnamed computed column ?column?, and this gives it SQL Server's
        // empty name. An unnamed call such as COUNT(*) still comes back under PostgreSQL's name
        // for it (count), where SQL Server gives it no name.
        if (pg == "?column?") return "";
        if (Spellings.TryGetValue(pg, out var s)) return s;
        lock (TSql.Schema) return TSql.Schema.TryGetValue(pg, out s) ? s : pg;
    }
}

static class TSql
{
    // Column and table names as the schema's CREATE TABLE statements spell them.
    public static readonly Dictionary<string, string> Schema = new(StringComparer.OrdinalIgnoreCase);

    static readonly Regex Lexer = new(
        @"\G(?:(?<s>\s+)|(?<c>--[^\n]*|/\*[\s\S]*?\*/)|(?<str>N?'(?:[^']|'')*')|(?<q>\[[^\]]*\]|""[^""]*"")" +
        @"|(?<p>@@?[\w$#]+)|(?<n>\d+(?:\.\d*)?(?:[eE][-+]?\d+)?|\.\d+)|(?<i>[\p{L}_#][\p{L}\p{N}_$#]*)|(?<o><>|!=|<=|>=|\|\||::|.))",
        RegexOptions.Compiled);

    /// <summary>
    /// Some types keep other rules than SQL Server's. smallint also holds negatives and values
    /// above 255, which tinyint refuses. boolean does not take the integers 0 and 1 that bit takes.
    /// timestamp(3) keeps whole milliseconds where datetime keeps steps of 1/300 second.
    /// smalldatetime's seconds are kept rather than rounded to the minute. datetime2 keeps
    /// microseconds rather than its seven digits.
    /// </summary>
    static readonly Dictionary<string, string> Types = new(StringComparer.OrdinalIgnoreCase)
    {
        ["tinyint"] = "smallint", ["bit"] = "boolean", ["money"] = "numeric(19,4)", ["smallmoney"] = "numeric(10,4)",
        ["float"] = "float8", ["real"] = "float4", ["datetime"] = "timestamp(3)", ["smalldatetime"] = "timestamp(0)",
        ["datetime2"] = "timestamp", ["nvarchar"] = "varchar", ["nchar"] = "char", ["ntext"] = "text",
        ["image"] = "bytea", ["varbinary"] = "bytea", ["binary"] = "bytea", ["uniqueidentifier"] = "uuid", ["sysname"] = "varchar(128)",
    };

    static readonly HashSet<string> Starts = new(StringComparer.OrdinalIgnoreCase)
        { "INSERT", "UPDATE", "DELETE", "DECLARE", "CREATE", "DROP", "TRUNCATE", "ALTER", "SELECT", "SET" };

    public static List<Tok> Lex(string sql)
    {
        var toks = new List<Tok>();
        for (int at = 0; at < sql.Length;)
        {
            var m = Lexer.Match(sql, at);
            var kind = m.Groups["s"].Success ? K.Space : m.Groups["c"].Success ? K.Comment : m.Groups["str"].Success ? K.Str
                : m.Groups["q"].Success ? K.Quoted : m.Groups["p"].Success ? K.Param : m.Groups["n"].Success ? K.Num
                : m.Groups["i"].Success ? K.Ident : K.Op;
            toks.Add(new Tok(kind, m.Value));
            at += m.Length;
        }
        return toks;
    }

    public static List<Statement> Translate(string tsql, IEnumerable<string> parameters)
    {
        var prms = new HashSet<string>(parameters, StringComparer.OrdinalIgnoreCase);
        var result = new List<Statement>();
        foreach (var toks in Split(Lex(tsql)))
        {
            var st = new Statement();
            var first = toks.First(t => t.Sig);
            st.Command = first.Is("INSERT") ? 0xC3 : first.Is("DELETE") ? 0xC4 : first.Is("UPDATE") ? 0xC5 : first.Is("SELECT") ? 0xC1 : 0xC6;
            bool ddl = first.Is("CREATE") || first.Is("ALTER") || first.Is("DECLARE");
            var sig = toks.Where(t => t.Sig).ToList();
            if (first.Is("CREATE") && sig.Count > 1 && sig[1].Is("FUNCTION"))
            {
                st.Sql = Function(toks);
                // a table function's columns come back named as its SELECT spells them
                st.DefinesTable = sig.Any(t => t.Is("TABLE"));
                if (st.DefinesTable) foreach (var t in toks.Where(t => t.Kind is K.Ident or K.Quoted)) st.Spellings.TryAdd(Unquote(t.Text), Unquote(t.Text));
                result.Add(st);
                continue;
            }
            foreach (var t in toks)
                if (t.Kind is K.Ident or K.Quoted) st.Spellings.TryAdd(Unquote(t.Text), Unquote(t.Text));
            var stmt = WithinGroup(first.Is("UPDATE") ? UpdateFrom(toks) : first.Is("DELETE") ? DeleteFrom(toks) : first.Is("SELECT") ? SelectInto(toks) : toks);
            st.DefinesTable = first.Is("CREATE") && sig.Count > 1 && sig[1].Is("TABLE");
            if (st.DefinesTable) lock (Schema) foreach (var kv in st.Spellings) Schema[kv.Key] = kv.Value;
            st.Sql = Rewrite(stmt, ddl, name =>
            {
                int i = st.Parameters.FindIndex(p => p.Equals(name, StringComparison.OrdinalIgnoreCase));
                if (i < 0) { st.Parameters.Add(name); i = st.Parameters.Count - 1; }
                return "$" + (i + 1);
            }, prms);
            result.Add(st);
        }
        return result;
    }

    // Splits a batch at ';' and where a new statement begins without one.
    static List<List<Tok>> Split(List<Tok> toks)
    {
        var all = new List<List<Tok>>();
        var cur = new List<Tok>();
        Tok first = null, prev = null;
        int depth = 0;
        foreach (var t in toks)
        {
            if (t.Kind == K.Op && t.Text == "(") depth++;
            if (t.Kind == K.Op && t.Text == ")") depth--;
            bool boundary = depth == 0 && first != null && t.Kind == K.Ident && Starts.Contains(t.Text)
                && !(prev.Is("ON") || prev.Is("FOR") || prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT"))
                && !(first.Is("CREATE") || first.Is("ALTER"))
                && !(t.Is("SELECT") && (first.Is("INSERT") || first.Is("DECLARE")))
                && !(t.Is("SET") && first.Is("UPDATE"));
            if (boundary || (depth == 0 && t.Kind == K.Op && t.Text == ";"))
            {
                if (first != null) all.Add(cur);
                cur = new List<Tok>(); first = null; prev = null;
                if (!boundary) continue;
            }
            cur.Add(t);
            if (t.Sig) { first ??= t; prev = t; }
        }
        if (first != null) all.Add(cur);
        return all;
    }

    static readonly HashSet<string> NotAlias = new(StringComparer.OrdinalIgnoreCase)
        { "ON", "JOIN", "LEFT", "RIGHT", "INNER", "OUTER", "CROSS", "FULL", "WHERE", "WITH", "GROUP", "ORDER" };

    // UPDATE T SET ... FROM ... T [AS] A ...: in T-SQL the target is the FROM clause's reference to T (or
    // to the alias A named as the target); PostgreSQL would join a second copy. The target gets its own
    // alias and is tied to that reference by row identity. Qualified SET columns lose their qualifier.
    static List<Tok> UpdateFrom(List<Tok> toks)
    {
        var top = new List<int>();
        int depth = 0;
        for (int i = 0; i < toks.Count; i++)
        {
            if (!toks[i].Sig) continue;
            if (toks[i].Text == ")") depth--;
            if (depth == 0) top.Add(i);
            if (toks[i].Text == "(") depth++;
        }
        int set = top.FindIndex(i => toks[i].Is("SET"));
        if (set < 0) return toks;
        var result = new List<Tok>(toks);
        for (int k = set; k + 3 < top.Count && !toks[top[k]].Is("FROM") && !toks[top[k]].Is("WHERE"); k++)
            if ((k == set || toks[top[k]].Text == ",") && toks[top[k + 2]].Text == "." && toks[top[k + 4 < top.Count ? k + 4 : k]].Text == "=")
                result[top[k + 1]] = result[top[k + 2]] = new Tok(K.Space, "");
        int from = top.FindIndex(set, i => toks[i].Is("FROM"));
        if (from < 0) return result;
        int where = top.FindIndex(from, i => toks[i].Is("WHERE"));
        string target = Unquote(toks[top[set - 1]].Text);
        string table = null, alias = null;
        for (int k = from; k + 1 < (where < 0 ? top.Count : where) && table == null; k++)
        {
            var t = toks[top[k]];
            if (!(t.Is("FROM") || t.Is("JOIN") || t.Text == ",")) continue;
            int n = k + 1;
            while (n + 2 < top.Count && toks[top[n + 1]].Text == ".") n += 2;
            if (toks[top[n]].Kind is not (K.Ident or K.Quoted)) continue;
            string name = Unquote(toks[top[n]].Text), a = null;
            int m = n + 1;
            if (m < top.Count && toks[top[m]].Is("AS")) m++;
            if (m < top.Count && toks[top[m]].Kind is K.Ident or K.Quoted && !NotAlias.Contains(toks[top[m]].Text)) a = Unquote(toks[top[m]].Text);
            if (name.Equals(target, StringComparison.OrdinalIgnoreCase) || (a ?? "").Equals(target, StringComparison.OrdinalIgnoreCase))
            {
                table = name; alias = a ?? name;
            }
        }
        if (table == null) return result;
        var head = new List<Tok>(result.Take(top[0] + 1)) { new(K.Space, " "), new(K.Ident, Ident(table)), new(K.Space, " AS standin_t ") };
        string tie = "standin_t.ctid = " + Ident(alias) + ".ctid";
        if (where < 0)
            return head.Concat(result.Skip(top[set])).Append(new Tok(K.Space, " WHERE " + tie)).ToList();
        return head.Concat(result.Skip(top[set]).Take(top[where] - top[set] + 1))
            .Append(new Tok(K.Space, " " + tie + " AND (")).Concat(result.Skip(top[where] + 1)).Append(new Tok(K.Space, ")")).ToList();
    }

    // The statement's top-level significant tokens (outside parentheses), as indices.
    static List<int> TopLevel(List<Tok> toks)
    {
        var top = new List<int>();
        int depth = 0;
        for (int i = 0; i < toks.Count; i++)
        {
            if (!toks[i].Sig) continue;
            if (toks[i].Text == ")") depth--;
            if (depth == 0) top.Add(i);
            if (toks[i].Text == "(") depth++;
        }
        return top;
    }

    // DELETE A FROM T A ... WHERE ...: in T-SQL the rows deleted are those of the FROM clause's reference A (an alias or the
    // table's name). PostgreSQL gets DELETE FROM T AS standin_t USING <the FROM clause> tied to A by row identity.
    static List<Tok> DeleteFrom(List<Tok> toks)
    {
        var top = TopLevel(toks);
        if (top.Count < 4 || toks[top[1]].Is("FROM") || !toks[top[2]].Is("FROM")) return toks;
        string target = Unquote(toks[top[1]].Text), table = target;
        int where = top.FindIndex(i => toks[i].Is("WHERE"));
        int end = where < 0 ? top.Count : where;
        for (int k = 3; k + 1 < end; k++)
        {
            int m = toks[top[k + 1]].Is("AS") ? k + 2 : k + 1;
            if (m < end && toks[top[k]].Kind is K.Ident or K.Quoted && Unquote(toks[top[m]].Text).Equals(target, StringComparison.OrdinalIgnoreCase)) { table = Unquote(toks[top[k]].Text); break; }
        }
        var result = new List<Tok> { new(K.Ident, "DELETE"), new(K.Space, " FROM " + Ident(table) + " AS standin_t USING ") };
        result.AddRange(toks.Skip(top[2] + 1).Take((where < 0 ? toks.Count : top[where]) - top[2] - 1));
        result.Add(new Tok(K.Space, " WHERE standin_t.ctid = " + Ident(target) + ".ctid"));
        if (where >= 0) result.AddRange(new[] { new Tok(K.Space, " AND (") }.Concat(toks.Skip(top[where] + 1)).Append(new Tok(K.Space, ")")));
        return result;
    }

    // SELECT IDENTITY(int, 1, 1) AS n, ... INTO #t FROM ... ORDER BY o: the numbering follows the ORDER BY, made
    // row_number() OVER (ORDER BY o); the temporary table is created TEMP.
    static List<Tok> SelectInto(List<Tok> toks)
    {
        var top = TopLevel(toks);
        int into = top.FindIndex(i => toks[i].Is("INTO"));
        if (into < 0) return toks;
        var result = new List<Tok>(toks);
        if (toks[top[into + 1]].Text[0] == '#') result.Insert(top[into] + 1, new Tok(K.Space, " TEMP"));
        int id = top.FindIndex(i => toks[i].Is("IDENTITY"));
        int order = top.FindIndex(i => toks[i].Is("ORDER"));
        if (id < 0) return result;
        var over = new List<Tok> { new(K.Space, "row_number() OVER (") };
        if (order >= 0) over.AddRange(toks.Skip(top[order]).Where(t => t.Text != ";"));
        over.Add(new Tok(K.Space, ")"));
        result.RemoveRange(top[id], top[id + 2] - top[id] + 1);
        result.InsertRange(top[id], over);
        return result;
    }

    // STRING_AGG(x, sep) WITHIN GROUP (ORDER BY o): PostgreSQL takes the order inside the call, string_agg(x, sep ORDER BY o).
    static List<Tok> WithinGroup(List<Tok> toks)
    {
        var result = new List<Tok>(toks);
        for (int i = result.FindIndex(t => t.Is("WITHIN")); i > 0; i = result.FindIndex(i + 1, t => t.Is("WITHIN")))
        {
            int open = Next(result, Next(result, i)), close = open, depth = 0, call = i - 1;
            if (!result[Next(result, i)].Is("GROUP") || result[open].Text != "(") continue;
            for (; close < result.Count; close++)
                if (result[close].Text == "(") depth++;
                else if (result[close].Text == ")" && --depth == 0) break;
            while (!result[call].Sig) call--;
            var order = result.GetRange(open + 1, close - open - 1);
            result.RemoveRange(call + 1, close - call);
            result.InsertRange(call, order.Prepend(new Tok(K.Space, " ")));
            i = call;
        }
        return result;
    }

    static string Unquote(string s) => s.Length > 1 && (s[0] == '[' || s[0] == '"') ? s[1..^1] : s;

    static string Ident(string name) =>
        Regex.IsMatch(name, @"^[A-Za-z_][A-Za-z0-9_$]*$") ? name : "\"" + name.Replace("\"", "\"\"") + "\"";

    static string Rewrite(List<Tok> toks, bool ddl, Func<string, string> param, HashSet<string> prms)
    {
        var sb = new StringBuilder();
        var limits = new Stack<(int Depth, string Limit)>();
        int depth = 0;
        Tok prev = null;
        for (int i = 0; i < toks.Count; i++)
        {
            var t = toks[i];
            string text = t.Text;
            switch (t.Kind)
            {
                case K.Str:
                    if (text[0] == 'N' || text[0] == 'n') text = text[1..];
                    break;
                case K.Quoted:
                    text = Ident(Unquote(text));
                    break;
                case K.Param:
                    if (prms.Contains(text)) text = param(text);
                    break;
                // A name starting with # is made TEMP, and this includes ##name, though SQL
                // Server's ##name is a global temporary table that other sessions see. Here only
                // the PostgreSQL connection that made it sees it. ISNULL becomes COALESCE, whose
                // result takes the common type of its arguments, where SQL Server's ISNULL takes
                // the first argument's type.
                case K.Ident:
                    // #name is a temporary table: PostgreSQL quotes the name and creates it TEMP.
                    if (text[0] == '#') text = Ident(text);
                    else if (t.Is("TABLE") && prev != null && prev.Is("CREATE") && Next(toks, i) > 0 && toks[Next(toks, i)].Text[0] == '#') text = "TEMP TABLE";
                    else if (t.Is("ISNULL")) text = "COALESCE";
                    else if ((ddl || (prev != null && prev.Is("AS"))) && Types.TryGetValue(text, out var pgType))
                    {
                        text = pgType;
                        int j = Next(toks, i);
                        if (j > 0 && toks[j].Text == "(" && Next(toks, j) > 0 && toks[Next(toks, j)].Is("max"))
                        {
                            text = Regex.IsMatch(pgType, "char") ? "text" : pgType;
                            i = Next(toks, Next(toks, j));
                        }
                    }
                    else if (t.Is("TOP") && prev != null && (prev.Is("SELECT") || prev.Is("DISTINCT")))
                    {
                        // SQL Server's TOP n PERCENT and WITH TIES take no part in the LIMIT: only
                        // n does, and the words after it are left in the statement.
                        int j = Next(toks, i);
                        var limit = new StringBuilder();
                        if (toks[j].Text == "(")
                        {
                            int d = 0;
                            for (; j < toks.Count; j++)
                            {
                                if (toks[j].Text == "(") d++;
                                if (toks[j].Text == ")" && --d == 0) break;
                                if (d > 1 || toks[j].Text != "(") limit.Append(toks[j].Kind == K.Param && prms.Contains(toks[j].Text) ? param(toks[j].Text) : toks[j].Text);
                            }
                        }
                        else limit.Append(toks[j].Kind == K.Param && prms.Contains(toks[j].Text) ? param(toks[j].Text) : toks[j].Text);
                        limits.Push((depth, " LIMIT " + limit));
                        i = j;
                        continue;
                    }
                    break;
                case K.Op:
                    if (text == "(") depth++;
                    if (text == ")")
                    {
                        while (limits.Count > 0 && limits.Peek().Depth >= depth) sb.Append(limits.Pop().Limit);
                        depth--;
                    }
                    break;
            }
            sb.Append(text);
            if (t.Sig) prev = t;
        }
        while (limits.Count > 0) sb.Append(limits.Pop().Limit);
        return sb.ToString();
    }

    static int Next(List<Tok> toks, int i)
    {
        for (i++; i < toks.Count; i++) if (toks[i].Sig) return i;
        return -1;
    }

    // CREATE FUNCTION name(@p type, ...) RETURNS type AS [BEGIN] RETURN expr [END]: a scalar function
    // whose body is one expression, made a PostgreSQL SQL function.
    static string Function(List<Tok> toks)
    {
        var sig = toks.Where(t => t.Sig).ToList();
        int i = 2;
        var name = new StringBuilder();
        while (sig[i].Text != "(") name.Append(sig[i++].Kind == K.Quoted ? Unquote(sig[i - 1].Text) : sig[i - 1].Text);
        var head = new List<Tok>();
        int depth = 0;
        for (; ; i++)
        {
            if (sig[i].Text == "(") depth++;
            if (sig[i].Text == ")" && --depth == 0) break;
            if (depth > 1 || sig[i].Text != "(") head.Add(sig[i]);
        }
        var names = head.Where(t => t.Kind == K.Param).Select(t => t.Text).ToList();
        string Param(string p) => "p_" + p.TrimStart('@');
        string args = Rewrite(head.SelectMany(t => new[] { t, new Tok(K.Space, " ") }).ToList(), true, Param, new HashSet<string>(names, StringComparer.OrdinalIgnoreCase));
        int ret = sig.FindIndex(i, t => t.Is("RETURNS"));
        int asAt = sig.FindIndex(ret, t => t.Is("AS"));
        string returns = Rewrite(sig.Skip(ret + 1).Take(asAt - ret - 1).ToList(), true, Param, new());
        int retAt = toks.FindIndex(t => t.Is("RETURN"));
        var body = toks.Skip(retAt + 1).ToList();
        int end = body.FindLastIndex(t => t.Sig);
        if (end >= 0 && body[end].Is("END")) body = body.Take(end).ToList();
        string expr = Rewrite(body, false, Param, new HashSet<string>(names, StringComparer.OrdinalIgnoreCase));
        if (!returns.Trim().Equals("TABLE", StringComparison.OrdinalIgnoreCase))
            return $"CREATE OR REPLACE FUNCTION {name}({args}) RETURNS {returns} LANGUAGE sql AS $standin$ SELECT {expr} $standin$";
        // RETURNS TABLE AS RETURN (SELECT ...): an inline table function. Its columns and their types are those of the SELECT,
        // read from a temporary view of it with each parameter a typed NULL.
        string query = expr.Trim();
        if (query.StartsWith("(") && query.EndsWith(")")) query = query[1..^1];
        string shape = query;
        var parts = args.Split(',');
        foreach (var part in parts)
        {
            var w = part.Trim().Split(' ', 2);
            shape = Regex.Replace(shape, @"\b" + Regex.Escape(w[0]) + @"\b", "NULL::" + w[1].Trim());
        }
        return "DO $standin$ DECLARE cols text; BEGIN CREATE TEMP VIEW standin_shape AS " + shape + ";"
            + " SELECT string_agg(quote_ident(attname) || ' ' || format_type(atttypid, atttypmod), ', ' ORDER BY attnum) INTO cols"
            + " FROM pg_attribute WHERE attrelid = 'standin_shape'::regclass AND attnum > 0; DROP VIEW standin_shape;"
            + $" EXECUTE format('CREATE OR REPLACE FUNCTION {name}({args}) RETURNS TABLE(%s) LANGUAGE sql AS %L', cols, {Quote(query)}); END $standin$";
    }

    static string Quote(string s) => "'" + s.Replace("'", "''") + "'";
}
