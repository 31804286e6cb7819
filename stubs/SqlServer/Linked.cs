// Stand-in for SQL Server: linked servers and UPDATE ... FROM. sp_addlinkedserver and sp_addlinkedsrvlogin keep their
// rows in the database (table _tsql_servers, read as sys.servers). A four-part name [server].[db].dbo.table is table
// `table` of database db of this stand-in, attached to the session: a linked server may only point at this machine.
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

sealed partial class Session
{
    readonly HashSet<string> attached = new(StringComparer.OrdinalIgnoreCase);

    static string FileOf(string db) => Path.Combine(DataDir, Regex.Replace(db.ToLowerInvariant(), "[^a-z0-9_.-]", "_") + ".sqlite");

    void ConnectLinked()
    {
        Exec("CREATE TABLE IF NOT EXISTS _tsql_servers (name TEXT PRIMARY KEY COLLATE NOCASE, product TEXT, provider TEXT, datasrc TEXT, rmtuser TEXT, rmtpassword TEXT)");
        Exec("CREATE TEMP VIEW sys_servers AS SELECT name COLLATE NOCASE AS name, product, provider, datasrc AS data_source, 1 AS is_linked FROM main._tsql_servers");
    }

    /// EXEC sp_addlinkedserver / sp_addlinkedsrvlogin with constant arguments, named or in order; false for other procedures.
    bool LinkedProc(List<Node> l)
    {
        string proc = l.Count > 1 ? l[1].Text.ToLowerInvariant() : "";
        string[] names = proc switch
        {
            "sp_addlinkedserver" => new[] { "@server", "@srvproduct", "@provider", "@datasrc" },
            "sp_addlinkedsrvlogin" => new[] { "@rmtsrvname", "@useself", "@locallogin", "@rmtuser", "@rmtpassword" },
            _ => null,
        };
        if (names == null) return false;
        var args = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        int k = 0;
        foreach (var a in TSql.Split(l.GetRange(2, l.Count - 2)))
        {
            if (a.Count == 0) continue;
            bool named = a.Count == 3 && a[0].Kind == K.Var && a[1].IsOp("=");
            var v = named ? a[2] : a.Count == 1 ? a[0] : throw SqlError.Syntax(a[0].Text);
            if (v.Kind is not (K.Str or K.Num) && !v.Is("NULL")) throw SqlError.Unsupported("procedure arguments other than constants");
            args[named ? a[0].Text : k < names.Length ? names[k] : "?"] = v.Is("NULL") ? null : v.Text;
            k++;
        }
        string Arg(string n) => args.TryGetValue(n, out var v) ? v : null;
        static string S(string v) => v == null ? "NULL" : "'" + v.Replace("'", "''") + "'";
        string server = Arg(names[0]) ?? "";
        bool exists = Run($"SELECT 1 FROM _tsql_servers WHERE name = {S(server)}", out _).Data.Count > 0;
        if (proc == "sp_addlinkedserver")
        {
            if (exists) throw new SqlError($"The server '{server}' already exists.", 15028);
            Exec($"INSERT INTO _tsql_servers (name, product, provider, datasrc) VALUES ({S(server)}, {S(Arg("@srvproduct"))}, {S(Arg("@provider"))}, {S(Arg("@datasrc") ?? server)})");
        }
        else
        {
            if (!exists) throw new SqlError($"The server '{server}' does not exist. Use sp_helpserver to show available servers.", 15015);
            Exec($"UPDATE _tsql_servers SET rmtuser = {S(Arg("@rmtuser"))}, rmtpassword = {S(Arg("@rmtpassword"))} WHERE name = {S(server)}");
        }
        return true;
    }

    /// The schema under which database db (of linked server `server`) is attached, for a four-part name.
    string LinkedSchema(string server, string db)
    {
        var r = Run($"SELECT datasrc, provider FROM _tsql_servers WHERE name = '{server.Replace("'", "''")}'", out _);
        if (r.Data.Count == 0)
            throw new SqlError($"Could not find server '{server}' in sys.servers. Verify that the correct server name was specified. If necessary, execute the stored procedure sp_addlinkedserver to add the server to sys.servers.", 7202);
        string host = Regex.Split(Convert.ToString(r.Data[0][0]) ?? "", @"[,\\]")[0].Trim().ToLowerInvariant();
        if (host is not ("127.0.0.1" or "localhost" or "(local)" or "."))
            throw new SqlError($"Cannot initialize the data source object of OLE DB provider \"{r.Data[0][1]}\" for linked server \"{server}\".", 7303);
        string schema = "_ls_" + Regex.Replace(db.ToLowerInvariant(), "[^a-z0-9_]", "_");
        if (!attached.Contains(schema))
        {
            new Session(db).Dispose(); // a new database is made from the schema
            Exec($"ATTACH DATABASE '{FileOf(db).Replace("'", "''")}' AS {TSql.Q(schema)}");
            attached.Add(schema);
        }
        return schema;
    }
}

static partial class TSql
{
    /// [server].[db].[schema].table or [server].[db]..table at i: the table of database db on linked server `server`.
    static bool FourPart(List<Node> src, int i, Ctx cx, out Node name, out int used)
    {
        name = null; used = 0;
        if (cx.Linked == null || !At(src, i).IsName || At(src, i - 1).IsOp(".") || !At(src, i + 1).IsOp(".") || !At(src, i + 2).IsName || !At(src, i + 3).IsOp(".")) return false;
        int t = At(src, i + 4).IsOp(".") ? i + 5 : At(src, i + 4).IsName && At(src, i + 5).IsOp(".") ? i + 6 : -1;
        if (t < 0 || !At(src, t).IsName) return false;
        name = Raw(Q(cx.Linked(src[i].Text, src[i + 2].Text)) + "." + Q(src[t].Text));
        used = t - i;
        return true;
    }

    /// Index just past the dotted name that starts at s (s itself when there is none).
    static int NameEnd(List<Node> l, int s)
    {
        if (!At(l, s).IsName) return s;
        int j = s + 1;
        while (At(l, j).IsOp("."))
        {
            int k = At(l, j + 1).IsOp(".") ? j + 2 : j + 1;
            if (!At(l, k).IsName) break;
            j = k + 1;
        }
        return j;
    }
    static string Key(List<Node> l, int s, int e) =>
        string.Join(".", l.GetRange(s, e - s).Where(n => n.IsName && !n.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase)).Select(n => n.Text.ToLowerInvariant()));

    /// UPDATE: a column set twice is refused (error 264). UPDATE t SET ... FROM ... [INNER] JOIN t [AS] x ON c ... [WHERE w]
    /// updates the joined t in SQL Server; SQLite is given UPDATE t AS x SET ... FROM (the rest) WHERE (c) [AND (w)].
    public static List<Node> Update(List<Node> l)
    {
        int te = NameEnd(l, 1);
        if (te == 1 || !At(l, te).Is("SET")) return l;
        int from = l.FindIndex(te, n => n.Is("FROM")), where = l.FindIndex(te, n => n.Is("WHERE"));
        if (where < 0) where = l.Count;
        var set = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        foreach (var item in Split(l.GetRange(te + 1, (from < 0 ? where : from) - te - 1)))
        {
            int eq = item.FindIndex(n => n.IsOp("="));
            if (eq > 0 && !set.Add(item[eq - 1].Text))
                throw new SqlError($"The column name '{item[eq - 1].Text}' is specified more than once in the SET clause or column list of an INSERT. A column cannot be assigned more than one value in the same clause.", 264);
        }
        // SET t.c = ...: SQLite takes the column alone.
        for (int j = te + 1; j + 3 < (from < 0 ? where : from); j++)
            if ((l[j - 1].Is("SET") || l[j - 1].IsOp(",")) && l[j].IsName && l[j + 1].IsOp(".") && l[j + 2].IsName && l[j + 3].IsOp("="))
            { l.RemoveRange(j, 2); if (from > 0) from -= 2; where -= 2; }
        if (from < 0 || from > where) return l;
        string target = Key(l, 1, te);
        // UPDATE t SET ... FROM t [INNER] JOIN u ON c ... [WHERE w]: SQLite is given UPDATE t SET ... FROM u ... WHERE (c) [AND (w)].
        int fe = NameEnd(l, from + 1), fj = At(l, fe).Is("INNER") ? fe + 1 : fe;
        if (fe > from + 1 && Key(l, from + 1, fe) == target && At(l, fj).Is("JOIN"))
        {
            int on = l.FindIndex(fj, n => n.Is("ON"));
            if (on < 0 || on > where) return l;
            int ce = on + 1;
            while (ce < where && !(l[ce].Is("JOIN") || l[ce].Is("INNER") || l[ce].Is("CROSS") || l[ce].Is("FULL")
                   || ((l[ce].Is("LEFT") || l[ce].Is("RIGHT")) && At(l, ce + 1).Kind != K.Group))) ce++;
            var r = new List<Node>(l.GetRange(0, from + 1));
            r.AddRange(l.GetRange(fj + 1, on - fj - 1));
            r.AddRange(l.GetRange(ce, where - ce));
            r.Add(new Node(K.Word, "WHERE"));
            r.Add(new Node(K.Group, null, l.GetRange(on + 1, ce - on - 1)));
            if (where < l.Count) { r.Add(new Node(K.Word, "AND")); r.Add(new Node(K.Group, null, l.GetRange(where + 1, l.Count - where - 1))); }
            return r;
        }
        for (int j = from + 1; j < where; j++)
        {
            if (!l[j].Is("JOIN")) continue;
            int ne = NameEnd(l, j + 1);
            if (ne == j + 1 || Key(l, j + 1, ne) != target) continue;
            int al = At(l, ne).Is("AS") ? ne + 1 : ne, js = At(l, j - 1).Is("INNER") ? j - 1 : j;
            if (!At(l, al).IsName || !At(l, al + 1).Is("ON")) return l;
            if (At(l, js - 1).Is("LEFT") || At(l, js - 1).Is("RIGHT") || At(l, js - 1).Is("FULL") || At(l, js - 1).Is("OUTER") || At(l, js - 1).Is("CROSS")) return l;
            int ce = al + 2;
            while (ce < where && !(l[ce].Is("JOIN") || l[ce].Is("INNER") || l[ce].Is("CROSS") || l[ce].Is("FULL")
                   || ((l[ce].Is("LEFT") || l[ce].Is("RIGHT")) && At(l, ce + 1).Kind != K.Group))) ce++;
            var r = new List<Node>(l.GetRange(0, te)) { new(K.Word, "AS"), l[al] };
            r.AddRange(l.GetRange(te, js - te));
            r.AddRange(l.GetRange(ce, where - ce));
            r.Add(new Node(K.Word, "WHERE"));
            r.Add(new Node(K.Group, null, l.GetRange(al + 2, ce - al - 2)));
            if (where < l.Count) { r.Add(new Node(K.Word, "AND")); r.Add(new Node(K.Group, null, l.GetRange(where + 1, l.Count - where - 1))); }
            return r;
        }
        return l;
    }
}
