// Stand-in for SQL Server: one session's database (a SQLite file per database name), the running of
// translated statements, and the typing of result columns for TDS.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn;

sealed class Col { public string Name; public char T; public int Size; public byte Prec, Scale; } // T: i b d f t s x g
sealed class ResultSet { public List<Col> Cols = new(); public List<object[]> Rows; }
sealed class Done { public byte Cmd; public long Count; public bool HasCount; }
sealed class Env { public byte Type; public byte[] New, Old; }

sealed partial class Session : IDisposable
{
    public static string DataDir, SchemaPath;
    public static bool Log;
    static readonly object CreateLock = new();
    static readonly Dictionary<string, DateTime> SchemaSeen = new();
    static long tranIds;
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    const StringComparison OIC = StringComparison.OrdinalIgnoreCase;

    public readonly string Db;
    SqliteConnection conn; sqlite3 h;
    bool noCount; int tranCount; readonly byte[] tranId = new byte[8];
    long? identity;
    readonly Dictionary<string, (string col, bool rowid)> idents = new(StringComparer.OrdinalIgnoreCase);
    Dictionary<string, object> prms; List<object> outs;
    readonly TSql.Ctx cx;

    public Session(string db)
    {
        Db = string.IsNullOrWhiteSpace(db) ? "master" : db;
        cx = new TSql.Ctx { Identity = () => identity?.ToString(Inv) ?? "NULL", Linked = LinkedSchema };
        Directory.CreateDirectory(DataDir);
        string file = FileOf(Db);
        lock (CreateLock)
        {
            bool fresh = !File.Exists(file);
            Connect(file);
            // Each batch of the schema runs once per database: a database made before a part added
            // its tables gets the batches it has not seen. A batch that fails is logged and passed.
            var stamp = File.GetLastWriteTimeUtc(SchemaPath);
            if (SchemaSeen.TryGetValue(file, out var seenAt) && seenAt == stamp) return;
            Exec("CREATE TABLE IF NOT EXISTS _tsql_schema (batch TEXT PRIMARY KEY)");
            try
            {
                foreach (var part in Regex.Split(File.ReadAllText(SchemaPath), @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                {
                    string key = part.Trim();
                    if (key.Length == 0) continue;
                    using (var seen = conn.CreateCommand())
                    {
                        seen.CommandText = "SELECT 1 FROM _tsql_schema WHERE batch = $b"; seen.Parameters.AddWithValue("$b", key);
                        if (seen.ExecuteScalar() != null) continue;
                    }
                    try { RunBatch(part, null, new List<object>()); }
                    catch (Exception e) { Console.WriteLine($"schema batch failed in {Db}: {e.Message}\n{key}"); }
                    using var add = conn.CreateCommand();
                    add.CommandText = "INSERT INTO _tsql_schema VALUES ($b)"; add.Parameters.AddWithValue("$b", key);
                    add.ExecuteNonQuery();
                }
                SchemaSeen[file] = stamp;
            }
            catch
            {
                Dispose();
                if (fresh) foreach (var f in new[] { file, file + "-wal", file + "-shm" }) File.Delete(f);
                throw;
            }
        }
    }

    void Connect(string file)
    {
        conn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file, Pooling = false }.ToString());
        conn.Open(); h = conn.Handle;
        raw.sqlite3_busy_timeout(h, 15000);
        Fns.Register(conn);
        Exec("PRAGMA journal_mode=WAL");
        Exec("CREATE TABLE IF NOT EXISTS _tsql_identity (tbl TEXT PRIMARY KEY COLLATE NOCASE, col TEXT, isrowid INT)");
        // The catalog views that the jobs' IF [NOT] EXISTS checks read; object_id is the table's name.
        static string User(string n) => $"{n} NOT LIKE 'sqlite!_%' ESCAPE '!' AND {n} NOT LIKE '!_tsql!_%' ESCAPE '!'";
        string user = User("name"), muser = User("m.name");
        string dbq = Db.Replace("'", "''");
        foreach (var v in new[] {
            $"sys_tables AS SELECT name COLLATE NOCASE AS name, name COLLATE NOCASE AS object_id, 1 AS schema_id, 'U' AS type, 'USER_TABLE' AS type_desc FROM main.sqlite_master WHERE type = 'table' AND {user}",
            $"sys_objects AS SELECT name COLLATE NOCASE AS name, name COLLATE NOCASE AS object_id, 1 AS schema_id, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type FROM main.sqlite_master WHERE type IN ('table','view') AND {user}",
            "sysobjects AS SELECT name, object_id AS id, type AS xtype, type FROM sys_objects",
            // The T-SQL type of a column (user_type_id, its name in sys_types) and max_length (bytes; -1 for MAX) from its declared type.
            $"sys_columns AS SELECT m.name COLLATE NOCASE AS object_id, p.name COLLATE NOCASE AS name, p.cid + 1 AS column_id, "
                + "CASE WHEN p.type LIKE 'NVARCHAR%' OR p.type = 'NTEXT' THEN 'nvarchar' WHEN p.type LIKE 'DECIMAL%' THEN 'decimal' WHEN p.type LIKE '% FLOAT' THEN lower(substr(p.type, 1, instr(p.type, ' ') - 1)) ELSE lower(p.type) END AS user_type_id, "
                + "CASE WHEN p.type LIKE 'NVARCHAR(%' THEN 2 * CAST(substr(p.type, 10, length(p.type) - 10) AS INTEGER) WHEN p.type = 'NTEXT' THEN -1 WHEN p.type IN ('BIT', 'TINYINT') THEN 1 WHEN p.type = 'SMALLINT' THEN 2 WHEN p.type IN ('INT', 'DATE') THEN 4 WHEN p.type = 'UNIQUEIDENTIFIER' THEN 16 ELSE 8 END AS max_length "
                + $"FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND {muser}",
            "sys_types AS SELECT column1 AS name, column1 AS user_type_id FROM (VALUES ('int'), ('bigint'), ('smallint'), ('tinyint'), ('bit'), ('date'), ('uniqueidentifier'), ('money'), ('smallmoney'), ('decimal'), ('float'), ('datetime'), ('nvarchar'), ('varbinary'))",
            "syscolumns AS SELECT object_id AS id, name, column_id AS colid FROM sys_columns",
            "sys_indexes AS SELECT tbl_name COLLATE NOCASE AS object_id, name COLLATE NOCASE AS name FROM main.sqlite_master WHERE type = 'index'",
            $"information_schema_tables AS SELECT '{dbq}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, CASE type WHEN 'table' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table','view') AND {user}",
            $"information_schema_columns AS SELECT '{dbq}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, "
                + "lower(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE p.type END) AS DATA_TYPE, CASE p.\"notnull\" WHEN 1 THEN 'NO' ELSE 'YES' END AS IS_NULLABLE "
                + $"FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND {muser}" })
            Exec("CREATE TEMP VIEW " + v);
        ConnectLinked();
    }

    public void Dispose() { conn?.Dispose(); conn = null; }

    // ---- entry points ----
    public void RunBatch(string text, Dictionary<string, object> parameters, List<object> o)
    {
        prms = parameters; outs = o;
        foreach (var s in TSql.Statements(TSql.Parse(text))) Exec(s);
    }

    public void Tm(int type, List<object> o)
    {
        outs = o;
        switch (type)
        {
            case 5: Begin(); break;
            case 7: Commit(); break;
            case 8: Rollback(); break;
            default: throw SqlError.Unsupported($"transaction manager request {type}");
        }
    }

    /// The client's "reset connection" flag on a pooled connection: an open transaction is rolled back.
    public void Reset(bool keepTran)
    {
        noCount = false;
        if (keepTran || tranCount == 0) return;
        tranCount = 0;
        if (raw.sqlite3_get_autocommit(h) == 0) Exec("ROLLBACK");
    }

    void Begin()
    {
        if (tranCount++ > 0) return;
        Exec("BEGIN IMMEDIATE");
        BitConverter.TryWriteBytes(tranId, Interlocked.Increment(ref tranIds));
        outs.Add(new Env { Type = 8, New = tranId.ToArray(), Old = Array.Empty<byte>() });
    }
    void Commit()
    {
        if (tranCount == 0) throw new SqlError("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902);
        if (--tranCount > 0) return;
        if (raw.sqlite3_get_autocommit(h) == 0) Exec("COMMIT");
        outs.Add(new Env { Type = 9, New = Array.Empty<byte>(), Old = tranId.ToArray() });
    }
    void Rollback()
    {
        if (tranCount == 0) throw new SqlError("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903);
        tranCount = 0;
        if (raw.sqlite3_get_autocommit(h) == 0) Exec("ROLLBACK");
        outs.Add(new Env { Type = 10, New = Array.Empty<byte>(), Old = tranId.ToArray() });
    }

    // ---- statements ----
    void Exec(Stmt s)
    {
        if (s.Kind == "BLOCK") { foreach (var b in s.Body) Exec(b); return; }
        if (s.Kind == "SIMPLE") { Simple(s.Nodes); return; }
        if (s.Nodes.Count == 0) throw SqlError.Syntax("IF");
        var r = Run("SELECT CASE WHEN " + TSql.Render(TSql.Dml(s.Nodes, cx)) + " THEN 1 ELSE 0 END", out _);
        var next = r.Data[0][0] is long v && v == 1 ? s.Then : s.Else;
        if (next != null) Exec(next);
    }

    void Simple(List<Node> l)
    {
        string w = l[0].Up;
        Node At(int i) => i < l.Count ? l[i] : new Node(K.Op, "");
        switch (w)
        {
            case "SET":
                if (At(1).Kind == K.Var) throw SqlError.Unsupported("variables");
                if (At(1).Is("NOCOUNT")) noCount = At(2).Is("ON");
                outs.Add(new Done()); return; // SET LANGUAGE, DATEFORMAT, ANSI_..., IDENTITY_INSERT: nothing to do here
            case "BEGIN": Begin(); outs.Add(new Done()); return;
            case "COMMIT": Commit(); outs.Add(new Done()); return;
            case "ROLLBACK": Rollback(); outs.Add(new Done()); return;
            case "CREATE":
                if (At(1).Is("TABLE"))
                {
                    var (sql, table, _) = TSql.CreateTable(l, cx);
                    foreach (var q in sql) Run(q, out _);
                    idents.Remove(table); outs.Add(new Done()); return;
                }
                if (l.Take(4).Any(x => x.Is("INDEX"))) { Run(TSql.CreateIndex(l, cx), out _); outs.Add(new Done()); return; }
                break;
            case "ALTER":
                if (At(1).Is("TABLE") && l.Any(x => x.Is("ADD")))
                {
                    foreach (var q in TSql.AlterAdd(l, cx)) Run(q, out _);
                    outs.Add(new Done()); return;
                }
                if (At(1).Is("TABLE") && l.Any(x => x.Is("COLUMN")))
                {
                    foreach (var q in TSql.AlterColumn(l, cx)) Run(q, out _);
                    outs.Add(new Done()); return;
                }
                break;
            case "DROP":
                if (At(1).Is("TABLE"))
                {
                    int i = At(2).Is("IF") ? 4 : 2; string t = TSql.ObjName(l, ref i);
                    Run(TSql.Render(TSql.Dml(l, cx)), out _);
                    Run($"DELETE FROM _tsql_identity WHERE tbl = '{t.Replace("'", "''")}'", out _);
                    idents.Remove(t); outs.Add(new Done()); return;
                }
                break;
            case "SELECT": case "INSERT": case "UPDATE": case "DELETE": case "WITH": break;
            case "BACKUP": Backup(l); outs.Add(new Done()); return;
            case "EXEC": case "EXECUTE":
                if (LinkedProc(l)) { outs.Add(new Done()); return; }
                throw SqlError.Unsupported("the statement " + l[0].Text);
            case "DECLARE": case "PRINT": case "RETURN": case "TRUNCATE": case "USE": case "WHILE": case "MERGE": case "SAVE":
                throw SqlError.Unsupported("the statement " + l[0].Text);
            default: throw SqlError.Syntax(l[0].Text);
        }
        if (w == "UPDATE") l = TSql.Update(l);
        if (w == "INSERT") l = InsertColumns(l);
        var nodes = TSql.Dml(l, cx);
        var res = Run(TSql.Render(nodes), out int changes);
        if (res != null)
        {
            outs.Add(Build(res, nodes));
            outs.Add(new Done { Cmd = 0xC1, Count = res.Data.Count, HasCount = !noCount });
            return;
        }
        byte cmd = w switch { "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
        if (w == "INSERT" && changes > 0) TrackIdentity(l);
        outs.Add(new Done { Cmd = cmd, Count = cmd != 0 ? changes : 0, HasCount = cmd != 0 && !noCount });
    }

    /// BACKUP DATABASE [db] TO DISK = N'file' WITH ...: a copy of the session's database at that path of this machine
    /// (the server's), the other options aside.
    void Backup(List<Node> l)
    {
        int i = 2; string db = TSql.ObjName(l, ref i);
        if (l.Count < 2 || !l[1].Is("DATABASE") || !db.Equals(Db, StringComparison.OrdinalIgnoreCase)) throw SqlError.Unsupported("BACKUP of another database than the connection's");
        int d = l.FindIndex(x => x.Is("DISK"));
        var file = d < 0 ? null : l.Skip(d).FirstOrDefault(x => x.Kind == K.Str)?.Text;
        if (string.IsNullOrEmpty(file)) throw SqlError.Syntax("BACKUP");
        file = file.Replace('\\', '/');
        if (File.Exists(file)) File.Delete(file);
        Run($"VACUUM INTO '{file.Replace("'", "''")}'", out _);
    }

    /// INSERT without a column list into a table with an identity column: as in SQL Server, the values fill
    /// the other columns in order.
    List<Node> InsertColumns(List<Node> l)
    {
        int i = l.Count > 1 && l[1].Is("INTO") ? 2 : 1;
        string t = TSql.ObjName(l, ref i);
        if (i >= l.Count || l[i].Kind == K.Group || t.Contains('.')) return l;
        var id = Run($"SELECT col FROM _tsql_identity WHERE tbl = '{t.Replace("'", "''")}'", out _).Data.FirstOrDefault()?[0] as string;
        if (id == null) return l;
        var cols = Run($"SELECT name FROM pragma_table_info('{t.Replace("'", "''")}')", out _).Data.Select(r => (string)r[0]).Where(c => !c.Equals(id, StringComparison.OrdinalIgnoreCase));
        var r = new List<Node>(l);
        r.Insert(i, TSql.Parse("(" + string.Join(", ", cols.Select(c => "[" + c.Replace("]", "]]") + "]")) + ")")[0]);
        return r;
    }

    void TrackIdentity(List<Node> l)
    {
        int i = l.Count > 1 && l[1].Is("INTO") ? 2 : 1;
        string t = TSql.ObjName(l, ref i);
        if (!idents.TryGetValue(t, out var id))
        {
            var r = Run($"SELECT col, isrowid FROM _tsql_identity WHERE tbl = '{t.Replace("'", "''")}'", out _);
            idents[t] = id = r.Data.Count == 0 ? (null, false) : ((string)r.Data[0][0], (long)r.Data[0][1] == 1);
        }
        if (id.col == null) return;
        if (id.rowid) identity = raw.sqlite3_last_insert_rowid(h);
        else identity = Run($"SELECT {TSql.Q(id.col)} FROM {TSql.Q(t)} WHERE rowid = last_insert_rowid()", out _).Data.FirstOrDefault()?[0] as long?;
    }

    // ---- SQLite ----
    sealed class Rows { public string[] Names, Decls; public List<object[]> Data; }

    void Exec(string sql) => Run(sql, out _);

    Rows Run(string sql, out int changes)
    {
        Rows res = null; changes = 0;
        if (Log) Console.Error.WriteLine("[sql] " + sql);
        while (!string.IsNullOrWhiteSpace(sql))
        {
            if (raw.sqlite3_prepare_v2(h, sql, out sqlite3_stmt st, out string tail) != raw.SQLITE_OK) throw Map(raw.sqlite3_errmsg(h).utf8_to_string());
            using (st)
            {
                sql = tail;
                if (st.IsInvalid) continue;
                Bind(st);
                int nc = raw.sqlite3_column_count(st), rc;
                var data = new List<object[]>();
                while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
                {
                    var row = new object[nc];
                    for (int c = 0; c < nc; c++)
                        row[c] = raw.sqlite3_column_type(st, c) switch
                        {
                            raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, c),
                            raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, c),
                            raw.SQLITE_TEXT => raw.sqlite3_column_text(st, c).utf8_to_string(),
                            raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, c).ToArray(),
                            _ => null,
                        };
                    data.Add(row);
                }
                if (rc != raw.SQLITE_DONE) throw Map(raw.sqlite3_errmsg(h).utf8_to_string());
                changes = raw.sqlite3_changes(h);
                if (nc > 0)
                    res = new Rows
                    {
                        Names = Enumerable.Range(0, nc).Select(c => raw.sqlite3_column_name(st, c).utf8_to_string()).ToArray(),
                        Decls = Enumerable.Range(0, nc).Select(c => raw.sqlite3_column_decltype(st, c).utf8_to_string()).ToArray(),
                        Data = data,
                    };
            }
        }
        return res;
    }

    void Bind(sqlite3_stmt st)
    {
        for (int i = 1, n = raw.sqlite3_bind_parameter_count(st); i <= n; i++)
        {
            string name = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string();
            if (name == null || prms == null || !prms.TryGetValue(name, out var v)) throw new SqlError($"Must declare the scalar variable \"{name}\".", 137);
            switch (v)
            {
                case null: raw.sqlite3_bind_null(st, i); break;
                case long x: raw.sqlite3_bind_int64(st, i, x); break;
                case double x: raw.sqlite3_bind_double(st, i, x); break;
                case decimal x: raw.sqlite3_bind_double(st, i, (double)x); break;
                case byte[] x: raw.sqlite3_bind_blob(st, i, x); break;
                case DateTime x: raw.sqlite3_bind_text(st, i, Fns.Iso(x)); break;
                case Guid x: raw.sqlite3_bind_text(st, i, x.ToString().ToUpperInvariant()); break;
                default: raw.sqlite3_bind_text(st, i, Convert.ToString(v, Inv)); break;
            }
        }
    }

    static SqlError Map(string m)
    {
        Match x;
        if ((x = Regex.Match(m, "^no such table: (.*)$")).Success) return new SqlError($"Invalid object name '{x.Groups[1].Value}'.", 208);
        if ((x = Regex.Match(m, "^no such column: (.*)$")).Success) return new SqlError($"Invalid column name '{x.Groups[1].Value}'.", 207);
        if ((x = Regex.Match(m, "^near \"(.*)\": syntax error$")).Success) return SqlError.Syntax(x.Groups[1].Value);
        if ((x = Regex.Match(m, @"^(?:table|index) ""?(.*?)""? already exists$")).Success) return new SqlError($"There is already an object named '{x.Groups[1].Value}' in the database.", 2714);
        if ((x = Regex.Match(m, @"^UNIQUE constraint failed: (\w+)")).Success) return new SqlError($"Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key in object 'dbo.{x.Groups[1].Value}'. ({m})", 2627);
        if ((x = Regex.Match(m, @"^NOT NULL constraint failed: (\w+)\.(\w+)")).Success) return new SqlError($"Cannot insert the value NULL into column '{x.Groups[2].Value}', table '{x.Groups[1].Value}'; column does not allow nulls.", 515);
        if (m.StartsWith("Conversion failed when converting date")) return new SqlError(m, 241);
        if (m.StartsWith("Conversion failed")) return new SqlError(m, 245);
        if (m.StartsWith("Error converting data type")) return new SqlError(m, 8114);
        if (m.StartsWith("database is locked")) return new SqlError("Lock request time out period exceeded.", 1222);
        return new SqlError(m);
    }

    // ---- result columns: the declared type from the schema, else the type of the values ----
    static Col FromDecl(string decl)
    {
        if (decl == null) return null;
        var m = Regex.Match(decl.ToUpperInvariant(), @"^(\w+)(?: FLOAT| TEXT)?(?:\((\d+)(?:,(\d+))?\))?");
        int a1 = m.Groups[2].Success ? int.Parse(m.Groups[2].Value) : 0, a2 = m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : 0;
        return m.Groups[1].Value switch
        {
            "INT" => new Col { T = 'i', Size = 4 },
            "SMALLINT" => new Col { T = 'i', Size = 2 },
            "TINYINT" => new Col { T = 'i', Size = 1 },
            "BIGINT" => new Col { T = 'i', Size = 8 },
            "BIT" => new Col { T = 'b' },
            "DECIMAL" or "NUMERIC" => new Col { T = 'd', Prec = (byte)(a1 == 0 ? 18 : a1), Scale = (byte)a2 },
            "MONEY" => new Col { T = 'd', Prec = 19, Scale = 4 },
            "SMALLMONEY" => new Col { T = 'd', Prec = 10, Scale = 4 },
            "FLOAT" => new Col { T = 'f' },
            "DATETIME" or "DATE" => new Col { T = 't' },
            "NVARCHAR" => new Col { T = 's', Size = Math.Max(a1, 1) },
            "NTEXT" => new Col { T = 's', Size = -1 },
            "VARBINARY" => new Col { T = 'x' },
            "UNIQUEIDENTIFIER" => new Col { T = 'g' },
            _ => null, // INTEGER (identity), REAL, TEXT, BLOB: by the values
        };
    }

    static Col Infer(List<object[]> rows, int c)
    {
        bool text = false, real = false, integer = false, blob = false, dates = true;
        foreach (var r in rows)
            switch (r[c])
            {
                case string s: text = true; dates &= Fns.IsIso(s); break;
                case double: real = true; break;
                case long: integer = true; break;
                case byte[]: blob = true; break;
            }
        if (text) return dates && !real && !integer && !blob ? new Col { T = 't' } : new Col { T = 's', Size = 1 };
        return real ? new Col { T = 'f' } : integer ? new Col { T = 'i', Size = 4 } : blob ? new Col { T = 'x' } : new Col { T = 'i', Size = 4 };
    }

    static void Aliases(List<Node> l, HashSet<string> set)
    {
        for (int i = 0; i < l.Count; i++)
        {
            if (l[i].Kind == K.Group) Aliases(l[i].Kids, set);
            else if (l[i].Is("AS") && i + 1 < l.Count && l[i + 1].Kind is K.Word or K.QId or K.Str) set.Add(l[i + 1].Text);
        }
    }

    ResultSet Build(Rows r, List<Node> nodes)
    {
        var rs = new ResultSet { Rows = r.Data }; var aliases = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        Aliases(nodes, aliases);
        for (int c = 0; c < r.Names.Length; c++)
        {
            var col = FromDecl(r.Decls[c]) ?? Infer(r.Data, c);
            string name = r.Names[c] ?? "";
            col.Name = aliases.Contains(name) || Regex.IsMatch(name, @"^[\p{L}_#][\p{L}\p{N}_#@$]*$") ? name : "";
            foreach (var row in r.Data)
            {
                var v = row[c];
                if (v == null) continue;
                row[c] = v = To(col, v);
                if (col.T == 'i' && v is long n && (col.Size < 8 && (n > int.MaxValue || n < int.MinValue))) col.Size = 8;
                else if (col.T == 'i' && v is long m && col.Size < 4 && (m > (col.Size == 1 ? 255 : short.MaxValue) || m < (col.Size == 1 ? 0 : short.MinValue))) col.Size = 4;
                else if (col.T == 's' && col.Size >= 0 && ((string)v).Length > col.Size) col.Size = ((string)v).Length;
                else if (col.T == 'd' && Math.Abs((decimal)v) >= Pow10(col.Prec - col.Scale)) col.Prec = 38;
            }
            if (col.T == 's' && col.Size > 4000) col.Size = -1;
            rs.Cols.Add(col);
        }
        return rs;
    }
    static decimal Pow10(int n) { decimal p = 1; for (int i = 0; i < n && i < 28; i++) p *= 10; return n >= 28 ? decimal.MaxValue : p; }

    /// A text that a trigger is about to store in a typed column (TSql.TypeTriggers) must read back as that type.
    public static object Check(string decl, object v) { if (v is string && FromDecl(decl) is Col c) To(c, v); return null; }

    static object To(Col col, object v)
    {
        string TypeName() => col.T switch { 'i' => "int", 'b' => "bit", 'd' => "numeric", 'f' => "float", 'g' => "uniqueidentifier", _ => "varbinary" };
        try
        {
            switch (col.T)
            {
                case 'i': return v is long ? v : v is double d ? (long)Math.Truncate(d) : ((string)v).Trim() == "" ? 0L : long.Parse(((string)v).Trim(), Inv); // '' is 0 in SQL Server
                case 'b': return v is long l ? l != 0 : v is double d2 ? d2 != 0 : ((string)v).Trim() is "1" or "true" or "True";
                case 'd': return Math.Round(v is string s ? decimal.Parse(s.Trim(), NumberStyles.Float, Inv) : Convert.ToDecimal(v, Inv), col.Scale, MidpointRounding.AwayFromZero);
                case 'f': return v is string s2 ? (s2.Trim() == "" ? 0.0 : double.Parse(s2.Trim(), NumberStyles.Float, Inv)) : Convert.ToDouble(v, Inv); // '' is 0 in SQL Server
                case 't': return Fns.ParseDate(v, -1, out var dt) ? dt : throw new SqlError("Conversion failed when converting date and/or time from character string.", 241);
                case 's': return Fns.Str(v);
                case 'x': return v is byte[] ? v : Encoding.UTF8.GetBytes(Fns.Str(v));
                case 'g': return v is byte[] b ? new Guid(b) : Guid.Parse(Fns.Str(v));
            }
        }
        catch (Exception e) when (e is FormatException or InvalidCastException or OverflowException or ArgumentException)
        {
            throw col.T == 'd' ? new SqlError("Error converting data type varchar to numeric.", 8114)
                : new SqlError($"Conversion failed when converting the value '{Fns.Str(v)}' to data type {TypeName()}.", 245);
        }
        return v;
    }
}

/// T-SQL functions and conversions that SQLite lacks, registered on each connection.
static class Fns
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static object N(object v) => v is DBNull ? null : v;

    public static void Register(SqliteConnection c)
    {
        c.CreateFunction<object, object, object>("tsql_plus", (a, b) => Plus(N(a), N(b)), true);
        c.CreateFunction<object, object>("tsql_len", v => N(v) == null ? null : (object)(long)Str(v).TrimEnd(' ').Length, true);
        c.CreateFunction<object, object, object>("tsql_left", (v, n) => N(v) == null || N(n) == null ? null : Str(v)[..Len(Str(v), n, "left")], true);
        c.CreateFunction<object, object, object>("tsql_right", (v, n) => N(v) == null || N(n) == null ? null : Str(v)[^Len(Str(v), n, "right")..], true);
        c.CreateFunction<object, object, object, object>("tsql_str", (v, n, st) => N(v) == null ? null : StrConv(v, Convert.ToInt32(n), Convert.ToInt32(N(st) ?? -1L)), true);
        c.CreateFunction<object, object, object>("tsql_datetime", (v, st) => N(v) == null ? null
            : ParseDate(v, Convert.ToInt32(N(st) ?? -1L), out var d) ? Iso(d) : throw new InvalidOperationException("Conversion failed when converting date and/or time from character string."), true);
        c.CreateFunction<string, object, object, object>("tsql_dateadd", (part, n, v) => N(v) == null || N(n) == null ? null
            : ParseDate(v, -1, out var d) ? Iso(DateAdd(part, Convert.ToInt32(n), d)) : throw new InvalidOperationException("Conversion failed when converting date and/or time from character string."), true);
        c.CreateFunction<string, object, object, object>("tsql_datediff", (part, a, b) => N(a) == null || N(b) == null ? null
            : ParseDate(a, -1, out var x) && ParseDate(b, -1, out var y) ? DateDiff(part, x, y) : throw new InvalidOperationException("Conversion failed when converting date and/or time from character string."), true);
        c.CreateFunction<string, object, object>("tsql_datename", (part, v) => N(v) == null ? null
            : ParseDate(v, -1, out var d) ? DateName(part, d) : throw new InvalidOperationException("Conversion failed when converting date and/or time from character string."), true);
        // Text columns compare as SQL_Latin1_General_CP1_CI_AS does: any case, trailing spaces ignored; LIKE likewise.
        c.CreateCollation("TSQL", (x, y) => string.Compare(x.TrimEnd(' '), y.TrimEnd(' '), StringComparison.OrdinalIgnoreCase));
        c.CreateCollation("TSQLDATE", (x, y) => string.CompareOrdinal(ParseDate(x, -1, out var dx) ? Iso(dx) : x, ParseDate(y, -1, out var dy) ? Iso(dy) : y));
        c.CreateFunction<string, string, object>("like", (pat, v) => pat == null || v == null ? null : Like(pat, null).IsMatch(v), true);
        c.CreateFunction<string, string, string, object>("like", (pat, v, esc) => pat == null || v == null ? null : Like(pat, esc).IsMatch(v), true);
        // A text as SQL Server converts it to money: a currency sign and thousands commas may stand in it; '' is 0.
        c.CreateFunction<string, object>("tsql_money", v => v == null ? null : (object)(v.Trim() == "" ? 0.0
            : decimal.TryParse(Regex.Replace(v, @"\p{Sc}", ""), NumberStyles.Number, Inv, out var m) ? (double)Math.Round(m, 4, MidpointRounding.AwayFromZero)
            : throw new InvalidOperationException("Cannot convert a char value to money. The char value has incorrect syntax.")), true);
        c.CreateFunction<string, object, object>("tsql_check", (decl, v) => Session.Check(decl, N(v)), true);
        c.CreateFunction("tsql_newid", () => (object)Guid.NewGuid().ToString().ToUpperInvariant());
        c.CreateFunction<object, object>("tsql_objname", v => N(v) == null ? null : Str(v).Split('.')[^1].Trim('[', ']', '"', ' '), true);
    }

    static readonly System.Collections.Concurrent.ConcurrentDictionary<(string, string), Regex> Likes = new();
    static Regex Like(string pat, string esc) => Likes.GetOrAdd((pat, esc), k =>
    {
        var sb = new StringBuilder("^");
        for (int i = 0; i < pat.Length; i++)
        {
            char ch = pat[i];
            if (esc != null && esc.Length == 1 && ch == esc[0] && i + 1 < pat.Length) sb.Append(Regex.Escape(pat[++i].ToString()));
            else if (ch == '%') sb.Append(".*");
            else if (ch == '_') sb.Append('.');
            else if (ch == '[' && pat.IndexOf(']', i + 1) is int j && j > i)
            {
                string set = pat[(i + 1)..j]; i = j;
                bool neg = set.StartsWith('^');
                sb.Append(neg ? "[^" : "[").Append((neg ? set[1..] : set).Replace("\\", "\\\\").Replace("[", "\\[")).Append(']');
            }
            else sb.Append(Regex.Escape(ch.ToString()));
        }
        return new Regex(sb.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.CultureInvariant | RegexOptions.Singleline);
    });

    static int Len(string s, object n, string fn)
    {
        long k = Convert.ToInt64(n, Inv);
        if (k < 0) throw new InvalidOperationException($"Invalid length parameter passed to the {fn} function.");
        return (int)Math.Min(k, s.Length);
    }

    static object Plus(object a, object b)
    {
        if (a == null || b == null) return null;
        if (a is string sa && b is string sb) return sa + sb;
        if (a is byte[] ba && b is byte[] bb) return ba.Concat(bb).ToArray();
        if (a is string d && IsIso(d) && b is not string && ParseDate(d, -1, out var dt)) return Iso(dt.AddDays(Convert.ToDouble(b, Inv)));
        object x = Num(a), y = Num(b);
        if (x is long lx && y is long ly) { try { return checked(lx + ly); } catch (OverflowException) { } }
        return Convert.ToDouble(x, Inv) + Convert.ToDouble(y, Inv);
    }
    static object Num(object v)
    {
        if (v is not string s) return v is byte[] ? throw new InvalidOperationException("Operand type clash: varbinary is incompatible with int") : v;
        if (long.TryParse(s.Trim(), NumberStyles.Integer, Inv, out var l)) return l;
        if (double.TryParse(s.Trim(), NumberStyles.Float, Inv, out var d)) return d;
        throw new InvalidOperationException($"Conversion failed when converting the nvarchar value '{s}' to data type int.");
    }

    public static string Str(object v) => N(v) switch
    {
        null => null,
        long l => l.ToString(Inv),
        double d => d.ToString("G15", Inv),
        byte[] b => "0x" + Convert.ToHexString(b),
        DateTime t => Iso(t),
        var o => Convert.ToString(o, Inv),
    };

    static readonly Dictionary<int, string> Styles = new()
    {
        [1] = "MM/dd/yy", [3] = "dd/MM/yy", [12] = "yyMMdd", [8] = "HH:mm:ss", [23] = "yyyy-MM-dd", [100] = "MMM dd yyyy hh:mmtt",
        [101] = "MM/dd/yyyy", [102] = "yyyy.MM.dd", [103] = "dd/MM/yyyy", [104] = "dd.MM.yyyy", [105] = "dd-MM-yyyy",
        [106] = "dd MMM yyyy", [108] = "HH:mm:ss", [110] = "MM-dd-yyyy", [111] = "yyyy/MM/dd", [112] = "yyyyMMdd",
        [114] = "HH:mm:ss:fff", [120] = "yyyy-MM-dd HH:mm:ss", [121] = "yyyy-MM-dd HH:mm:ss.fff", [126] = "yyyy-MM-ddTHH:mm:ss.fff",
    };

    static string StrConv(object v, int n, int style)
    {
        string s = Str(v);
        if (style >= 0 && v is string && IsIso(s) && ParseDate(s, -1, out var d)) s = d.ToString(Styles.GetValueOrDefault(style, Styles[121]), Inv);
        return n > 0 && s.Length > n ? s[..n] : s;
    }

    public static string Iso(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
    public static bool IsIso(string s) => Regex.IsMatch(s, @"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$");

    static readonly string[] IsoFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
        "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "yyyyMMdd HH:mm:ss.FFF", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm", "yyyy/MM/dd HH:mm:ss", "yyyy/MM/dd", "yyyy.MM.dd" };
    static readonly string[] Dmy = { "d/M/yyyy", "d/M/yyyy H:mm:ss", "d/M/yyyy H:mm", "d.M.yyyy", "d-M-yyyy", "d/M/yy" };
    static readonly string[] Mdy = { "M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt", "M/d/yyyy H:mm", "M-d-yyyy", "M/d/yy" };

    /// Reads a date in the forms SQL Server takes (style 103/104/105/3 day first, else month first).
    static DateTime DateAdd(string part, int n, DateTime d) => part switch
    {
        "YEAR" or "YY" or "YYYY" => d.AddYears(n),
        "MONTH" or "MM" or "M" => d.AddMonths(n),
        "WEEK" or "WK" or "WW" => d.AddDays(7 * n),
        "DAY" or "DD" or "D" or "DAYOFYEAR" or "DY" or "Y" or "WEEKDAY" or "DW" => d.AddDays(n),
        "HOUR" or "HH" => d.AddHours(n),
        "MINUTE" or "MI" or "N" => d.AddMinutes(n),
        "SECOND" or "SS" or "S" => d.AddSeconds(n),
        _ => throw new InvalidOperationException($"'{part}' is not a recognized dateadd option."),
    };

    // The number of the part's boundaries crossed from x to y, as SQL Server counts them.
    static long DateDiff(string part, DateTime x, DateTime y) => part switch
    {
        "YEAR" or "YY" or "YYYY" => y.Year - x.Year,
        "MONTH" or "MM" or "M" => (y.Year - x.Year) * 12L + y.Month - x.Month,
        "DAY" or "DD" or "D" or "DAYOFYEAR" or "DY" or "Y" => (long)(y.Date - x.Date).TotalDays,
        "HOUR" or "HH" => (long)(Trunc(y, TimeSpan.TicksPerHour) - Trunc(x, TimeSpan.TicksPerHour)).TotalHours,
        "MINUTE" or "MI" or "N" => (long)(Trunc(y, TimeSpan.TicksPerMinute) - Trunc(x, TimeSpan.TicksPerMinute)).TotalMinutes,
        "SECOND" or "SS" or "S" => (long)(Trunc(y, TimeSpan.TicksPerSecond) - Trunc(x, TimeSpan.TicksPerSecond)).TotalSeconds,
        _ => throw new InvalidOperationException($"'{part}' is not a recognized datediff option."),
    };

    // The part's name or number as text, in the login's default language (us_english).
    static string DateName(string part, DateTime d) => part switch
    {
        "MONTH" or "MM" or "M" => d.ToString("MMMM", Inv),
        "WEEKDAY" or "DW" => d.ToString("dddd", Inv),
        "YEAR" or "YY" or "YYYY" => d.Year.ToString(Inv),
        "DAY" or "DD" or "D" => d.Day.ToString(Inv),
        _ => throw new InvalidOperationException($"'{part}' is not a recognized datename option."),
    };

    static DateTime Trunc(DateTime d, long ticks) => new DateTime(d.Ticks - d.Ticks % ticks);

    public static bool ParseDate(object v, int style, out DateTime d)
    {
        d = default;
        switch (N(v))
        {
            case DateTime t: d = t; return true;
            case long l when l >= 17530101 && l <= 99991231: return DateTime.TryParseExact(l.ToString(Inv), "yyyyMMdd", Inv, DateTimeStyles.None, out d);
            case long l: d = new DateTime(1900, 1, 1).AddDays(l); return true;
            case double x: d = new DateTime(1900, 1, 1).AddDays(x); return true;
            case string s:
                s = s.Trim();
                if (s.Length == 0) { d = new DateTime(1900, 1, 1); return true; } // '' is 1900-01-01 in SQL Server
                var fmts = IsoFormats.Concat(style is 103 or 104 or 105 or 3 ? Dmy : Mdy).ToArray();
                return DateTime.TryParseExact(s, fmts, Inv, DateTimeStyles.AllowWhiteSpaces, out d) || DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, out d);
        }
        return false;
    }
}
