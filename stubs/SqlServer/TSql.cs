// Stand-in for SQL Server: the T-SQL side. Splits what the jobs send into statements and rewrites
// each as SQLite SQL (only the T-SQL that the jobs use; anything else is answered with an error).
using System.Globalization;
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Rewrites T-SQL text as SQLite SQL instead of running it as SQL Server would. The text is lexed
/// into nodes, nested by parentheses, split into statements, and then each statement's nodes are
/// rewritten for SQLite. T-SQL that the rewriting does not handle raises a SqlError instead of
/// being run.
/// </summary>
enum K { Word, QId, Str, Num, Hex, Var, Op, Group, Raw }

sealed class Node
{
    public K Kind; public string Text; public List<Node> Kids;
    public Node(K kind, string text, List<Node> kids = null) { Kind = kind; Text = text; Kids = kids; }
    public bool Is(string w) => Kind == K.Word && string.Equals(Text, w, StringComparison.OrdinalIgnoreCase);
    public bool IsOp(string o) => Kind == K.Op && Text == o;
    public bool IsName => Kind == K.Word || Kind == K.QId;
    public string Up => Kind == K.Word ? Text.ToUpperInvariant() : "";
}

sealed class SqlError : Exception
{
    public int Number;
    public SqlError(string msg, int number = 50000) : base(msg) { Number = number; }
    public static SqlError Syntax(string near) => new($"Incorrect syntax near '{near}'.", 102);
    public static SqlError Unsupported(string what) => new($"The SQL Server stand-in does not support {what}.", 40000);
}

sealed class Stmt { public string Kind; public List<Node> Nodes; public Stmt Then, Else; public List<Stmt> Body; }

static partial class TSql
{
    static readonly Node Nil = new(K.Op, "");
    static Node At(List<Node> l, int i) => i >= 0 && i < l.Count ? l[i] : Nil;
    public static Node Raw(string s) => new(K.Raw, s);

    // ---- tokens and parenthesised groups ----
    public static List<Node> Parse(string s) => Tree(Lex(s));

    static List<Node> Lex(string s)
    {
        var r = new List<Node>(); int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < n && s[i + 1] == '*')
            {
                int d = 0;
                do
                {
                    if (string.CompareOrdinal(s, i, "/*", 0, 2) == 0) { d++; i += 2; }
                    else if (string.CompareOrdinal(s, i, "*/", 0, 2) == 0) { d--; i += 2; }
                    else i++;
                } while (d > 0 && i < n);
                continue;
            }
            if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\''))
            {
                if (c != '\'') i++;
                r.Add(new Node(K.Str, Quoted(s, ref i, '\'', '\''))); continue;
            }
            if (c == '[') { r.Add(new Node(K.QId, Quoted(s, ref i, '[', ']'))); continue; }
            if (c == '"') { r.Add(new Node(K.QId, Quoted(s, ref i, '"', '"'))); continue; }
            int j = i;
            if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
            {
                j = i + 2; while (j < n && Uri.IsHexDigit(s[j])) j++;
                r.Add(new Node(K.Hex, s[(i + 2)..j])); i = j; continue;
            }
            if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                while (j < n && (char.IsDigit(s[j]) || s[j] == '.')) j++;
                if (j < n && (s[j] == 'e' || s[j] == 'E') && j + 1 < n && (char.IsDigit(s[j + 1]) || ((s[j + 1] == '-' || s[j + 1] == '+') && j + 2 < n && char.IsDigit(s[j + 2]))))
                { j += 2; while (j < n && char.IsDigit(s[j])) j++; }
                r.Add(new Node(K.Num, s[i..j])); i = j; continue;
            }
            if (c == '@' || char.IsLetter(c) || c == '_' || c == '#')
            {
                j = i + 1; while (j < n && (char.IsLetterOrDigit(s[j]) || "_@#$".IndexOf(s[j]) >= 0)) j++;
                r.Add(new Node(c == '@' ? K.Var : K.Word, s[i..j])); i = j; continue;
            }
            string two = i + 1 < n ? s.Substring(i, 2) : "";
            if (two is "<=" or ">=" or "<>" or "!=" or "!<" or "!>") { r.Add(new Node(K.Op, two)); i += 2; continue; }
            r.Add(new Node(K.Op, c.ToString())); i++;
        }
        return r;
    }

    static string Quoted(string s, ref int i, char open, char close)
    {
        var sb = new StringBuilder(); i++;
        while (true)
        {
            if (i >= s.Length) throw new SqlError($"Unclosed quotation mark after the character string '{sb}'.", 105);
            if (s[i] == close) { if (i + 1 < s.Length && s[i + 1] == close) { sb.Append(close); i += 2; continue; } i++; break; }
            sb.Append(s[i++]);
        }
        return sb.ToString();
    }

    static List<Node> Tree(List<Node> toks)
    {
        var stack = new Stack<List<Node>>(); var cur = new List<Node>();
        foreach (var t in toks)
        {
            if (t.IsOp("(")) { stack.Push(cur); cur = new List<Node>(); }
            else if (t.IsOp(")"))
            {
                if (stack.Count == 0) throw SqlError.Syntax(")");
                var g = new Node(K.Group, null, cur); cur = stack.Pop(); cur.Add(g);
            }
            else cur.Add(t);
        }
        if (stack.Count > 0) throw SqlError.Syntax("(");
        return cur;
    }

    public static string Render(IEnumerable<Node> l) => string.Join(" ", l.Select(Render));
    static string Render(Node n) => n.Kind switch
    {
        K.QId => Q(n.Text),
        K.Word => n.Text.IndexOfAny(new[] { '#', '$', '@' }) >= 0 ? Q(n.Text) : n.Text,
        K.Str => "'" + n.Text.Replace("'", "''") + "'",
        K.Hex => "X'" + (n.Text.Length % 2 == 1 ? "0" : "") + n.Text + "'",
        K.Group => "(" + Render(n.Kids) + ")",
        _ => n.Text,
    };
    public static string Q(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";

    public static List<List<Node>> Split(List<Node> l, string op = ",")
    {
        var r = new List<List<Node>> { new() };
        foreach (var n in l) { if (n.IsOp(op)) r.Add(new List<Node>()); else r[^1].Add(n); }
        return r;
    }

    // ---- statements: IF/ELSE, BEGIN..END blocks and simple statements ----
    static readonly HashSet<string> Starters = new(StringComparer.OrdinalIgnoreCase)
    { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "IF", "ELSE", "BEGIN", "END", "SET", "DECLARE",
      "EXEC", "EXECUTE", "PRINT", "RETURN", "TRUNCATE", "USE", "COMMIT", "ROLLBACK", "WHILE", "GO", "MERGE", "SAVE" };

    public static List<Stmt> Statements(List<Node> l)
    {
        int p = 0; var r = new List<Stmt>();
        while (true) { while (At(l, p).IsOp(";")) p++; if (p >= l.Count) return r; r.Add(One(l, ref p)); }
    }

    static Stmt One(List<Node> l, ref int p)
    {
        while (At(l, p).IsOp(";")) p++;
        if (p >= l.Count) throw SqlError.Syntax("end of batch");
        var t = l[p];
        if (t.Is("IF"))
        {
            int s = ++p;
            while (p < l.Count && !(l[p].Kind == K.Word && Starters.Contains(l[p].Text)) && !l[p].IsOp(";")) p++;
            var st = new Stmt { Kind = "IF", Nodes = l.GetRange(s, p - s), Then = One(l, ref p) };
            int save = p; while (At(l, p).IsOp(";")) p++;
            if (At(l, p).Is("ELSE")) { p++; st.Else = One(l, ref p); } else p = save;
            return st;
        }
        if (t.Is("BEGIN") && !At(l, p + 1).Is("TRAN") && !At(l, p + 1).Is("TRANSACTION"))
        {
            if (At(l, p + 1).Is("TRY") || At(l, p + 1).Is("DISTRIBUTED")) throw SqlError.Unsupported("BEGIN " + l[p + 1].Text);
            p++; var b = new Stmt { Kind = "BLOCK", Body = new List<Stmt>() };
            while (true)
            {
                while (At(l, p).IsOp(";")) p++;
                if (p >= l.Count) throw SqlError.Syntax("BEGIN");
                if (l[p].Is("END")) { p++; return b; }
                b.Body.Add(One(l, ref p));
            }
        }
        int start = p; string kind = t.Up; p++;
        int caseDepth = 0; bool sawSet = false, sawValues = false, sawBody = false;
        for (; p < l.Count; p++)
        {
            var n = l[p];
            if (n.IsOp(";")) break;
            if (n.Kind != K.Word) continue;
            string w = n.Up;
            if (w == "CASE") { caseDepth++; continue; }
            if (w == "END" && caseDepth > 0) { caseDepth--; continue; }
            if (w == "VALUES") sawValues = true;
            if (caseDepth > 0 || !Starters.Contains(w)) continue;
            if (w == "SET" && kind == "UPDATE" && !sawSet) { sawSet = true; continue; }
            if (w == "SELECT")
            {
                var prev = l[p - 1];
                if (prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT")) continue;
                if (kind == "INSERT" && !sawValues) continue;
                if (kind == "CREATE" && prev.Is("AS")) continue;
            }
            if (kind == "WITH" && !sawBody && w is "SELECT" or "INSERT" or "UPDATE" or "DELETE") { sawBody = true; kind = w == "UPDATE" ? "UPDATE" : kind; continue; }
            if (kind == "ALTER" && w is "DROP" or "ALTER") continue;
            break;
        }
        return new Stmt { Kind = "SIMPLE", Nodes = l.GetRange(start, p - start) };
    }

    // ---- expressions and DML ----
    public sealed class Ctx { public Func<string> Identity; public Func<string, string, string> Linked; }

    static readonly HashSet<string> Hints = new(StringComparer.OrdinalIgnoreCase)
    { "NOLOCK", "READUNCOMMITTED", "UPDLOCK", "ROWLOCK", "HOLDLOCK", "READPAST", "TABLOCK", "TABLOCKX", "PAGLOCK", "XLOCK", "NOWAIT" };
    /// <summary>
    /// Table hints such as NOLOCK or UPDLOCK are only recognised so that they can be dropped from
    /// the output. Unlike in SQL Server, they change no locking or isolation.
    /// </summary>
    static bool IsHint(Node g) => g.Kind == K.Group && g.Kids.Count > 0 && g.Kids.All(k => k.IsOp(",") || (k.Kind == K.Word && Hints.Contains(k.Text)));

    public static List<Node> Dml(List<Node> src, Ctx cx)
    {
        var a = new List<Node>(); string limit = null;
        for (int i = 0; i < src.Count; i++)
        {
            var n = src[i];
            if (FourPart(src, i, cx, out var linked, out int used)) { a.Add(linked); i += used; continue; }
            if ((n.Is("dbo") || (n.Kind == K.QId && n.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase))) && At(src, i + 1).IsOp(".")) { i++; continue; }
            if ((n.Is("sys") || n.Is("INFORMATION_SCHEMA")) && At(src, i + 1).IsOp(".") && At(src, i + 2).IsName)
            { a.Add(new Node(K.Word, (n.Text + "_" + src[i + 2].Text).ToLowerInvariant())); i += 2; continue; }
            if (n.Kind == K.Word && At(src, i + 1).Kind == K.Group && !At(src, i - 1).IsOp("."))
            {
                var f = Func(n.Up, src[i + 1].Kids, cx);
                if (f != null) { a.Add(f); i++; continue; }
            }
            // UNION ALL (SELECT ...) and INSERT INTO t (columns) (SELECT ...): SQLite takes the SELECT without parentheses.
            if (n.Kind == K.Group && (At(src, i - 1).Is("ALL") || At(src, i - 1).Is("UNION") || (At(src, i - 1).Kind == K.Group && At(src, 0).Is("INSERT"))) && n.Kids.Count > 0 && n.Kids[0].Is("SELECT")) { a.AddRange(Dml(n.Kids, cx)); continue; }
            // (SELECT e FROM ... FOR XML PATH('')): the values of e joined into one text.
            if (n.Kind == K.Group && n.Kids.Count > 5 && n.Kids[0].Is("SELECT") && n.Kids[^4].Is("FOR") && n.Kids[^3].Is("XML") && n.Kids[^2].Is("PATH"))
            {
                var k = n.Kids.GetRange(0, n.Kids.Count - 4);
                k.InsertRange(k.FindIndex(x => x.Is("FROM")), new[] { new Node(K.Word, "AS"), new Node(K.Word, "tsql_xml") });
                a.Add(new Node(K.Group, null, new List<Node> { Raw("SELECT group_concat(tsql_xml, '') FROM"), new Node(K.Group, null, Dml(k, cx)) }));
                continue;
            }
            if (n.Kind == K.Group)
            {
                if (IsHint(n) && a.Count > 0 && a[^1].IsName) continue;
                n = new Node(K.Group, null, Dml(n.Kids, cx));
            }
            if (n.Is("WITH") && IsHint(At(src, i + 1))) { i++; continue; }
            // @@IDENTITY gives the same value as SCOPE_IDENTITY, since both come from cx.Identity.
            // In SQL Server, @@IDENTITY can also return an identity made by a trigger in another
            // scope.
            if (n.Kind == K.Var && n.Text.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase)) { a.Add(Raw(cx.Identity())); continue; }
            // DELETE table WHERE ...: FROM is optional in T-SQL.
            if (n.Is("DELETE") && a.Count == 0 && At(src, i + 1).IsName && !At(src, i + 1).Is("FROM")) { a.Add(n); a.Add(new Node(K.Word, "FROM")); continue; }
            // INSERT table ...: INTO is optional in T-SQL too.
            if (n.Is("INSERT") && a.Count == 0 && At(src, i + 1).IsName && !At(src, i + 1).Is("INTO")) { a.Add(n); a.Add(new Node(K.Word, "INTO")); continue; }
            if (n.Is("TOP") && a.Count > 0 && (a[^1].Is("SELECT") || a[^1].Is("DISTINCT")))
            {
                var c = At(src, ++i);
                limit = c.Kind == K.Group ? Render(Dml(c.Kids, cx)) : c.Kind is K.Num or K.Var ? c.Text : throw SqlError.Syntax("TOP");
                if (At(src, i + 1).Is("PERCENT")) throw SqlError.Unsupported("TOP ... PERCENT");
                continue;
            }
            // TOP ... PERCENT, and TOP in UPDATE, DELETE or INSERT, are accepted by SQL Server but
            // raise an unsupported error here.
            if (n.Is("TOP")) throw SqlError.Unsupported("TOP outside SELECT");
            // ORDER BY ... OFFSET n ROWS [FETCH NEXT m ROWS ONLY]: SQLite's LIMIT m OFFSET n.
            if (n.Is("OFFSET") && (At(src, i + 2).Is("ROWS") || At(src, i + 2).Is("ROW")))
            {
                Func<Node, string> count = c => c.Kind == K.Group ? Render(Dml(c.Kids, cx)) : c.Kind is K.Num or K.Var ? c.Text : throw SqlError.Syntax("OFFSET");
                string skip = count(At(src, i + 1)), take = "-1"; i += 2;
                if (At(src, i + 1).Is("FETCH") && (At(src, i + 4).Is("ROWS") || At(src, i + 4).Is("ROW")) && At(src, i + 5).Is("ONLY")) { take = count(At(src, i + 3)); i += 5; }
                a.Add(new Node(K.Word, "LIMIT")); a.Add(Raw(take)); a.Add(new Node(K.Word, "OFFSET")); a.Add(Raw(skip));
                continue;
            }
            a.Add(n);
        }
        if (limit != null) { a.Add(new Node(K.Word, "LIMIT")); a.Add(Raw(limit)); }
        // A select item t.col answers to its column name (ORDER BY col), as in SQL Server; SQLite needs the alias for that.
        for (int s = a.Count - 1; s >= 0; s--)
        {
            if (!a[s].Is("SELECT")) continue;
            int end = a.FindIndex(s + 1, x => x.Is("FROM") || x.Is("INTO") || x.Is("SELECT") || x.Is("UNION"));
            for (int j = (end < 0 ? a.Count : end) - 1; j >= s + 3; j--)
                if (a[j].IsName && a[j - 1].IsOp(".") && a[j - 2].IsName && (a[j - 3].IsOp(",") || a[j - 3].Is("SELECT") || a[j - 3].Is("DISTINCT"))
                    && (j + 1 == (end < 0 ? a.Count : end) || a[j + 1].IsOp(",")))
                    a.InsertRange(j + 1, new[] { new Node(K.Word, "AS"), a[j] });
        }
        return Plus(a);
    }

    static string Args(List<Node> kids, Ctx cx) => Render(Dml(kids, cx));

    static Node Func(string name, List<Node> kids, Ctx cx)
    {
        switch (name)
        {
            case "ISNULL": return Raw("ifnull(" + Args(kids, cx) + ")");
            case "LEN": case "LEFT": case "RIGHT": case "NEWID": return Raw("tsql_" + name.ToLowerInvariant() + "(" + Args(kids, cx) + ")");
            case "GETDATE": return Raw(Now);
            // SCHEMA_NAME ignores its argument and always gives 'dbo', while SQL Server returns
            // the name of the schema whose id is passed.
            case "SCHEMA_NAME": return Raw("'dbo'");
            case "DATEDIFF":
                {
                    var parts = Split(kids);
                    if (parts.Count != 3 || parts[0].Count != 1) throw SqlError.Syntax("DATEDIFF");
                    return Raw($"tsql_datediff('{parts[0][0].Up}', {Args(parts[1], cx)}, {Args(parts[2], cx)})");
                }
            case "DATENAME":
                {
                    var parts = Split(kids);
                    if (parts.Count != 2 || parts[0].Count != 1) throw SqlError.Syntax("DATENAME");
                    return Raw($"tsql_datename('{parts[0][0].Up}', {Args(parts[1], cx)})");
                }
            case "DATEADD":
                {
                    var parts = Split(kids);
                    if (parts.Count != 3 || parts[0].Count != 1) throw SqlError.Syntax("DATEADD");
                    return Raw($"tsql_dateadd('{parts[0][0].Up}', {Args(parts[1], cx)}, {Args(parts[2], cx)})");
                }
            case "YEAR": case "MONTH": case "DAY":
                return Raw($"CAST(strftime('{(name == "YEAR" ? "%Y" : name == "MONTH" ? "%m" : "%d")}', tsql_datetime({Args(kids, cx)}, -1)) AS INTEGER)");
            case "STUFF":
                {
                    var p = Split(kids);
                    if (p.Count != 4) throw SqlError.Syntax("STUFF");
                    string t = Args(p[0], cx), at = Args(p[1], cx);
                    return Raw($"(substr({t}, 1, ({at}) - 1) || {Args(p[3], cx)} || substr({t}, ({at}) + ({Args(p[2], cx)})))");
                }
            case "SCOPE_IDENTITY": return Raw(cx.Identity());
            // OBJECT_ID here gives the table's own name rather than SQL Server's integer id, and
            // it looks only at tables and views of the main database. OBJECT_NAME therefore just
            // returns its argument unchanged.
            case "OBJECT_NAME": return Raw("(" + Args(kids, cx) + ")"); // object_id is the table's name
            case "OBJECT_ID":
                return Raw("(SELECT name FROM main.sqlite_master WHERE type IN ('table','view') AND name = tsql_objname("
                    + Render(Dml(Split(kids)[0], cx)) + ") COLLATE NOCASE)");
            case "CONVERT":
                {
                    var parts = Split(kids);
                    if (parts.Count < 2) throw SqlError.Syntax("CONVERT");
                    return Conv(parts[0], Args(parts[1], cx), parts.Count > 2 ? Args(parts[2], cx) : "-1");
                }
            case "CAST":
                {
                    int k = kids.FindLastIndex(x => x.Is("AS"));
                    if (k < 1) throw SqlError.Syntax("CAST");
                    return Conv(kids.GetRange(k + 1, kids.Count - k - 1), Args(kids.GetRange(0, k), cx), "-1");
                }
        }
        return null;
    }

    public const string Now = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')";

    static Node Conv(List<Node> type, string e, string style)
    {
        if (type.Count == 0) throw SqlError.Syntax("CONVERT");
        var args = type.Count > 1 && type[1].Kind == K.Group ? Split(type[1].Kids).Select(x => x.Count > 0 ? x[0].Text : "").ToList() : new List<string>();
        switch (type[0].Up)
        {
            case "INT": case "INTEGER": case "BIGINT": case "SMALLINT": case "TINYINT": case "BIT":
                return Raw($"CAST({e} AS INTEGER)");
            case "DECIMAL": case "NUMERIC": case "MONEY": case "SMALLMONEY":
                // DECIMAL, NUMERIC and MONEY conversions round a floating-point REAL rather than
                // using SQL Server's exact decimal arithmetic. For example, CAST(x AS
                // DECIMAL(10,2)) becomes round(CAST(x AS REAL), 2), and MONEY always keeps 4
                // places.
                string s = type[0].Up.EndsWith("MONEY") ? "4" : args.Count > 1 ? args[1] : "0";
                return Raw($"round(CAST({e} AS REAL), {s})");
            case "FLOAT": case "REAL": return Raw($"CAST({e} AS REAL)");
            case "VARCHAR": case "NVARCHAR": case "CHAR": case "NCHAR":
                string len = args.Count == 0 ? "30" : args[0].Equals("MAX", StringComparison.OrdinalIgnoreCase) ? "-1" : args[0];
                return Raw($"tsql_str({e}, {len}, {style})");
            case "DATETIME": case "SMALLDATETIME": case "DATETIME2": return Raw($"tsql_datetime({e}, {style})");
            case "DATE": return Raw($"(substr(tsql_datetime({e}, {style}), 1, 10) || ' 00:00:00.000')");
            // Converting to UNIQUEIDENTIFIER only upper-cases the text. Nothing checks that it is
            // a valid GUID, where SQL Server raises a conversion error.
            case "UNIQUEIDENTIFIER": return Raw($"upper({e})");
        }
        throw SqlError.Unsupported("CONVERT/CAST to " + type[0].Text);
    }

    // a + b: at run time either string concatenation or addition (tsql_plus), as SQL Server decides by operand types.
    static readonly HashSet<string> Reserved = new(StringComparer.OrdinalIgnoreCase)
    { "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "AS", "ON", "SET", "VALUES", "THEN", "ELSE", "WHEN", "CASE", "END", "IN", "IS",
      "LIKE", "BETWEEN", "BY", "ORDER", "GROUP", "HAVING", "JOIN", "INNER", "OUTER", "CROSS", "LEFT", "RIGHT", "FULL", "UNION", "ALL",
      "DISTINCT", "TOP", "INTO", "UPDATE", "INSERT", "DELETE", "WITH", "DESC", "ASC", "EXISTS", "COLLATE", "ESCAPE", "RETURN", "IF", "LIMIT" };
    static bool Primary(Node n) => n.Kind is K.Num or K.Str or K.Var or K.QId or K.Group or K.Raw or K.Hex || (n.Kind == K.Word && !Reserved.Contains(n.Text));
    static bool TermOp(Node n) => n.IsOp(".") || n.IsOp("*") || n.IsOp("/") || n.IsOp("%");

    static bool IsEnd(Node n) => Primary(n) || n.Is("END");
    static List<Node> Plus(List<Node> a)
    {
        for (int i = 1; i < a.Count - 1; i++)
        {
            if (!a[i].IsOp("+") || !IsEnd(a[i - 1])) continue;
            int l = i - 1, r = RightTerm(a, i + 1);
            if (r < 0) continue;
            while (true)
            {   // a[l] ends a primary: find where it starts, then go on over operators of the same or higher precedence
                if (a[l].Is("END")) l = MatchCase(a, l);
                else if (a[l].Kind == K.Group && l > 0 && a[l - 1].Kind == K.Word && Primary(a[l - 1])) l--;
                if (l > 0 && a[l - 1].IsOp("-") && (l < 2 || !IsEnd(a[l - 2]))) { l--; break; }
                if (l > 1 && (TermOp(a[l - 1]) || a[l - 1].IsOp("-")) && IsEnd(a[l - 2])) { l -= 2; continue; }
                break;
            }
            var node = Raw("tsql_plus(" + Render(a.GetRange(l, i - l)) + ", " + Render(a.GetRange(i + 1, r - i)) + ")");
            a.RemoveRange(l, r - l + 1); a.Insert(l, node); i = l;
        }
        return a;
    }
    /// Index of the last node of the term that starts at r (products, qualified names, calls, CASE), or -1.
    static int RightTerm(List<Node> a, int r)
    {
        while (true)
        {
            if (At(a, r).IsOp("-") || At(a, r).IsOp("+")) r++;
            if (r >= a.Count) return -1;
            if (a[r].Is("CASE")) r = MatchEnd(a, r);
            else if (!Primary(a[r])) return -1;
            else if (a[r].Kind == K.Word && At(a, r + 1).Kind == K.Group) r++;
            if (!TermOp(At(a, r + 1))) return r;
            r += 2;
        }
    }
    static int MatchCase(List<Node> a, int end)
    {
        for (int d = 0, j = end; j >= 0; j--) { if (a[j].Is("END")) d++; else if (a[j].Is("CASE") && --d == 0) return j; }
        throw SqlError.Syntax("END");
    }
    static int MatchEnd(List<Node> a, int c)
    {
        for (int d = 0, j = c; j < a.Count; j++) { if (a[j].Is("CASE")) d++; else if (a[j].Is("END") && --d == 0) return j; }
        throw SqlError.Syntax("CASE");
    }

    // ---- DDL ----
    public sealed class ColDef { public string Name, Decl, Default; public bool Text, Identity, NotNull, Pk, Unique; public long Seed = 1; }

    // The declared type kept in SQLite tells later which TDS type a result column has (see Engine.FromDecl).
    public static (string decl, bool text) MapType(string t, List<Node> args)
    {
        var a = args == null ? new List<string>() : Split(args).Select(x => x.Count > 0 ? x[0].Text : "").ToList();
        string n0 = a.Count > 0 ? a[0] : null;
        switch (t.ToUpperInvariant())
        {
            case "INT": case "INTEGER": return ("INT", false);
            case "BIGINT": case "SMALLINT": case "TINYINT": case "BIT": case "UNIQUEIDENTIFIER": return (t.ToUpperInvariant(), false);
            // TEXT in the declared type keeps '20241201' as text (not the number 20241201), and ColSql's
            // COLLATE TSQLDATE compares the dates the texts stand for, in whatever form they were written.
            case "DATE": return ("DATE TEXT", false);
            // FLOAT in the declared type gives the column REAL affinity: 200 stays 200.0, so 200/100 is 2.0 and 5/100 is 0.05, not 0.
            case "MONEY": case "SMALLMONEY": return (t.ToUpperInvariant() + " FLOAT", false);
            // DECIMAL and NUMERIC columns get REAL affinity from FLOAT in the declared type, so
            // stored values are binary floating point, not the exact decimals SQL Server keeps.
            case "DECIMAL": case "NUMERIC": case "DEC": return ($"DECIMAL FLOAT({n0 ?? "18"},{(a.Count > 1 ? a[1] : "0")})", false);
            case "FLOAT": case "REAL": return ("FLOAT", false);
            case "DATETIME": case "SMALLDATETIME": case "DATETIME2": case "DATETIMEOFFSET": return ("DATETIME TEXT", false);
            case "TIME": return ("NVARCHAR(16)", true);
            case "CHAR": case "NCHAR": case "VARCHAR": case "NVARCHAR":
                // CHAR and NCHAR become NVARCHAR just like VARCHAR, so values are not space-padded
                // to the declared length as SQL Server pads them.
                return n0 != null && n0.Equals("MAX", StringComparison.OrdinalIgnoreCase) ? ("NTEXT", true) : ($"NVARCHAR({n0 ?? "1"})", true);
            case "SYSNAME": return ("NVARCHAR(128)", true);
            case "TEXT": case "NTEXT": case "XML": return ("NTEXT", true);
            // TIMESTAMP and ROWVERSION become plain VARBINARY columns. Unlike in SQL Server, no
            // value is generated on insert or changed on update.
            case "BINARY": case "VARBINARY": case "IMAGE": case "TIMESTAMP": case "ROWVERSION": return ("VARBINARY", false);
        }
        throw new SqlError($"Cannot find data type {t}.", 2715);
    }

    public static ColDef Column(List<Node> item, Ctx cx)
    {
        if (item.Count < 2 || !item[0].IsName || !item[1].IsName) throw SqlError.Syntax(item.Count > 0 ? item[0].Text : ",");
        var c = new ColDef { Name = item[0].Text }; int j = 2;
        List<Node> targs = At(item, 2).Kind == K.Group ? item[j++].Kids : null;
        (c.Decl, c.Text) = MapType(item[1].Text, targs);
        while (j < item.Count)
        {
            var n = item[j++]; string w = n.Up;
            switch (w)
            {
                case "IDENTITY":
                    c.Identity = true;
                    // Only the seed of IDENTITY(seed, increment) is read. The increment is
                    // ignored, so every generated number is one more than the previous.
                    if (At(item, j).Kind == K.Group) { var g = Split(item[j++].Kids); c.Seed = long.Parse(Render(g[0]).Replace(" ", ""), CultureInfo.InvariantCulture); }
                    break;
                case "NOT":
                    if (At(item, j).Is("NULL")) { c.NotNull = true; j++; }
                    else if (At(item, j).Is("FOR")) j += 2; // NOT FOR REPLICATION
                    else throw SqlError.Syntax("NOT");
                    break;
                case "PRIMARY": c.Pk = true; j++; break;
                case "UNIQUE": c.Unique = true; break;
                case "NULL": case "CLUSTERED": case "NONCLUSTERED": case "ROWGUIDCOL": case "SPARSE": case "ASC": case "DESC": case "FILESTREAM": break;
                case "CONSTRAINT": case "COLLATE": j++; break;
                // A column's CHECK condition is skipped along with its parenthesised group and is
                // never enforced, unlike in SQL Server.
                case "CHECK": case "WITH": j++; break;
                case "DEFAULT":
                    {
                        int s = j;
                        if (At(item, j).IsOp("-") || At(item, j).IsOp("+")) j++;
                        j++;
                        if (At(item, j - 1).Kind == K.Word && At(item, j).Kind == K.Group) j++;
                        c.Default = "(" + Render(Dml(item.GetRange(s, j - s), cx)) + ")";
                        break;
                    }
                // REFERENCES is parsed past, including its ON DELETE/UPDATE actions, but no
                // foreign key is created. Rows pointing at missing parents are therefore accepted,
                // where SQL Server refuses them.
                case "REFERENCES":
                    ObjName(item, ref j);
                    if (At(item, j).Kind == K.Group) j++;
                    while (At(item, j).Is("ON"))
                    {
                        j += 2;
                        if (At(item, j).Is("CASCADE")) j++; else if (At(item, j).Is("SET") || At(item, j).Is("NO")) j += 2;
                    }
                    break;
                default: throw SqlError.Syntax(n.Text);
            }
        }
        return c;
    }

    /// <summary>
    /// When alter is true and the column has no default, NOT NULL is left out. A column added by
    /// ALTER TABLE that way therefore accepts NULLs, where SQL Server enforces NOT NULL.
    /// </summary>
    public static string ColSql(ColDef c, bool alter) =>
        Q(c.Name) + " " + c.Decl + (c.NotNull && (!alter || c.Default != null) ? " NOT NULL" : "") + (c.Unique ? " UNIQUE" : "")
        + (c.Default != null ? " DEFAULT " + c.Default : "") + (c.Text ? " COLLATE TSQL" : c.Decl.EndsWith(" TEXT") ? " COLLATE TSQLDATE" : "");

    /// Name of the object after position i (skips dbo. and schema prefixes); i moves past it.
    public static string ObjName(List<Node> l, ref int i)
    {
        if (!At(l, i).IsName) throw SqlError.Syntax(At(l, i).Text ?? "");
        string name = l[i++].Text;
        while (At(l, i).IsOp(".") && At(l, i + 1).IsName) { name = l[i + 1].Text; i += 2; }
        return name;
    }

    /// CREATE TABLE: the SQLite statements to run, and the identity column if there is one.
    public static (List<string> sql, string table, string identity) CreateTable(List<Node> l, Ctx cx)
    {
        int i = 2; string table = ObjName(l, ref i);
        if (At(l, i).Kind != K.Group) throw SqlError.Syntax(table);
        var cols = new List<ColDef>(); var cons = new List<string>(); List<string> pk = null;
        foreach (var item in Split(l[i].Kids))
        {
            if (item.Count == 0) continue;
            int k = item[0].Is("CONSTRAINT") ? 2 : 0;
            var h = At(item, k);
            if (h.Is("PRIMARY") || h.Is("UNIQUE"))
            {
                var g = item.Skip(k).FirstOrDefault(x => x.Kind == K.Group) ?? throw SqlError.Syntax(h.Text);
                var names = Split(g.Kids).Select(x => x[0].Text).ToList();
                if (h.Is("PRIMARY")) pk = names;
                cons.Add((h.Is("PRIMARY") ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", names.Select(Q)) + ")");
                continue;
            }
            // Table-level FOREIGN KEY, CHECK and INDEX entries are dropped without any effect,
            // whereas SQL Server would create and enforce them.
            if (h.Is("FOREIGN") || h.Is("CHECK") || h.Is("INDEX")) continue;
            cols.Add(Column(item, cx));
        }
        var sql = new List<string>(); var defs = new List<string>(); string ident = null;
        var id = cols.FirstOrDefault(c => c.Identity);
        bool rowid = id != null && id.Decl == "INT" && (id.Pk || (pk != null && pk.Count == 1 && pk[0].Equals(id.Name, StringComparison.OrdinalIgnoreCase)));
        foreach (var c in cols)
        {
            if (c == id && rowid) defs.Add(Q(c.Name) + " INTEGER PRIMARY KEY AUTOINCREMENT");
            else { if (c == id) c.NotNull = false; defs.Add(ColSql(c, false) + (c.Pk ? " PRIMARY KEY" : "")); }
        }
        if (rowid && pk != null) cons.RemoveAt(cons.FindIndex(x => x.StartsWith("PRIMARY")));
        bool temp = table.StartsWith("#");
        sql.Add($"CREATE {(temp ? "TEMP " : "")}TABLE {Q(table)} ({string.Join(", ", defs.Concat(cons))})");
        sql.AddRange(cols.SelectMany(c => TypeTriggers(table, c)));
        // An identity column of a # temp table is not registered in _tsql_identity. Unless it is
        // an INT primary key, it also gets no numbering trigger, so it stays NULL where SQL Server
        // would number it.
        if (id != null && !temp)
        {
            ident = id.Name;
            sql.Add($"INSERT OR REPLACE INTO _tsql_identity (tbl, col, isrowid) VALUES ('{table.Replace("'", "''")}', '{id.Name.Replace("'", "''")}', {(rowid ? 1 : 0)})");
            if (rowid && id.Seed != 1) sql.Add($"INSERT INTO sqlite_sequence (name, seq) VALUES ('{table.Replace("'", "''")}', {id.Seed - 1})");
            // The trigger gives max()+1, so numbers freed by deleting the highest rows are handed
            // out again. For example, with rows 1 to 5, deleting 5 and inserting gives 5 again,
            // while SQL Server's identity would give 6.
            if (!rowid)
                sql.Add($"CREATE TRIGGER {Q("_tsql_ident_" + table)} AFTER INSERT ON {Q(table)} FOR EACH ROW WHEN NEW.{Q(id.Name)} IS NULL BEGIN "
                    + $"UPDATE {Q(table)} SET {Q(id.Name)} = (SELECT ifnull(max({Q(id.Name)}), {id.Seed - 1}) + 1 FROM {Q(table)}) WHERE rowid = NEW.rowid; END");
        }
        return (sql, table, ident);
    }

    public static List<string> AlterAdd(List<Node> l, Ctx cx)
    {
        int i = 2; string table = ObjName(l, ref i);
        if (!At(l, i).Is("ADD")) throw SqlError.Unsupported("ALTER TABLE ... " + At(l, i).Text);
        var r = new List<string>();
        foreach (var item in Split(l.GetRange(i + 1, l.Count - i - 1)))
        {
            var h = At(item, 0);
            if (h.Is("FOREIGN") || h.Is("CHECK")) continue;
            if (h.Is("CONSTRAINT") && At(item, 2).Is("DEFAULT") && item.FindIndex(x => x.Is("FOR")) > 3)
            {
                // A default given to a column there is (ADD CONSTRAINT name DEFAULT value FOR column): new rows that leave it NULL get it, by a trigger.
                int f = item.FindIndex(x => x.Is("FOR")); string col = At(item, f + 1).Text;
                r.Add($"CREATE TRIGGER {Q("_tsql_default_" + table + "_" + col)} AFTER INSERT ON {Q(table)} FOR EACH ROW WHEN NEW.{Q(col)} IS NULL BEGIN "
                    + $"UPDATE {Q(table)} SET {Q(col)} = ({Render(Dml(item.GetRange(3, f - 3), cx))}) WHERE rowid = NEW.rowid; END");
                continue;
            }
            // ADD CONSTRAINT name PRIMARY KEY [CLUSTERED] (columns): a unique index on them.
            if (h.Is("CONSTRAINT") && At(item, 2).Is("PRIMARY") && item.FindIndex(x => x.Kind == K.Group) is int g && g > 3)
            {
                // ADD CONSTRAINT ... PRIMARY KEY becomes only a unique index. The columns are not
                // made NOT NULL, so NULLs are still accepted, unlike with a SQL Server primary
                // key.
                r.Add($"CREATE UNIQUE INDEX {Q(At(item, 1).Text)} ON {Q(table)} ({Render(Dml(item[g].Kids, cx))})");
                continue;
            }
            if (h.Is("CONSTRAINT") || h.Is("PRIMARY") || h.Is("UNIQUE") || h.Is("DEFAULT")) throw SqlError.Unsupported("ALTER TABLE ... ADD " + h.Text + " (write it in the CREATE TABLE)");
            var c = Column(item, cx);
            if (c.Identity)
            {
                // An added identity numbers the rows there are, then new rows as CREATE TABLE does (trigger).
                c.NotNull = false;
                r.Add($"ALTER TABLE {Q(table)} ADD COLUMN {ColSql(c, true)}");
                r.Add($"UPDATE {Q(table)} SET {Q(c.Name)} = rowid + {c.Seed - 1}");
                r.Add($"INSERT OR REPLACE INTO _tsql_identity (tbl, col, isrowid) VALUES ('{table.Replace("'", "''")}', '{c.Name.Replace("'", "''")}', 0)");
                r.Add($"CREATE TRIGGER {Q("_tsql_ident_" + table)} AFTER INSERT ON {Q(table)} FOR EACH ROW WHEN NEW.{Q(c.Name)} IS NULL BEGIN "
                    + $"UPDATE {Q(table)} SET {Q(c.Name)} = (SELECT ifnull(max({Q(c.Name)}), {c.Seed - 1}) + 1 FROM {Q(table)}) WHERE rowid = NEW.rowid; END");
                continue;
            }
            // SQLite adds a column with a constant default only: a function's default (NEWID()) is given to new rows by a trigger.
            string fn = c.Default != null && System.Text.RegularExpressions.Regex.IsMatch(c.Default, @"\w\s*\(") ? c.Default : null;
            if (fn != null) c.Default = null;
            r.Add($"ALTER TABLE {Q(table)} ADD COLUMN {ColSql(c, true)}");
            r.AddRange(TypeTriggers(table, c));
            if (fn != null)
                r.Add($"CREATE TRIGGER {Q("_tsql_default_" + table + "_" + c.Name)} AFTER INSERT ON {Q(table)} FOR EACH ROW WHEN NEW.{Q(c.Name)} IS NULL BEGIN "
                    + $"UPDATE {Q(table)} SET {Q(c.Name)} = {fn} WHERE rowid = NEW.rowid; END");
            // A NOT NULL column so added gives its default to the rows there are, as SQL Server does.
            if (fn != null && c.NotNull) r.Add($"UPDATE {Q(table)} SET {Q(c.Name)} = {fn}");
        }
        return r;
    }

    /// ALTER TABLE t ALTER COLUMN c type: SQLite keeps a column's declared type, so the column is made again with the new
    /// one (last in the table) and takes the values it had.
    public static List<string> AlterColumn(List<Node> l, Ctx cx)
    {
        // Because the column is made again at the end of the table, SELECT * returns it in a
        // different place afterwards. SQL Server keeps a column's position when it is altered.
        int i = 2; string table = ObjName(l, ref i), t = Q(table);
        if (!At(l, i).Is("ALTER") || !At(l, i + 1).Is("COLUMN")) throw SqlError.Unsupported("ALTER TABLE ... " + At(l, i).Text);
        var c = Column(l.GetRange(i + 2, l.Count - i - 2), cx); string old = Q("_tsql_old_" + c.Name);
        // The old column's triggers go first: SQLite drops no column that a trigger names.
        var r = new[] { "check", "money" }.SelectMany(k => new[] { 'I', 'U' }.Select(e => $"DROP TRIGGER IF EXISTS {TypeTrigger(k, table, c, e)}")).ToList();
        r.Add($"ALTER TABLE {t} RENAME COLUMN {Q(c.Name)} TO {old}"); r.Add($"ALTER TABLE {t} ADD COLUMN {ColSql(c, true)}");
        r.AddRange(TypeTriggers(table, c));
        r.Add($"UPDATE {t} SET {Q(c.Name)} = {old}"); r.Add($"ALTER TABLE {t} DROP COLUMN {old}");
        return r;
    }

    /// Text written into a money column becomes money as SQL Server converts it ('1,500.00', '$1,500.00'): by triggers.
    /// Text written into another typed column is stored only where it reads back as that type (a date SQL Server reads,
    /// '' as an int); else the statement fails with SQL Server's conversion error (tsql_check), as SQL Server refuses it.
    static IEnumerable<string> TypeTriggers(string table, ColDef c) => c.Text || c.Decl is "BIT" or "VARBINARY" ? Enumerable.Empty<string>() : new[] { "INSERT", "UPDATE OF " + Q(c.Name) }.Select(ev =>
        !c.Decl.Contains("MONEY")
        ? $"CREATE TRIGGER {TypeTrigger("check", table, c, ev[0])} BEFORE {ev} ON {Q(table)} FOR EACH ROW WHEN typeof(NEW.{Q(c.Name)}) = 'text' BEGIN "
            + $"SELECT tsql_check('{c.Decl}', NEW.{Q(c.Name)}); END"
        : $"CREATE TRIGGER {TypeTrigger("money", table, c, ev[0])} AFTER {ev} ON {Q(table)} FOR EACH ROW WHEN typeof(NEW.{Q(c.Name)}) = 'text' BEGIN "
        + $"UPDATE {Q(table)} SET {Q(c.Name)} = tsql_money(NEW.{Q(c.Name)}) WHERE rowid = NEW.rowid; END");

    /// The name of a column's check or money trigger on INSERT ('I') or UPDATE ('U').
    static string TypeTrigger(string kind, string table, ColDef c, char ev) => Q($"_tsql_{kind}_{table}_{c.Name}_{ev}");

    public static string CreateIndex(List<Node> l, Ctx cx)
    {
        int i = l.FindIndex(x => x.Is("INDEX")) + 1;
        string name = At(l, i++).Text;
        if (!At(l, i++).Is("ON")) throw SqlError.Syntax(name);
        string table = ObjName(l, ref i);
        if (At(l, i).Kind != K.Group) throw SqlError.Syntax(table);
        // Everything after the column list, such as INCLUDE, a WHERE filter or WITH options, is
        // dropped. A filtered index therefore covers every row here, unlike in SQL Server.
        return $"CREATE {(l[1].Is("UNIQUE") ? "UNIQUE " : "")}INDEX {Q(name)} ON {Q(table)} ({Render(Dml(l[i].Kids, cx))})";
    }
}
